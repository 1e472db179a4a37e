Module UpgradeSupport

    ''' <summary>
    ''' The ClsGlobal instance that the host hands to ClsSynchronise; the class and its forms share it.
    ''' </summary>
    Friend BrisaLinCommonclsGlobal_definst As BrisaLinCommon.ClsGlobal

End Module
