Module UpgradeSupport

    ''' <summary>
    ''' Shared ClsGlobal instance; this form uses its ADOGlobalConn and SynchroniseCancel.
    ''' </summary>
    Friend BrisaLinCommonclsGlobal_definst As BrisaLinCommon.ClsGlobal

End Module
