''' <summary>
''' The user's settings, read from the per-user settings store when made and kept there by Save.
''' </summary>
Public Class ClsSettings

    Private Const APP_NAME As String = "BrisaLin"
    Private Const SECTION As String = "Settings"
    ''' <summary>
    ''' Pixels are converted at 15 twips each, which is 1440 twips per inch at 96 pixels per inch;
    ''' LoadFormSettings divides by it and SaveFormSettings multiplies by it.
    ''' </summary>
    Private Const TWIPS_PER_PIXEL As Integer = 15

    Public UserID As String
    Public Password As String
    Public Server As String
    Public Port As String
    Public Advanced As Boolean
    Public DebugSkipSynchDetails As Boolean
    Public LockDown As Integer
    ''' <summary>
    ''' These four limits are read with their defaults (3, 12, 365, 365) when the object is made,
    ''' but Save does not write them, so they change only through the store itself.
    ''' </summary>
    Public FREE_AREAS_PER_LICENSE As Integer
    Public MONTHS_PER_LICENSE As Integer
    Public DAYS_PER_UPGRADETOPHYSICAL_LICENSE As Integer
    Public DAYS_PER_ANNUALREPORT_LICENSE As Integer

    ''' <summary>
    ''' GetSetting gives the default when a key is absent, but text that is present and not a number
    ''' or a Boolean makes CInt or CBool throw here.
    ''' </summary>
    Public Sub New()
        UserID = GetSetting(APP_NAME, SECTION, "UserID", "")
        Password = GetSetting(APP_NAME, SECTION, "Password", "")
        Server = GetSetting(APP_NAME, SECTION, "Server", "")
        Port = GetSetting(APP_NAME, SECTION, "Port", "")
        ' The "True" or "False" that CStr writes in Save reads back through CBool to the same
        ' value.
        Advanced = CBool(GetSetting(APP_NAME, SECTION, "Advanced", "False"))
        DebugSkipSynchDetails = CBool(GetSetting(APP_NAME, SECTION, "DebugSkipSynchDetails", "False"))
        LockDown = CInt(GetSetting(APP_NAME, SECTION, "LockDown", "0"))
        FREE_AREAS_PER_LICENSE = CInt(GetSetting(APP_NAME, SECTION, "FREE_AREAS_PER_LICENSE", "3"))
        MONTHS_PER_LICENSE = CInt(GetSetting(APP_NAME, SECTION, "MONTHS_PER_LICENSE", "12"))
        DAYS_PER_UPGRADETOPHYSICAL_LICENSE = CInt(GetSetting(APP_NAME, SECTION, "DAYS_PER_UPGRADETOPHYSICAL_LICENSE", "365"))
        DAYS_PER_ANNUALREPORT_LICENSE = CInt(GetSetting(APP_NAME, SECTION, "DAYS_PER_ANNUALREPORT_LICENSE", "365"))
    End Sub

    Public Sub Save()
        SaveSetting(APP_NAME, SECTION, "UserID", UserID)
        SaveSetting(APP_NAME, SECTION, "Password", Password)
        SaveSetting(APP_NAME, SECTION, "Server", Server)
        SaveSetting(APP_NAME, SECTION, "Port", Port)
        SaveSetting(APP_NAME, SECTION, "Advanced", CStr(Advanced))
        SaveSetting(APP_NAME, SECTION, "DebugSkipSynchDetails", CStr(DebugSkipSynchDetails))
        SaveSetting(APP_NAME, SECTION, "LockDown", CStr(LockDown))
    End Sub

    ''' <summary>
    ''' Restores the form's place and size kept under the title; the defaults are in twips.
    ''' </summary>
    Public Shared Sub LoadFormSettings(ByVal title As String, ByVal form As Form, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        ' Stored twips become pixels by integer division: a kept Left of 1510 gives 1510 \ 15 =
        ' 100 pixels, and a default width of 9000 twips gives 600.
        form.SetBounds(CInt(GetSetting(title, form.Name, "Left", CStr(left))) \ TWIPS_PER_PIXEL,
                       CInt(GetSetting(title, form.Name, "Top", CStr(top))) \ TWIPS_PER_PIXEL,
                       CInt(GetSetting(title, form.Name, "Width", CStr(width))) \ TWIPS_PER_PIXEL,
                       CInt(GetSetting(title, form.Name, "Height", CStr(height))) \ TWIPS_PER_PIXEL)
    End Sub

    ''' <summary>Keeps the form's place and size, in twips, under the title.</summary>
    Public Shared Sub SaveFormSettings(ByVal title As String, ByVal form As Form)
        ' Only a form in the normal state is kept, so a minimised or maximised window never
        ' overwrites the bounds of its last normal size.
        If form.WindowState <> FormWindowState.Normal Then Exit Sub
        ' 100 pixels are kept as 1500 twips, which LoadFormSettings turns back into exactly 100.
        SaveSetting(title, form.Name, "Left", CStr(form.Left * TWIPS_PER_PIXEL))
        SaveSetting(title, form.Name, "Top", CStr(form.Top * TWIPS_PER_PIXEL))
        SaveSetting(title, form.Name, "Width", CStr(form.Width * TWIPS_PER_PIXEL))
        SaveSetting(title, form.Name, "Height", CStr(form.Height * TWIPS_PER_PIXEL))
    End Sub

End Class
