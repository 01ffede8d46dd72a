''' <summary>
''' 001: the logger's rows, its error time stamp and the log file it writes.
''' </summary>
Public Class DebugConsoleControlTests

    ''' <summary>
    ''' Gives the text of each DebugLog row in list order. The assertions below match a row by its
    ''' start, its end or a fragment, never by the whole line.
    ''' </summary>
    Private Shared Function Rows(ByVal logger As DebugConsoleControl.DebugConsoleControl) As List(Of String)
        Return logger.DebugLog.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToList()
    End Function

    <Fact>
    Public Sub LogMessage_adds_the_message_rows_and_stamps_errors_only()
        ' OnUiThread runs the body on the single STA thread that owns every control, with a closer
        ' for stray message boxes.
        OnUiThread(Sub()
            Dim logger As New DebugConsoleControl.DebugConsoleControl("Tool")
            logger.LogMessage(New StackTrace(True), "first note")
            ' A plain message does not touch the error stamp, which stays "".
            Assert.Equal("", logger.GetLastErrorLogEntryDateTime())
            Assert.Contains(Rows(logger), Function(r) r.StartsWith("0: ") AndAlso r.EndsWith("Message: first note"))
            logger.LogMessage(New StackTrace(True), "An Error happened", True)
            ' An error entry sets the error stamp to the same value as the newest entry's stamp.
            ' The rows of this second call start with "1: ".
            Assert.Equal(logger.GetLastLogEntryDateTime(), logger.GetLastErrorLogEntryDateTime())
            Assert.Contains(Rows(logger), Function(r) r.StartsWith("1: ") AndAlso r.EndsWith("Message: Method in Call Stack."))
            ' The module row shows the given type's full name followed by "() Version: ".
            logger.LogModuleStartup(GetType(DebugConsoleControl.DebugConsoleControl), New StackTrace(True))
            Assert.Contains(Rows(logger), Function(r) r.Contains("Message: Module Starting Up: DebugConsoleControl.DebugConsoleControl() Version: "))
        End Sub)
    End Sub

    <Fact>
    Public Sub LogErrorMessage_logs_the_caught_error_without_a_box()
        OnUiThread(Sub()
            Dim logger As New DebugConsoleControl.DebugConsoleControl("Tool")
            ' ClosingMessageBoxes returns the captions of the boxes it closed, so an empty list
            ' shows that no box appeared.
            Dim boxes As List(Of String) = ClosingMessageBoxes(Sub() logger.LogErrorMessage(New InvalidOperationException("bad state"), False, False, "", ""))
            Assert.Empty(boxes)
            ' The row carries the exception's Message after " - Error Message: ".
            Assert.Contains(Rows(logger), Function(r) r.Contains("CAUGHT ERROR:") AndAlso r.Contains(" - Error Message: bad state"))
            Assert.NotEqual("", logger.GetLastErrorLogEntryDateTime())
        End Sub)
    End Sub

    <Fact>
    Public Sub AutoWriteLogFile_writes_every_row_into_the_log_folder()
        OnUiThread(Sub()
            ' A fresh folder means Single() sees only the file this test writes.
            Dim folder As String = NewFolder()
            Dim logger As New DebugConsoleControl.DebugConsoleControl("Tool")
            logger.LogApplicationStartup(New StackTrace(True))
            logger.AutoWriteLogFile(folder, "Tool_Logs", "Tool")
            Dim written As String = Directory.GetFiles(Path.Combine(folder, "Tool_Logs")).Single()
            Assert.EndsWith("__Tool.log", written)
            ' The rows are read after the write and must equal the file's lines, so the write
            ' notice checked below is in the file too.
            Assert.Equal(Rows(logger), System.IO.File.ReadAllLines(written))
            Assert.Contains(Rows(logger), Function(r) r.Contains("Message: Application Starting Up: "))
            ' The expected path uses "\", so this passes only where the logger joins the folder
            ' parts with a backslash.
            Assert.Contains(Rows(logger), Function(r) r.Contains("Message: Debug Log Written to File: " & folder & "\Tool_Logs\"))
        End Sub)
    End Sub

End Class
