' Shows a progress window for a multi-step fetch that other code runs, with one label and picture
' per step, a status bar, a progress bar and a cancel button. Each public Update method wraps a
' private setter in a matching delegate and runs it through Invoke, so a background thread can
' drive the form and waits until the control has changed. Cancel only raises a shared flag for the
' caller to read. On load the step captions are filled in and a timer starts that keeps pulling
' the form back to the front until it closes.
Imports Microsoft.VisualBasic.Compatibility

Friend Class FrmSynchronise
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Step states passed to UpdateBoldLabel; the shown code never uses their numeric values.
    ''' </summary>
    Public Enum LabelState
        ToDo = 0
        Doing = 1
        Done = 2
        NoPicture = 3
    End Enum

    ''' <summary>
    ''' Runs after the form has closed and disposes it and its controls, so later Update calls find
    ''' no window and do nothing.
    ''' </summary>
    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Dispose(True)
    End Sub

#Region "Update the progress bar"
	''' <summary>
	''' Invoke runs the setter on the thread that owns the form and blocks until it returns. If the
	''' form is gone or the setter throws, the empty Catch drops the exception and the call has no
	''' effect. The other Update methods follow the same pattern.
	''' </summary>
	Public Sub UpdateCancelEnabled(ByVal newBool As Boolean)
		
		Dim d As New SetCancelEnabledCallback(AddressOf SetCancelEnabled)
		
		Try
			Me.Invoke(d, New Object() {newBool})
			
		Catch
			
		End Try
	End Sub
	Public Delegate Sub SetCancelEnabledCallback(ByVal newBool As Boolean)
	Private Sub SetCancelEnabled(ByVal newBool As Boolean)
		
		Me.CmdCancel.Enabled = newBool
		
	End Sub
	Public Sub UpdateStatusBarText(ByVal newText As String)
		
		
		Dim d As New SetStatusBarTextCallback(AddressOf SetStatusBarText)
		Try
			Me.Invoke(d, New Object() {newText})
		Catch
			
        End Try
    End Sub
	Public Delegate Sub SetStatusBarTextCallback(ByVal newText As String)
	Private Sub SetStatusBarText(ByVal newText As String)
		
		' Only the first status bar item is written, so the bar needs at least one item.
		Me.StatusBar1.Items(0).Text = newText
		
	End Sub

	Public Sub UpdateLabel(ByVal index As Integer, ByVal newText As String)
		
		
		Dim d As New SetLabelCallback(AddressOf SetLabel)
		Try
			Me.Invoke(d, New Object() {index, newText})
		Catch
			
        End Try
    End Sub
	Public Delegate Sub SetLabelCallback(ByVal index As Integer, ByVal newText As String)
	Private Sub SetLabel(ByVal index As Integer, ByVal newText As String)
		
		' The index selects a step in the LblProgress array, which runs from 0 to 12 as set up on
		' load. An index out of range throws inside Invoke and is discarded by UpdateLabel.
		Me.LblProgress(index).Text = newText
		
	End Sub
    Public Sub UpdateBoldLabel(ByVal index As Integer, ByVal newState As LabelState)


        Dim d As New SetBoldLabelCallback(AddressOf SetBoldLabel)
        Try
            Me.Invoke(d, New Object() {index, newState})
        Catch

        End Try
    End Sub
    Public Delegate Sub SetBoldLabelCallback(ByVal index As Integer, ByVal newState As LabelState)
    Private Sub SetBoldLabel(ByVal index As Integer, ByVal newState As LabelState)

        Select Case newState
            Case LabelState.ToDo
                Me.LblProgress(index).Font = VB6.FontChangeBold(Me.LblProgress(index).Font, False)
                Me.Picture1(index).Image = UpgradeSupport.BrisaLinCommonclsGlobal_definst.GetPicture("ToDo2")

            Case LabelState.Doing
                Me.LblProgress(index).Font = VB6.FontChangeBold(Me.LblProgress(index).Font, True)
                Me.Picture1(index).Image = UpgradeSupport.BrisaLinCommonclsGlobal_definst.GetPicture("ToDo3")

            Case LabelState.Done
                Me.LblProgress(index).Font = VB6.FontChangeBold(Me.LblProgress(index).Font, False)
                Me.Picture1(index).Image = UpgradeSupport.BrisaLinCommonclsGlobal_definst.GetPicture("Checkmrk3green")

            Case LabelState.NoPicture
                Me.Picture1(index).Image = Nothing
        End Select


    End Sub
    Public Sub UpdateProgressBarValue(ByVal newValue As Integer)


        Dim d As New SetProgressBarValueCallback(AddressOf SetProgressBarValue)
        Try
            Me.Invoke(d, New Object() {newValue})
        Catch

        End Try
    End Sub
    Public Delegate Sub SetProgressBarValueCallback(ByVal newValue As Integer)
    Private Sub SetProgressBarValue(ByVal newValue As Integer)

        ' The value must lie between the bar's Minimum and Maximum, otherwise the assignment
        ' throws and UpdateProgressBarValue ignores it. For example, with Maximum 10 a value of 12
        ' leaves the bar unchanged, so set the maximum first.
        Me.PrgProgress.Value = newValue

    End Sub
    Public Sub UpdateProgressBarMaximum(ByVal newValue As Integer)


        Dim d As New SetProgressBarMaximumCallback(AddressOf SetProgressBarMaximum)
        Try
            Me.Invoke(d, New Object() {newValue})
        Catch

        End Try
    End Sub
    Public Delegate Sub SetProgressBarMaximumCallback(ByVal newValue As Integer)
    Private Sub SetProgressBarMaximum(ByVal newValue As Integer)

        Me.PrgProgress.Maximum = newValue

    End Sub
    Public Sub UpdateShown(ByVal show As Boolean)


        Dim d As New SetShownCallback(AddressOf SetShown)
        Try
            Me.Invoke(d, New Object() {show})
        Catch

        End Try
    End Sub
    Public Delegate Sub SetShownCallback(ByVal show As Boolean)
    ''' <summary>
    ''' Hide keeps the form and its handle alive, so the Update methods keep working while it is
    ''' hidden, unlike after closing.
    ''' </summary>
    Private Sub SetShown(ByVal show As Boolean)

        If show Then
            Me.Show()
        Else
            Me.Hide()
        End If

    End Sub

