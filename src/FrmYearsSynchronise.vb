' Shows a dialog that lists years grouped under bold farm heading rows, lets the user tick which
' years to synchronise, and writes each tick back to the Calculate field of the Year table. The
' constructor sets up the grid columns. Load fills the rows from one of two commands on the shared
' connection, chosen by MblnNormalMode, and then reopens mADOrs on the Year table for batch
' updates. OK matches each grid row to its record by ID and saves it. Closing without a successful
' OK sets the shared SynchroniseCancel flag, so MblnNormalMode must be set before the form is
' shown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports BrisaLinCommon
Friend Class FrmYearsSynchronise
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Values are grid column indexes. Load adds each row as tab-separated text in this order.
    ''' </summary>
    Private Enum enumYearsSync
		colID = 0
		colFarmName
		colCalculate
		colYearName
		colLoginName
		colStdEdited
		colCalculated
		colNumberOfCols
	End Enum

    Private mId As Integer
    Private mGrid As ClsGrid
	Private mADOrs As ADODB.Recordset
    ''' <summary>
    ''' True runs YearsAvailableForSynch with the plain title; False runs AvailableYears with the
    ''' benchmark title.
    ''' </summary>
    Public MblnNormalMode As Boolean
    ''' <summary>
    ''' Set by OK and cleared again if saving fails; FormClosing reads it to decide whether the
    ''' close counts as a cancel.
    ''' </summary>
    Private mbOKPressed As Boolean
    Private isInitializingComponent As Boolean

    Public Sub New()
        MyBase.New()
        isInitializingComponent = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        isInitializingComponent = False
        ' Must follow InitializeComponent because it configures VSFlexGrid1, which only exists
        ' after that call.
        Form_Initialize_Renamed()
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Dispose(True)
    End Sub

    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        Dim lngRow As Integer
        Dim oldCursor As System.Windows.Forms.Cursor

        On Error GoTo ErrorHandler

        oldCursor = Cursor
        mbOKPressed = True

        ' Update For each year
        With mADOrs
            ' Rows start at 2 because row 0 is the header and row 1 is always the first farm
            ' heading added by Load.
            For lngRow = 2 To VSFlexGrid1.Rows - 1
                ' Find searches forward from the current record with no skip, and Requery moves
                ' the position, so each row's search restarts from the first record.
                .MoveFirst()
                If Not .EOF Then
                    ' If the row has an ID
                    If CStr(VSFlexGrid1.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, lngRow, enumYearsSync.colID)) > "" Then
                        ' Find the corresponding year
                        .Find("ID=" & CStr(VSFlexGrid1.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, lngRow, enumYearsSync.colID)), 0, SearchDirectionEnum.adSearchForward)
                        ' When no record matches, for example "ID=42" with no such year, Find
                        ' leaves the recordset at EOF and the row is skipped.
                        If Not .EOF Then
                            ' Update the value
                            .Fields("Calculate").Value = VSFlexGrid1.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, lngRow, FrmYearsSynchronise.enumYearsSync.colCalculate)
                            ' Each row is committed on its own, so an error partway through leaves
                            ' the rows already processed saved.
                            .UpdateBatch()

                            ' refresh record (requery) so that original values are reset
                            .Requery()

                        End If
                    End If
                End If
            Next lngRow
        End With
        ' Close raises FormClosing while mbOKPressed is still True, so the cancel flag stays
        ' unset; the error path jumps past this and the dialog stays open.
        Me.Close()

ExitHandler:
        Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
        ' Not saved, so closing the dialog now cancels the synchronisation.
        mbOKPressed = False
        ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
    End Sub

    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        Call SelectAll()
    End Sub

    ''' <summary>
    ''' Only rows with an ID, the years, are ticked, so farm heading rows stay blank.
    ''' </summary>
    Public Sub SelectAll(Optional ByRef bselect As Boolean = True)

        Dim lngRow As Integer
        For lngRow = 2 To VSFlexGrid1.Rows - 1
            If VSFlexGrid1.TextMatrix(lngRow, enumYearsSync.colID).Length > 0 Then
                ' A Boolean written into the Boolean-typed column shows as a ticked or cleared
                ' checkbox.
                VSFlexGrid1.TextMatrix(lngRow, enumYearsSync.colCalculate) = bselect
            End If
        Next lngRow

    End Sub

	Private Sub CmdUnSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdUnSelect.Click
		Call SelectAll(False)
		
	End Sub
	
	Private Sub Form_Initialize_Renamed()
		Dim oldCursor As System.Windows.Forms.Cursor

        On Error GoTo ErrorHandler

		oldCursor = Cursor
		
        mGrid = New ClsGrid
		mGrid.Grid = VSFlexGrid1
		
        ' The new recordset starts closed, which makes Load run its query.
        mADOrs = New ADODB.Recordset
		
		ClsSettings.LoadFormSettings(My.Application.Info.Title, Me, 0, 0, 8000, 5000)
		' The saved layout is loaded first, so the column count, hidden columns and headers set
		' below override whatever the file holds.
		ClsGlobal.LoadGrid(VSFlexGrid1, "", ClsGlobal.GetAppDataPath() & "Grids\Grid_YearsSyncronise.xml")
		
		With VSFlexGrid1
			.Cols = enumYearsSync.colNumberOfCols
			.ColHidden(enumYearsSync.colID) = True
			.ColHidden(enumYearsSync.colLoginName) = True
			.ColHidden(enumYearsSync.colCalculated) = True
			' Keeping only the header row means Load's first AddItem lands at row 1, the layout OK
			' and SelectAll rely on.
			.Rows = 1
			.TextMatrix(0, enumYearsSync.colID) = "ID"
            .TextMatrix(0, enumYearsSync.colFarmName) = "Farm"
            .TextMatrix(0, enumYearsSync.colCalculate) = "Synchronise ?"
            .TextMatrix(0, enumYearsSync.colYearName) = "Year       "
			.TextMatrix(0, enumYearsSync.colLoginName) = "Login Name"
			.TextMatrix(0, enumYearsSync.colStdEdited) = "Std Area/Altered"
			' The Boolean type draws checkboxes and keeps the cell text to True or False for OK to
			' save.
			.ColDataType(enumYearsSync.colCalculate) = GetType(Boolean)
			.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarComplete
            ' The outline tree is drawn in the farm column, so the level-1 heading rows collapse
            ' and expand their years.
            .OutlineCol = enumYearsSync.colFarmName
			.AllowBigSelection = False
			.AllowSelection = False
			.ExtendLastCol = True
            .GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
            .MergeCells = C1.Win.C1FlexGrid.Classic.MergeSettings.flexMergeSpill
			.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeColumns ' Catch it when the thumb comes off the column
		End With

