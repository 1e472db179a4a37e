' Shows a dialog that lists the locales in the LicenseSettings table and, when one is picked,
' fills in a price breakdown from that locale's row: amount, amount times the value in
' TxtDetails(0), tax, total and currency labels. The constructor binds designer controls into the
' indexed arrays that the handlers use. OK and Cancel only hide the form and set BlnCancelled, so
' the caller reads that flag after the form is hidden. Window placement is loaded on Load and
' saved on every close.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class FrmLicense
	Inherits System.Windows.Forms.Form

	Public Line1(1) As Label
	Public LblDetails(8) As Label
	Public TxtDetails(4) As TextBox
    ''' <summary>
    ''' False after OK; true after Cancel or a user-initiated close. It is left unchanged by other
    ''' close reasons.
    ''' </summary>
    Public BlnCancelled As Boolean

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because the designer creates the underscore-named
        ' controls that these methods copy into the arrays.
        InitializeLine1()
        InitializeTxtDetails()
        InitializeLblDetails()
    End Sub

    ''' <summary>
    ''' Runs only on a real close. OK and Cancel merely hide the form, so its state stays readable
    ''' until then.
    ''' </summary>
    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Dispose(True)
    End Sub

    Public Sub InitializeLine1()
        Line1(1) = _Line1_1
        Line1(0) = _Line1_0
    End Sub

    Public Sub InitializeTxtDetails()
        TxtDetails(4) = _txtDetails_4
        TxtDetails(3) = _txtDetails_3
        TxtDetails(2) = _txtDetails_2
        TxtDetails(1) = _txtDetails_1
        TxtDetails(0) = _txtDetails_0
    End Sub

    Public Sub InitializeLblDetails()
        LblDetails(8) = _lblDetails_8
        LblDetails(7) = _lblDetails_7
        LblDetails(6) = _lblDetails_6
        LblDetails(1) = _lblDetails_1
        LblDetails(5) = _lblDetails_5
        LblDetails(4) = _lblDetails_4
        LblDetails(3) = _lblDetails_3
        LblDetails(2) = _lblDetails_2
        LblDetails(0) = _lblDetails_0
    End Sub

    ''' <summary>
    ''' Worked case: Amount 10 and TxtDetails(0) of 3 give 30.00; a TaxRate of 0.2 gives tax 6.00
    ''' and, when Taxable, a total of 36.00, otherwise 30.00. The tax line is filled either way.
    ''' </summary>
    Private Sub CboLocale_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CboLocale.SelectedIndexChanged
        On Error GoTo Err_CboLocale_Click
        Dim RS As ADODB.Recordset
        RS = New ADODB.Recordset
        ' Single quotes are doubled so a locale containing an apostrophe still forms a valid SQL
        ' literal.
        RS.Open("SELECT * FROM LicenseSettings WHERE Locale='" & Replace(CboLocale.Text, "'", "''") & "'", UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, ADODB.CommandTypeEnum.adCmdText)
        TxtDetails(1).Text = VB6.Format(RS.Fields("Amount").Value, "Standard")
        ' Option Strict Off lets these text values be multiplied directly. A non-numeric value
        ' raises an error that goes to the handler below.
        TxtDetails(2).Text = VB6.Format(TxtDetails(1).Text * TxtDetails(0).Text, "Standard")
        LblDetails(3).Text = RS.Fields("TaxDesc").Value
        TxtDetails(3).Text = VB6.Format(TxtDetails(2).Text * CDbl(RS.Fields("TaxRate").Value), "Standard")
        If RS.Fields("Taxable").Value Then
            TxtDetails(4).Text = VB6.Format(TxtDetails(2).Text * (1 + CDbl(RS.Fields("TaxRate").Value)), "Standard")

        Else
            TxtDetails(4).Text = VB6.Format(TxtDetails(2).Text, "Standard")

        End If
        ' The same currency is shown beside all four money rows.
        LblDetails(5).Text = RS.Fields("Currency").Value
        LblDetails(6).Text = RS.Fields("Currency").Value
        LblDetails(7).Text = RS.Fields("Currency").Value
        LblDetails(8).Text = RS.Fields("Currency").Value

        RS.Close()
        Exit Sub
Err_CboLocale_Click:
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Exit Sub
        Resume Next
    End Sub

    Private Sub Cmdcancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cmdcancel.Click
        BlnCancelled = True
        Me.Hide()
    End Sub

    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        BlnCancelled = False
        Me.Hide()
    End Sub

    Private Sub frmLicense_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim orsLicense As ADODB.Recordset
        Dim oldCursor As System.Windows.Forms.Cursor

        On Error GoTo Err_Handler
        oldCursor = Me.Cursor

        ' Restores saved placement under the application title. The numbers are passed as
        ' defaults.
        BrisaLinCommon.ClsSettings.LoadFormSettings(My.Application.Info.Title, Me, 5505, 2640, 4500, 4965)

        orsLicense = New ADODB.Recordset
        ' Reads the whole table in its stored order. Each row adds one Locale entry, so an empty
        ' table leaves the list empty.
        orsLicense.Open("LicenseSettings", UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified, ADODB.CommandTypeEnum.adCmdTableDirect)
        Do While Not orsLicense.EOF
            CboLocale.Items.Add(orsLicense.Fields("Locale").Value)
            orsLicense.MoveNext()
        Loop
        orsLicense.Close()

Err_ExitProc:
        ' Shared exit path for both success and error.
        Me.Cursor = oldCursor
        Exit Sub
Err_Handler:
        ' The handler resets the cursor and reports the error, then jumps to the shared exit,
        ' which puts back the cursor saved at the start.
        Me.Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(VB.Err.Description, MsgBoxStyle.Critical)
        GoTo Err_ExitProc
        Resume Next
    End Sub

    Private Sub frmLicense_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The Cancel value is captured and written back unchanged, so this handler never vetoes
        ' the close.
        Dim Cancel As Integer = CInt(IIf(eventArgs.Cancel, 1, 0))
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Then
            BlnCancelled = True
        End If
        BrisaLinCommon.ClsSettings.SaveFormSettings(My.Application.Info.Title, Me)
        eventArgs.Cancel = (Cancel <> 0)

    End Sub
End Class
