''' <summary>
''' What the host program and the synchronise library share: the local database connection, the
''' cancel flag, the host's status bar and progress bar, the settings, and the common helpers.
''' </summary>
Public Class ClsGlobal

    Public Enum EcmConnectMode
        Synchronise
        CheckTime
        CheckPassword
        ClearMe
    End Enum

    Public Enum ESynchronise
        FAILED
        CANCEL
        COMPLETED
    End Enum

    Public Enum ErResult
        FAILED
        CANCEL
        PASSWORDOK
        FAIL_PRIOR_SYNCH
        FAIL_GET_DATA
        WRONG_PASSWORD
        FAIL_PLACE_DATA
        WRONG_NAME
        ERROR_OCCURRED
    End Enum

    Public Enum eACCOUNT_STATUS
        eINSUFFICIENT_CREDIT
        eTRANSACTION_COMPLETE
    End Enum

    Public ADOGlobalConn As New ADODB.Connection
    Public SynchroniseCancel As Boolean
    Public AppPath As String = ""
    Public AppTitle As String = ""
    Public StatusBar As StatusStrip
    Public ProgressBar As ProgressBar
    Public Settings As New ClsSettings

    ''' <summary>A picture from the Images folder under AppPath, by name without extension.</summary>
    Public Function GetPicture(ByVal name As String) As Image
        Return Image.FromStream(New MemoryStream(File.ReadAllBytes(Path.Combine(AppPath, "Images", name & ".gif"))))
    End Function

    ''' <summary>
    ''' The server's time as this client knows it: now, moved by the ClientAdjustment (server minus
    ''' client, in seconds) that CompareTimeSettings keeps in the [DateTime] table.
    ''' </summary>
    Public Function GetServerTime() As Date
        Dim rs As ADODB.Recordset = ADOGlobalConn.Execute("SELECT ClientAdjustment FROM [DateTime]")
        If rs.EOF OrElse IsDBNull(rs.Fields(0).Value) Then Return Date.Now
        Return Date.Now.AddSeconds(CDbl(rs.Fields(0).Value))
    End Function

    ''' <summary>Adds the message to the error log and, unless show is False, shows it.</summary>
    Public Shared Sub RecordError(ByVal message As String, ByVal style As MsgBoxStyle, Optional ByVal show As Boolean = True)
        File.AppendAllText(GetAppDataPath() & "Errors.log", Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & Environment.NewLine)
        If show Then MsgBox(message, style)
    End Sub

    ''' <summary>The per-user data folder, ending in a separator.</summary>
    Public Shared Function GetAppDataPath() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrisaLin")
        Directory.CreateDirectory(folder)
        Return folder & Path.DirectorySeparatorChar
    End Function

    ''' <summary>Restores the grid's column layout from the file, when there is one.</summary>
    Public Shared Sub LoadGrid(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal name As String, ByVal fileName As String)
        fileName = localPath(fileName)
        If Not File.Exists(fileName) Then Exit Sub
        Dim widths = XElement.Load(fileName).Elements("Col").ToList()
        grid.Cols = widths.Count
        For i As Integer = 0 To widths.Count - 1
            grid.Columns(i).Width = CInt(widths(i).Attribute("Width"))
        Next
    End Sub

    ''' <summary>Keeps the grid's column layout in the file.</summary>
    Public Shared Sub SaveGrid(ByVal grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal name As String, ByVal fileName As String)
        fileName = localPath(fileName)
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Dim layout As New XElement("Grid", New XAttribute("Name", name))
        For Each column As DataGridViewColumn In grid.Columns
            layout.Add(New XElement("Col", New XAttribute("Width", column.Width)))
        Next
        layout.Save(fileName)
    End Sub

    Private Shared Function localPath(ByVal fileName As String) As String
        Return fileName.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

End Class