ExitHandler:
        Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
		ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
    End Sub

    Private Sub FrmYearsSynchronise_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim oldCursor As System.Windows.Forms.Cursor
        Dim strFarmName As String

        On Error GoTo ErrorHandler

        oldCursor = Cursor

        If MblnNormalMode Then
            Me.Text = "Synchronise - Select Years"
        Else
            Me.Text = "Synchronise - Select Benchmark Years"
        End If

		With VSFlexGrid1

            If mADOrs Is Nothing Then mADOrs = New Recordset
            ' Execute returns a new recordset that replaces the empty one created during
            ' initialisation.
            If mADOrs.State = ADODB.ObjectStateEnum.adStateClosed Then
                If MblnNormalMode Then
                    Me.mADOrs = BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("YearsAvailableForSynch")
                Else
                    Me.mADOrs = BrisaLinCommonclsGlobal_definst.ADOGlobalConn.Execute("AvailableYears")
                End If
            End If

            ' Assumes results come grouped by FarmName: rows (A,1),(A,2),(B,3) give heading A,
            ' years 1 and 2, then heading B, year 3; a farm that reappears later gets a second
            ' heading.
            Do While Not mADOrs.EOF
                strFarmName = mADOrs.Fields("FarmName").Value
                ' The leading tab leaves the ID cell empty and puts the name in the farm column;
                ' that empty ID is how OK and SelectAll recognise heading rows.
                .AddItem(vbTab & strFarmName)
                .IsSubtotal(.Rows - 1) = True
                .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
                .RowOutlineLevel(.Rows - 1) = 1
                .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpFontBold, .Rows - 1, enumYearsSync.colFarmName) = True

                If Not mADOrs.EOF Then
                    Do While strFarmName = CStr(mADOrs.Fields("FarmName").Value)
                        ' The fields are written in enum column order: ID, empty farm, False for
                        ' the tick, year name, full name, and Altered or Standard from IsFreeArea;
                        ' the calculated column stays blank.
                        .AddItem(CStr(mADOrs.Fields("ID").Value) & vbTab & vbTab & False & vbTab & CStr(mADOrs.Fields("Name").Value) & vbTab & CStr(mADOrs.Fields("Fullname").Value) & vbTab & CStr(IIf(mADOrs.Fields("IsFreeArea").Value, "Altered", "Standard")))

                        mADOrs.MoveNext()
                        ' Needed because the loop test reads FarmName, which cannot be read once
                        ' the recordset is at EOF.
                        If mADOrs.EOF Then Exit Do
                    Loop
                End If
            Loop

            ' An argument of -1 expands every outline level, so all years are visible.
            .Outline(-1)
            .AutoSizeCols(enumYearsSync.colFarmName, .Cols - 1, 20)

            ' Selects the first year row, just under the first heading.
            .Row = 2

        End With

        mADOrs.Close()
        ' ADO will not reopen a recordset that is still open, so it is closed first; the keyset
        ' cursor with batch optimistic locking supports the Find, UpdateBatch and Requery calls in
        ' OK.
        mADOrs.Open("[Year]", BrisaLinCommonclsGlobal_definst.ADOGlobalConn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdTable)
