' Shows caller-supplied messages from an ADODB recordset in a one-column list view, with one of
' two icons per row chosen by the record's second field. RsMessages must be set before the form
' loads, because Load reads it through to EOF. BlnCancel becomes True when the user presses Cancel
' or when any row's second field is 1. Window settings are restored on load and saved on closing.
#Region "Imports"
Imports ADODB
Imports VB = Microsoft.VisualBasic
#End Region

Friend Class FrmMessages
    Inherits System.Windows.Forms.Form

#Region "Declarations"
    Public RsMessages As ADODB.Recordset
    Public BlnCancel As Boolean
    ''' <summary>
    ''' Set around InitializeComponent so that Resize events raised while the controls are being
    ''' built are ignored.
    ''' </summary>
    Private isInitializingComponent As Boolean
#End Region

    Public Sub New()
        MyBase.New()
        isInitializingComponent = True
        InitializeComponent()
        isInitializingComponent = False
    End Sub

#Region "Command Buttons"
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        BlnCancel = True
        Me.Close()

    End Sub

    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        Me.Close()
    End Sub
#End Region

    Private Sub frmMessages_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrLabel
        Dim ItmListView As System.Windows.Forms.ListViewItem
        Dim StrPath As String = ""

        BlnCancel = False

        Call BrisaLinCommon.ClsSettings.LoadFormSettings(My.Application.Info.Title, Me, 0, 0, 10000, 5000)
        StrPath = UpgradeSupport.BrisaLinCommonclsGlobal_definst.AppPath & "\Images\"
        ' The keys "1" and "2" are the image keys that each item's second field must match to get
        ' an icon.
        Me.ImgIcons.Images.Add("1", New System.Drawing.Icon(StrPath & "W95MBX03.ICO"))
        Me.ImgIcons.Images.Add("2", New System.Drawing.Icon(StrPath & "W95MBX04.ICO"))
        Me.LvwMessages.SmallImageList = Me.ImgIcons
        Me.LvwMessages.View = System.Windows.Forms.View.Details
        ' The column is one pixel narrower than the list, and Resize keeps it that way.
        Me.LvwMessages.Columns.Add("Message", Me.LvwMessages.Width - 1)
        Do Until RsMessages.EOF
            Me.LvwMessages.Items.Add(CStr(RsMessages.Fields(0).Value), CStr(RsMessages.Fields(1).Value))
            ' For example, with rows of type 2 and then 1, BlnCancel ends up True even if the user
            ' presses OK.
            If RsMessages.Fields(1).Value = 1 Then BlnCancel = True
            RsMessages.MoveNext()
        Loop

        ItmListView = Me.LvwMessages.FocusedItem
        ' Clears any highlighted row after loading.
        If Not ItmListView Is Nothing Then ItmListView.Selected = False
        Me.isInitializingComponent = False

        Exit Sub
ErrLabel:
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description & vbNewLine & "Source: frmMessages.Form_Load", MsgBoxStyle.Critical)
        ' Continues at the statement after the one that failed, so a missing icon file skips only
        ' that step.
        Resume Next
    End Sub

    Private Sub frmMessages_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Integer = IIf(eventArgs.Cancel = True, 1, 0)
        On Error GoTo ErrLabel

        Call BrisaLinCommon.ClsSettings.SaveFormSettings(My.Application.Info.Title, Me)

        Exit Sub
ErrLabel:
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description & vbNewLine & "Source: frmMessages.Form_QueryUnload", MsgBoxStyle.Critical)
        Resume Next
        eventArgs.Cancel = CBool(Cancel)
    End Sub

    Private Sub frmMessages_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If Me.isInitializingComponent = True Then Exit Sub
        On Error GoTo ErrLabel

        ' The column count is zero until Load adds the column, so early resizes change nothing.
        If Me.LvwMessages.Columns.Count = 1 Then Me.LvwMessages.Columns(0).Width = Me.LvwMessages.Width - 1

        Exit Sub
ErrLabel:
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description & vbNewLine & "Source: frmMessages.Form_Resize", MsgBoxStyle.Critical)
        Resume Next
    End Sub

    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Dispose(True)
    End Sub

    Private Sub LvwMessages_BeforeLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs) Handles LvwMessages.BeforeLabelEdit
        ' Message rows are read-only.
        eventArgs.CancelEdit = True
    End Sub

End Class