#End Region

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click


        ' Only sets the flag; the form stays open and no work is stopped here.
        UpgradeSupport.BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True

    End Sub

#Region "Initialise Form "
    Private Sub frmSynchronise_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '---------------------------------------
        'Use Connect.gif to animate the form
        '----------------------------------------
        On Error GoTo ErrTrap

        'If Connect.gif not there notify user
        If Dir$(UpgradeSupport.BrisaLinCommonclsGlobal_definst.AppPath & "\Images\Connect.gif") = "" Then
            BrisaLinCommon.ClsGlobal.RecordError("File '" & UpgradeSupport.BrisaLinCommonclsGlobal_definst.AppPath & "\Images\Connect.gif' not found. Please locate and place in the BrisaLin Images Folder.", MsgBoxStyle.Information)
        Else
            'Set picture
            Animation1.Image = System.Drawing.Image.FromFile(UpgradeSupport.BrisaLinCommonclsGlobal_definst.AppPath & "/Images/Connect.gif")
        End If

        ' Both the normal exit and the error path reach ExitHere, which puts this cursor back.
        Dim SaveCursor As System.Windows.Forms.Cursor = Me.Cursor 'Save Cursor icon
        'Set Labels
        LblProgress(0).Text = "Fetch Stock && Validation Types"
        LblProgress(1).Text = "Fetch Sections"
        LblProgress(2).Text = "Fetch Categories"
        LblProgress(3).Text = "Fetch Sub-Categories"
        LblProgress(4).Text = "Fetch Data Fields"
        LblProgress(5).Text = "Fetch Data Dependencies"
        LblProgress(6).Text = "Fetch Rollover Calculation Fields"
        LblProgress(7).Text = "Fetch General"
        LblProgress(8).Text = "Fetch Group Types"
        LblProgress(9).Text = "Fetch Locales && Locations"
        LblProgress(10).Text = "Fetch Other"
        ' Rows 11 and 12 start blank and without a picture, so they show nothing until a caller
        ' fills them.
        LblProgress(11).Text = ""
        LblProgress(12).Text = ""
        Picture1(11).Image = Nothing
        Picture1(12).Image = Nothing

        ' Starts the reactivation timer; FormClosing stops it so it does not tick during shutdown.
        Timer1.Start()

ExitHere:
        Me.Cursor = SaveCursor 'Restore cursor
        Exit Sub 'Don't fall through to error trap

ErrTrap:
        Me.Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHere

    End Sub

    Private Sub frmSynchronise_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Stop()

    End Sub

    ''' <summary>
    ''' On each tick, if another form of this application is active, this one takes focus back. When
    ''' no form of the application is active, ActiveForm is Nothing and nothing happens, so
    ''' switching to another program is not interrupted.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not Form.ActiveForm Is Nothing Then
            If Form.ActiveForm.Name <> Me.Name Then
                Me.Activate()
            End If
        End If
    End Sub

#End Region
End Class