ExitHandler:
        Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
		ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
	End Sub
	
    Private Sub frmYearsSynchronise_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Integer = IIf(eventArgs.Cancel, 1, 0)
        Dim oldCursor As System.Windows.Forms.Cursor
        Dim unloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        On Error GoTo ErrorHandler

        oldCursor = Cursor

        ' Cmdcancel sets this flag itself before closing. After OK has saved, mbOKPressed keeps
        ' the flag unset.
        If unloadMode = System.Windows.Forms.CloseReason.UserClosing And Not mbOKPressed Then
            BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        End If

        ' Saves the window position and size that the initialisation code restores the next time
        ' the form opens.
        ClsSettings.SaveFormSettings(My.Application.Info.Title, Me)

        ' Close the recordset
        If mADOrs.ActiveConnection.State = ConnectionState.Open Then
            mADOrs.Close()
        End If

ExitHandler:
        ' Runs on both the normal and the error path, so the recordset reference is always
        ' dropped.
        mADOrs = Nothing
        Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
        eventArgs.Cancel = (Cancel <> 0)

    End Sub
	
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Private Sub frmYearsSynchronise_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        mGrid = Nothing
        mADOrs = Nothing

    End Sub
	
    Private Sub VSFlexGrid1_AfterSort(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.SortColEventArgs) Handles VSFlexGrid1.AfterSort

		Dim oldCursor As System.Windows.Forms.Cursor
		
		On Error GoTo ErrorHandler
		
		oldCursor = Cursor
		
		mGrid.ChooseRow(mId)
		
ExitHandler:
		Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
		ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
	End Sub
	
	Private Sub VSFlexGrid1_AfterUserResize(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.RowColEventArgs) Handles VSFlexGrid1.AfterResizeColumn, VSFlexGrid1.AfterResizeRow

		Dim oldCursor As System.Windows.Forms.Cursor
		
		On Error GoTo ErrorHandler
		
		oldCursor = Cursor
		
        ' Writes the layout to the same file the initialisation code loads, so resized widths
        ' persist between openings.
        ClsGlobal.SaveGrid(VSFlexGrid1, "", ClsGlobal.GetAppDataPath() & "Grids\Grid_YearsSyncronise.xml")

ExitHandler:
        Cursor = oldCursor
        Exit Sub
ErrorHandler:
        Cursor = System.Windows.Forms.Cursors.Default
        ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        GoTo ExitHandler
        Resume Next
	End Sub
	
	Private Sub VSFlexGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VSFlexGrid1.Click

        If VSFlexGrid1.Col = FrmYearsSynchronise.enumYearsSync.colCalculate Then
            ' Opening the editor on a single click lets one click toggle the checkbox.
            VSFlexGrid1.EditCell()

        End If

    End Sub
	
	Private Sub Cmdcancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cmdcancel.Click
        ' FormClosing would also set this because mbOKPressed is False, but setting it here does
        ' not depend on that check.
        BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
		Me.Close()
	End Sub
	
End Class
