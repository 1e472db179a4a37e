' Lists the farms available for synchronisation in an outline grid, grouped under their login
' names, and lets the user tick the farms to synchronise. Initialisation fills the grid from one
' query and then reopens the shared recordset on the Farm table, which the OK handler searches by
' ID to store each tick in its Purchase field. On OK, a ticked farm is rejected unless it has an
' admitted account group of the required type. Rejected farms are listed to the user and raise the
' global SynchroniseCancel flag, which Cancel also raises. The row-change and sort handlers share
' mId so the current farm can be found again after sorting.
Option Strict Off
Option Explicit On

Imports BrisaLinCommon.ClsGlobal
Imports VB = Microsoft.VisualBasic

Friend Class FrmFarmsSynchronise
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' ID of the farm on the grid's current row, set by RowColChange and read after a sort. It is 0
	''' on title and login-name rows.
	''' </summary>
	Private mId As Integer
	Private mGrid As BrisaLinCommon.ClsGrid
	''' <summary>
	''' Holds the synchronisation query while the grid is filled, then the Farm table opened for
	''' batch updates. CmdOk_Click depends on that second state.
	''' </summary>
	Private mADOrs As ADODB.Recordset
	Private isInitializingComponent As Boolean
	''' <summary>
	''' Column order must match the tab-separated fields in AddItem.
	''' </summary>
	Private Enum enumFarmsSync
		''' <summary>
		''' Values count from 0, so colID is column 0 and colNumberOfCols is 4, the column count
		''' given to the grid.
		''' </summary>
		colID
		colLoginName
		colPurchase
		colFarmName
        colNumberOfCols
    End Enum

    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Dispose(True)
    End Sub

    ' Marks all rows as values as according to the bselect booleam value
    Public Sub SelectAll(Optional ByVal bselect As Boolean = True)
        Dim i As Integer

        ' Login-name rows have an empty ID cell and are skipped, so only farm rows get a tick.
        ' With Option Strict Off the Boolean is stored as the text "True" or "False", which is the
        ' text CmdOk_Click compares against.
        For i = 2 To VSFlexGrid1.Rows - 1 ' Rows 0 and 1 are for Headers
            If VSFlexGrid1.TextMatrix(i, enumFarmsSync.colID).Length > 0 Then
                VSFlexGrid1.TextMatrix(i, enumFarmsSync.colPurchase) = bselect
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Checks each farm row against its Farm table record. Ticked farms are checked for group
    ''' admission, and Purchase is saved as True or False. The form then closes, even when some
    ''' farms were rejected.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        On Error GoTo Err_Renamed
        Dim lADOAccountGroupRecordset As ADODB.Recordset
        Dim lUserMessage As String = ""

        Dim oldCursor As System.Windows.Forms.Cursor = Me.Cursor
        lADOAccountGroupRecordset = New ADODB.Recordset
        Dim lSQL As String = "SELECT FarmGroup.ID, FarmGroup.FarmID, FarmGroup.GroupID, FarmGroup.FarmOK, FarmGroup.GroupOK, GroupType.Description " & _
        "FROM GroupType INNER JOIN (Group_ INNER JOIN FarmGroup ON Group_.ID = FarmGroup.GroupID) ON " & _
        "GroupType.ID = Group_.GroupTypeID;"
        ' A keyset cursor is used so the recordset can be rewound with MoveFirst for every farm.
        lADOAccountGroupRecordset.Open(lSQL, UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        Dim i As Integer

        With mADOrs
        For i = 2 To VSFlexGrid1.Rows - 1 ' Rows 0 and 1 are for Headers
            ' Find only searches forward from the current record, so rewinding first lets an ID be
            ' found whatever the grid order. If Find ends at EOF, no Farm record has that ID and
            ' the row is left unchanged.
            .MoveFirst()
            If Not .EOF Then
                If VSFlexGrid1.TextMatrix(i, enumFarmsSync.colID).Length > 0 Then
                    ' For example, a row whose hidden ID cell holds 17 searches with the criterion
                    ' "ID=17".
                    .Find("ID=" & VSFlexGrid1.TextMatrix(i, enumFarmsSync.colID), 0, ADODB.SearchDirectionEnum.adSearchForward)   ' find the first single entry as identifed from the the farmssynchronise tree
                        If Not .EOF Then
                            If VSFlexGrid1.TextMatrix(i, enumFarmsSync.colPurchase) = "True" Then
                                ' check that farm as confirmed that it has Accepted admittance to a BrisaLin group
                                lADOAccountGroupRecordset.MoveFirst()   ' Find the farm, its group and the type of group (should be a BrisaLin Account Group)
                                ' Scans every group row for each selected farm. A farm passes if
                                ' any one of its rows has both flags set and the "BrisaLin
                                ' Account" type. A null FarmID or flag makes the conversions below
                                ' raise an error.
                                While Not lADOAccountGroupRecordset.EOF
                                    If CInt(lADOAccountGroupRecordset.Fields("FarmID").Value) = CInt(VSFlexGrid1.TextMatrix(i, enumFarmsSync.colID)) Then
                                        ' set the group admittance flag
                                        If CBool(lADOAccountGroupRecordset.Fields("FarmOK").Value) And CBool(lADOAccountGroupRecordset.Fields("GroupOK").Value) And CStr(lADOAccountGroupRecordset.Fields("Description").Value) = "BrisaLin Account" Then
                                            Exit While
                                        End If
                                    End If
                                    lADOAccountGroupRecordset.MoveNext()
                                End While
                                ' EOF here means the loop ran off the end without reaching Exit
                                ' While, so no row for this farm met all three conditions.
                                If lADOAccountGroupRecordset.EOF Then ' reached the end of the Account group file but not the farm so the farm hasnt been accepted in to an appropriate account group
                                    lUserMessage &= "    " & VSFlexGrid1.TextMatrix(i, enumFarmsSync.colFarmName) & Environment.NewLine
                                    VSFlexGrid1.TextMatrix(i, enumFarmsSync.colPurchase) = "False"
                                    ' The grid tick is cleared as well as the table field, so the
                                    ' grid matches what is saved.
                                    .Fields("Purchase").Value = "False"
                                    ' The Farm table was opened batch-optimistic, which keeps
                                    ' edits locally until UpdateBatch sends them. Each change is
                                    ' therefore sent at once.
                                    .UpdateBatch()
                                Else
                                    .Fields("Purchase").Value = "True"
                                    .UpdateBatch()
                                End If
                            Else
                                ' unselect the farm if it is
                                .Fields("Purchase").Value = "False"
                                .UpdateBatch()
                            End If ' VSFlexGrid1.TextMatrix(i, enumFarmsSync.colPurchase) = "True" 
                        End If ' Not .EOF
                    End If  ' VSFlexGrid1.TextMatrix(i, enumFarmsSync.colID).Length > 0
            End If ' Not .EOF
        Next i
        End With

        ' Each rejected farm appears on its own indented line. The cancel flag is set after the
        ' user acknowledges the message.
        If lUserMessage.Length > 0 Then
            MessageBox.Show("Synchronise cannot proceed as the following farm(s) are NOT joined to a BrisaLin Account Group:" & _
            Environment.NewLine & Environment.NewLine & lUserMessage & Environment.NewLine & _
            "Please check with these Farms(s) that you have both APPLIED to join a Group as well as then ADMITTED the Farm to that Group" & Environment.NewLine & _
             Environment.NewLine & "Select OK to continue and complete the joining of the Farm(s) to a BrisaLin Account Group", "PelreNor", _
            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            UpgradeSupport.BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        End If

        ' Falls through into ErrLabel so the lookup recordset is closed and the cursor is
        ' restored.
        Me.Close()
ErrLabel:
        If lADOAccountGroupRecordset IsNot Nothing AndAlso lADOAccountGroupRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then lADOAccountGroupRecordset.Close()
        Cursor = oldCursor
        Exit Sub
' On error, the Close call is skipped and the form stays open. Resume ErrLabel still closes the
' lookup recordset.
Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume ErrLabel
        Resume Next
    End Sub


    Private Sub Cmdcancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cmdcancel.Click
        UpgradeSupport.BrisaLinCommonclsGlobal_definst.SynchroniseCancel = True
        Me.Close()
    End Sub

	
	Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
		SelectAll()
	End Sub
	
	Private Sub CmdUnSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdUnSelect.Click
		SelectAll(False)
	End Sub
	
	
    ''' <summary>
    ''' Builds the grid: a title row, then a bold outline header for each login name with its farm
    ''' rows beneath.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        On Error GoTo Err_Renamed
        Dim oldCursor As System.Windows.Forms.Cursor
        Dim lLoginName As String
        Dim lSQL As String

        oldCursor = Me.Cursor

        mGrid = New BrisaLinCommon.ClsGrid
        mGrid.Grid = VSFlexGrid1
        mADOrs = New ADODB.Recordset

        BrisaLinCommon.ClsSettings.LoadFormSettings(My.Application.Info.Title, Me, 0, 0, 8000, 5000)

        lSQL = "Select * From FarmsAvailableForSynch"
        mADOrs.Open(lSQL, UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        ' The saved layout is loaded before the settings below, so the column count, hidden ID
        ' column and Boolean tick column override whatever the file holds.
        Call BrisaLinCommon.ClsGlobal.LoadGrid(VSFlexGrid1, "", BrisaLinCommon.ClsGlobal.GetAppDataPath & "Grids\Grid_FarmsSyncronise.xml")

        With VSFlexGrid1

            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSymbolsLeaf
            .OutlineCol = enumFarmsSync.colLoginName
            .Cols = enumFarmsSync.colNumberOfCols
            .ColHidden(enumFarmsSync.colID) = True
            .ColDataType(enumFarmsSync.colPurchase) = GetType(Boolean)
            .AllowBigSelection = False
            .AllowSelection = True
            .ExtendLastCol = True
            .GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
            .MergeCells = C1.Win.C1FlexGrid.Classic.MergeSettings.flexMergeSpill
            .AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeColumns


            .Rows = 1 ' First row will always be a title row. Do it here after getting and setting formatting for this grid
            .TextMatrix(0, enumFarmsSync.colPurchase) = "Synchronise ?"
            .TextMatrix(0, enumFarmsSync.colFarmName) = "Farm"
            .TextMatrix(0, enumFarmsSync.colLoginName) = "Login Name"

            ' mADOrs was opened just above, so it is closed and reopened here, which puts it back
            ' on its first record before the grid is filled.
            If mADOrs Is Nothing Then
                mADOrs = New ADODB.Recordset
            Else
                If mADOrs.State = ADODB.ObjectStateEnum.adStateOpen Then
                    mADOrs.Close()
                    mADOrs.Open(lSQL, UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                End If

            End If

            ' Go through all the farms, looking for new login names for farms
            While Not mADOrs.EOF
                ' The leading tab leaves column 0 empty and puts the login name in column 1. That
                ' empty ID cell is what marks header rows everywhere else in the form.
                lLoginName = CStr(mADOrs.Fields("LoginName").Value)
                .AddItem(vbTab & lLoginName)
                ' Expand the leaves
                .IsSubtotal(.Rows - 1) = True
                .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
                .RowOutlineLevel(.Rows - 1) = 1
                .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpFontBold, .Rows - 1, enumFarmsSync.colLoginName) = True
                If Not mADOrs.EOF Then
                    ' Reads consecutive records that share the login name. Grouping relies on the
                    ' query returning equal names next to each other. Records A, A, B give header
                    ' A with two farms, then header B with one farm. A name that reappears later
                    ' gets a second header.
                    While (lLoginName = CStr(mADOrs.Fields("LoginName").Value))         ' process all the farms for that login name
                        ' The fields are, in column order: ID, an empty login cell, False (shown
                        ' as "False"), and the farm name.
                        .AddItem(CStr(mADOrs.Fields("ID").Value) & vbTab & vbTab & False & vbTab & CStr(mADOrs.Fields("Name").Value) & vbTab)
                        mADOrs.MoveNext()
                        If mADOrs.EOF Then
                            Exit While
                        End If
                    End While
                End If
            End While

            ' Expands every outline level so all farm rows are visible.
            .Outline(-1)
            .AutoSizeCols(enumFarmsSync.colLoginName, .Cols - 1, 20)

            ' Row 0 is the title and row 1 the first login header, so row 2 is the first farm when
            ' the query returned any records.
            .Row = 2 ' default to first accessible row of monitor. first row is gridtitile row - 0
        End With 'VSFlexGrid1

        mADOrs.Close()
        ' Reopens the recordset as the whole Farm table in batch-optimistic mode. CmdOk_Click
        ' finds records in it by ID and edits Purchase.
        mADOrs.Open("Farm", UpgradeSupport.BrisaLinCommonclsGlobal_definst.ADOGlobalConn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdTable)

' Reached on success as well as after an error, so the cursor is always restored.
Err_Exit:
        Me.Cursor = oldCursor
        Exit Sub

Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume Err_Exit
        Resume Next

    End Sub

    Private Sub frmFarmsSynchronise_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Integer = IIf(eventArgs.Cancel, 1, 0)
        On Error GoTo Err_Renamed
        Dim oldCursor As System.Windows.Forms.Cursor = Me.Cursor
        ' Saves the form's settings, the counterpart of LoadFormSettings in initialisation.
        BrisaLinCommon.ClsSettings.SaveFormSettings(My.Application.Info.Title, Me)

        ' Closes the recordset before the reference is dropped at ErrLabel. The Closed handler
        ' also clears it.
        If mADOrs.State = ADODB.ObjectStateEnum.adStateOpen Then mADOrs.Close()

ErrLabel:
        mADOrs = Nothing
        Cursor = oldCursor
        Exit Sub
Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume ErrLabel
        Resume Next
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frmFarmsSynchronise_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        mGrid = Nothing
        mADOrs = Nothing
    End Sub
	
	
	Private Sub VSFlexGrid1_AfterSort(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.SortColEventArgs) Handles VSFlexGrid1.AfterSort
        On Error GoTo Err_Renamed
        Dim oldCursor As System.Windows.Forms.Cursor = Cursor

        ' Passes the ID remembered from the last row change to the grid helper, which was bound to
        ' VSFlexGrid1 during initialisation.
        mGrid.ChooseRow(mId)

ErrLabel:
        Cursor = oldCursor
        Exit Sub
Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume ErrLabel
        Resume Next
    End Sub
	
    Private Sub VSFlexGrid1_AfterUserResize(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.RowColEventArgs) Handles VSFlexGrid1.AfterResizeColumn, VSFlexGrid1.AfterResizeRow
        On Error GoTo Err_Renamed
        Dim oldCursor As System.Windows.Forms.Cursor = Cursor

        ' Saves the layout to the same file initialisation loads, so column and row sizes carry
        ' over to the next time the form opens.
        BrisaLinCommon.ClsGlobal.SaveGrid(VSFlexGrid1, "", BrisaLinCommon.ClsGlobal.GetAppDataPath & "Grids\Grid_FarmsSyncronise.xml")

ErrLabel:
        Cursor = oldCursor
        Exit Sub
Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume ErrLabel
        Resume Next
    End Sub
	
    Private Sub VSFlexGrid1_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VSFlexGrid1.RowColChange
        On Error GoTo Err_Renamed
        Dim oldCursor As System.Windows.Forms.Cursor = Cursor

        ' Val of an empty header cell gives 0.
        mId = CInt(Val(VSFlexGrid1.TextMatrix(VSFlexGrid1.Row, enumFarmsSync.colID)))


ErrLabel:
        Cursor = oldCursor
        Exit Sub
Err_Renamed:
        Cursor = System.Windows.Forms.Cursors.Default
        BrisaLinCommon.ClsGlobal.RecordError(Err.Description, MsgBoxStyle.Critical)
        Resume ErrLabel
        Resume Next
    End Sub
  
    Private Sub VSFlexGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VSFlexGrid1.Click
        ' Only the tick column is opened for editing on a click, so login names and farm names
        ' cannot be edited this way.
        If VSFlexGrid1.Col = enumFarmsSync.colPurchase Then VSFlexGrid1.EditCell()
    End Sub
End Class
