' Provides a debug console user control that collects log entries as rows in a list view,
' optionally scrolls to the newest row, and can save all rows to a timestamped log file.
' LogMessage is the central entry point: LogErrorMessage, the startup loggers and both file
' writers all route their text through it, and it fills the list through LogData. Each entry
' shares one LogIndex value across its rows, records the last entry and error timestamps, and
' raises DebugLogUpdated until DebugLog is next read. The file writers copy the list view's rows
' out in order, after first logging the file path itself.
Imports System.IO
Partial Public Class DebugConsoleControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Counts LogMessage calls; every row written by one call carries the same value, so an entry's
    ''' rows can be grouped by their prefix.
    ''' </summary>
    Private LogIndex As Integer = 0
    Private _AutoScroll As Boolean = False
    Private _LogMessage As String = ""
    Private m_ApplicationName As String = ""
    ''' <summary>
    ''' Set to True by each LogMessage call and back to False whenever the DebugLog property is
    ''' read, including by the file writers.
    ''' </summary>
    Public DebugLogUpdated As Boolean = False
    ''' <summary>
    ''' Decides which wording LogErrorMessage's message box uses: pointing to this console when
    ''' True, or to the log folder when False.
    ''' </summary>
    Private m_HaveDebugConsoleLogger As Boolean = False
    ''' <summary>
    ''' Replaced by LogApplicationStartup and LogModuleStartup, so IAssemblyInfo reports the
    ''' assembly of the most recent startup call.
    ''' </summary>
    Private m_IAssemblyInfo As IAssembly.AssemblyInfo
    ''' <summary>
    ''' Reset by each LogMessage call and then incremented once for the main block and once for each
    ''' call-stack frame that is written.
    ''' </summary>
    Private _LogMessageSize As Integer = 0
    Private _LastLogEntryDateTime As String = ""
    Private _LastErrorLogEntryDateTime As String = ""

    Public ReadOnly Property IAssemblyInfo() As IAssembly.AssemblyInfo
        Get
            Return m_IAssemblyInfo
        End Get
    End Property

    Public Property HaveDebugConsoleLogger() As Boolean
        Get
            Return m_HaveDebugConsoleLogger
        End Get
        Set(ByVal Value As Boolean)
            m_HaveDebugConsoleLogger = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a multi-line report on the exception, logs it, optionally saves the whole log to a
    ''' file, then optionally shows a message box. Each detail is read in its own Try, so a detail
    ''' that throws (for example when TargetSite, TypeInitializer or the method body is Nothing) is
    ''' left out while the others still appear.
    ''' </summary>
    Public Sub LogErrorMessage(ByVal ex1 As Exception, ByVal DisplayMessageBoxError As Boolean, ByVal WriteToLogOnError As Boolean, ByVal ApplicationPath As String, ByVal LogFolder As String, Optional ByVal ShowCallStack As Boolean = True)
        Dim strMessage As String = ""

        strMessage = strMessage & "CAUGHT ERROR:" & vbCrLf

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Error Source: " & ex1.Source & vbCrLf
        Catch ex As Exception

        End Try


        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Error Message: " & ex1.Message & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Error Stack Trace: " & ex1.StackTrace & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Declaring Type: " & ex1.TargetSite.DeclaringType.ToString & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Declaring Type (Full Name): " & ex1.TargetSite.DeclaringType.FullName & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Declaring Type (Initializer): " & ex1.TargetSite.DeclaringType.TypeInitializer.ToString & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Declaring Base Type: " & ex1.TargetSite.DeclaringType.BaseType.ToString & vbCrLf
        Catch ex As Exception

        End Try
        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Reflected Type: " & ex1.TargetSite.ReflectedType.ToString & vbCrLf
        Catch ex As Exception

        End Try
        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Current Member Name: " & ex1.TargetSite.Name & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Current Module Name: " & ex1.TargetSite.Module.Name & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Current Module Fully-Qualified Name: " & ex1.TargetSite.Module.FullyQualifiedName & vbCrLf
        Catch ex As Exception

        End Try

        Try
            strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Current Module Version: " & ex1.TargetSite.Module.ModuleVersionId.ToString & vbCrLf
        Catch ex As Exception

        End Try
        Dim i As Integer

        Try
            ' The " - Parameter List:" header is written once for each parameter rather than once
            ' for the list, so a method with two parameters shows it twice, each time followed by
            ' one Name/Type/Declaring Member group.
            For i = 0 To ex1.TargetSite.GetParameters.Length - 1
                strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Parameter List: " & vbCrLf
                Try
                    strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & vbTab & "Name: " & ex1.TargetSite.GetParameters()(i).Name & vbCrLf
                Catch ex As Exception

                End Try

                Try
                    strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & vbTab & "Type: " & ex1.TargetSite.GetParameters()(i).ParameterType.ToString & vbCrLf
                Catch ex As Exception

                End Try

                Try
                    strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & vbTab & "Declaring Member: " & ex1.TargetSite.GetParameters()(i).Member.ToString & vbCrLf
                Catch ex As Exception

                End Try


            Next i
        Catch ex As Exception

        End Try

        Dim t As Integer
        Try
            ' Local variables come from the method body's metadata, so the descriptions carry slot
            ' indexes and types rather than source names; if the body is Nothing, the outer Try
            ' skips the whole list.
            For t = 0 To ex1.TargetSite.GetMethodBody.LocalVariables.Count - 1
                strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & " - Local Variable List: " & vbCrLf
                Try
                    strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & vbTab & "Description: " & ex1.TargetSite.GetMethodBody.LocalVariables(t).ToString & vbCrLf
                Catch ex As Exception

                End Try

                Try
                    strMessage = strMessage & vbTab & vbTab & vbTab & vbTab & vbTab & "Type: " & ex1.TargetSite.GetMethodBody.LocalVariables(t).LocalType.ToString & vbCrLf
                Catch ex As Exception

                End Try


            Next t
        Catch ex As Exception

        End Try

        ' The trace is created here, so frame 0 is this method. Its report text starts with
        ' "CAUGHT ERROR", which makes LogMessage update the error timestamp that the message box
        ' below shows.
        LogMessage(New System.Diagnostics.StackTrace(True), strMessage, ShowCallStack)

        ' Runs after the report is logged so the saved file includes it. The file name uses the
        ' name given to the constructor, not a parameter.
        If WriteToLogOnError Then
            AutoWriteLogFile(ApplicationPath, LogFolder, m_ApplicationName)
        End If

        If DisplayMessageBoxError Then
            If Me.HaveDebugConsoleLogger Then
                MessageBox.Show("CAUGHT ERROR: " & ex1.Message & vbCrLf & "Please Check Debug Console for more information." & vbCrLf & "TimeStamp (in DebugConsole): " & GetLastErrorLogEntryDateTime, "CAUGHT ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Else
                MessageBox.Show("CAUGHT ERROR: " & ex1.Message & vbCrLf & "Please Check Debug Logs for more information in folder: " & LogFolder & vbCrLf & "TimeStamp (in Log): " & GetLastErrorLogEntryDateTime, "CAUGHT ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
        End If

    End Sub

    Public Property AutoScrollLogEntries() As Boolean
        Get
            Return _AutoScroll
        End Get
        Set(ByVal Value As Boolean)
            _AutoScroll = Value
        End Set
    End Property

    Public ReadOnly Property DebugLog() As ListView
        Get
            ' Reading the list counts as consuming the update, so a poller that checks
            ' DebugLogUpdated sees True only once per batch of new entries.
            DebugLogUpdated = False 'Log is being retrieved, so it is no longer updated
            Return DebugLogOutput
        End Get
    End Property
    Public Function GetSizeOfLogMessageEntry() As Integer
        ' After a message logged without a call stack the counter is 1 and this returns 0; after
        ' six call-stack frames it is 7 and this returns 48.
        Return (_LogMessageSize * _LogMessageSize) - 1
    End Function
    Public Function GetLastLogEntryDateTime() As String
        Return _LastLogEntryDateTime
    End Function
    Public Function GetLastErrorLogEntryDateTime() As String
        Return _LastErrorLogEntryDateTime
    End Function
    ''' <summary>
    ''' Refreshes the assembly information from the default AssemblyInfo constructor before
    ''' composing the title, version and configuration line.
    ''' </summary>
    Public Sub LogApplicationStartup(ByVal MessageStacktrace As System.Diagnostics.StackTrace, Optional ByVal ShowCallStack As Boolean = False)
        'Log Application Startup

        m_IAssemblyInfo = New IAssembly.AssemblyInfo()
        LogMessage(MessageStacktrace, "Application Starting Up: " & IAssemblyInfo.Assembly_Title & " Version: " & IAssemblyInfo.Assembly_Version.ToString & ", " & IAssemblyInfo.Assembly_Configuration & " Version", ShowCallStack)
    End Sub

    ''' <summary>
    ''' The supplied type is passed to AssemblyInfo so the version reported belongs to that type's
    ''' module, and its class name is added after the assembly title.
    ''' </summary>
    Public Sub LogModuleStartup(ByVal AssemblyType As System.Type, ByVal MessageStacktrace As System.Diagnostics.StackTrace, Optional ByVal ShowCallStack As Boolean = False)
        'Log Module Startup
        'Pass the type of the module startup class for reflection
        m_IAssemblyInfo = New IAssembly.AssemblyInfo(AssemblyType)
        LogMessage(MessageStacktrace, "Module Starting Up: " & IAssemblyInfo.Assembly_Title & "." & AssemblyType.Name & "() Version: " & IAssemblyInfo.Assembly_Version.ToString & ", " & IAssemblyInfo.Assembly_Configuration & " Version", ShowCallStack)
    End Sub


    ''' <summary>
    ''' Writes one entry: a row holding _LogMessage, then method, file, line and message rows taken
    ''' from frame 0 of the given trace, then a separator row, and optionally up to six caller
    ''' frames. File names and line numbers need a trace built with True, as the callers here do.
    ''' </summary>
    Public Sub LogMessage(ByVal MessageStacktrace As System.Diagnostics.StackTrace, ByVal Message As String, Optional ByVal ShowCallStack As Boolean = False)
        'Default show call stack to false, will save resources and keep logs from becoming unreadable
        Dim gettime As DateTime = DateTime.Now
        ' Uses a 12-hour clock with milliseconds and an AM/PM marker; the same string prefixes
        ' every row of this entry and is kept as the last-entry timestamp.
        Dim lasttimestamp As String = gettime.ToString("MM/dd/yyyy hh:mm:ss.fff tt")
        _LastLogEntryDateTime = lasttimestamp
        ' Any message containing "error" in any letter case counts as an error for
        ' GetLastErrorLogEntryDateTime, whatever its source.
        If Message.ToLower.Contains("error") Then
            _LastErrorLogEntryDateTime = lasttimestamp
        End If

        _LogMessageSize = 0


        ' Adds a row holding _LogMessage, which starts as an empty string, ahead of each entry's
        ' rows.
        LogData(_LogMessage)
        ' GetFrame returns Nothing when the trace has no frame at that index; the Try below then
        ' swallows the resulting exception, and only the entry's later rows are written.
        Dim MessageFrame As StackFrame = MessageStacktrace.GetFrame(0)
        Try
            'Get Helper Info First
            LogData(LogIndex & ": " & lasttimestamp & ": " & "Method Name:" & MessageFrame.GetMethod.Name)
            LogData(LogIndex & ": " & lasttimestamp & ": " & "File Name: " & MessageFrame.GetFileName)
            LogData(LogIndex & ": " & lasttimestamp & ": " & "Line Number: " & MessageFrame.GetFileLineNumber)
            LogData(LogIndex & ": " & lasttimestamp & ": " & "Message: " & Message)
        Catch ex As Exception

        End Try

        _LogMessageSize = _LogMessageSize + 1

        LogData(LogIndex & ": " & lasttimestamp & ": " & "")
        Dim i As Integer
        Try
            If ShowCallStack Then
                ' Messages containing "info" never get a call stack, even when ShowCallStack is
                ' True.
                If Not Message.ToLower.Contains("info") Then
                    'Get Callstack if desired
                    'Just get the calling methods' info
                    For i = 1 To 6
                        MessageFrame = MessageStacktrace.GetFrame(i)
                        LogData(LogIndex & ": " & lasttimestamp & ": " & "Method Name:" & MessageFrame.GetMethod.Name)
                        LogData(LogIndex & ": " & lasttimestamp & ": " & "File Name: " & MessageFrame.GetFileName)
                        LogData(LogIndex & ": " & lasttimestamp & ": " & "Line Number: " & MessageFrame.GetFileLineNumber)
                        LogData(LogIndex & ": " & lasttimestamp & ": " & "Message: " & "Method in Call Stack.")
                        _LogMessageSize = _LogMessageSize + 1
                        LogData(LogIndex & ": " & lasttimestamp & ": " & "")
                    Next i
                End If
            End If
        Catch ex As Exception

        End Try
        ' Incremented even if writing the rows failed, so entry numbers are never reused.
        LogIndex = LogIndex + 1
        DebugLogUpdated = True
    End Sub
    Private Sub LogData(ByVal Message As String)
        DebugLogOutput.Items.Add(Message)
        ' An added row is scrolled into view when AutoScrollLogEntries is set, once the list has a
        ' window. A list that was never shown has none, and Mono would make one (from whatever
        ' thread logs, the finalizer's too) only to fail scrolling it.
        If AutoScrollLogEntries AndAlso DebugLogOutput.IsHandleCreated Then
            DebugLogOutput.Items(DebugLogOutput.Items.Count - 1).EnsureVisible()
        End If
    End Sub
    Private Sub DebugConsoleControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tick handler is also attached through its Handles clause, so each tick can reach it
        ' more than once; it only sets a width, so running it again gives the same result.
        AddHandler AutoColumnSizeTimer.Tick, AddressOf AutoColumnSizeTimer_Tick
        AutoColumnSizeTimer.Enabled = True 'Begin to auto adjust the columns
    End Sub
    Private Sub AutoScrollTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoScrollTimer.Tick
        ' Polls the timer setting independently of LogData, so the view still reaches the last row
        ' even if it was added before the list had a window.
        If AutoScrollLogEntries Then
            'Automatically scrolls to the end of the listview
            Try
                ' An empty list makes this index -1, which throws; the empty catch turns that case
                ' into a no-op.
                DebugLogOutput.Items(DebugLogOutput.Items.Count - 1).EnsureVisible()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Keeps the single column 50 pixels narrower than the control, e.g. a width of 600 gives a
    ''' 550-pixel column.
    ''' </summary>
    Private Sub AutoColumnSizeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoColumnSizeTimer.Tick
        'Automatically adjust the size of the columns
        DebugLogOutput.Columns(0).Width = Me.Width - 50
    End Sub
    ''' <summary>
    ''' Saves every list row to a new file without showing a confirmation; only a failure is
    ''' reported, in a message box with the exception's message and stack trace.
    ''' </summary>
    Public Sub AutoWriteLogFile(ByVal ApplicationPath As String, ByVal LogFolder As String, ByVal ApplicationName As String)
        '*****************************************************************************************
        'Sub:                   AutoWriteLogFile()
        'This routine is used to write the debug console entries to an actual log file on the 
        'file system of the same name as the application.
        '*****************************************************************************************
        Try
            Dim LogFilePath As String = ""
            Dim NewPath As String = ""
            Dim DirectoryPath As String = ""
            Try
                ' With ApplicationPath "C:\App" and LogFolder "Logs" the target is "C:\App\Logs",
                ' created if absent. If the check or creation throws, the directory becomes empty
                ' and the file lands at "\name", which is relative to the current drive's root.
                LogFilePath = ApplicationPath & "\" & LogFolder
                DirectoryPath = LogFilePath
                If Not Directory.Exists(ApplicationPath & "\" & LogFolder) Then
                    Directory.CreateDirectory(LogFilePath)
                End If
            Catch ex As Exception
                LogFilePath = ""
                DirectoryPath = LogFilePath
            End Try

            ' An empty LogFolder would otherwise leave a trailing backslash, so the application
            ' folder is used directly.
            If LogFolder = "" Then
                DirectoryPath = ApplicationPath
            End If
            ' The name is month_day_year_hour_minute_second_milliseconds_AM/PM, a double
            ' underscore, then the application name and ".log", so saves made within the same
            ' millisecond reuse one name.
            NewPath = DirectoryPath & "\" & Date.Now.ToString("MM_dd_yyyy_hh_mm_ss_fff_tt__") & ApplicationName & ".log"
            ' FileMode.Create replaces any existing file with this name.
            Dim LogFileStream As FileStream = New FileStream(NewPath, FileMode.Create)
            Dim LogWriter As StreamWriter = New StreamWriter(LogFileStream)
            Dim i As Integer = 0

            ' Logged before the rows are copied, so the saved file ends with its own path entry.
            LogMessage(New System.Diagnostics.StackTrace(True), "Debug Log Written to File: " & NewPath)


            For i = 0 To DebugLog.Items.Count - 1
                LogWriter.WriteLine(DebugLog.Items(i).Text)

            Next i

            ' Closing the writer flushes the buffered lines and also closes LogFileStream.
            LogWriter.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as AutoWriteLogFile but confirms a successful save with a message box naming
    ''' the file.
    ''' </summary>
    Public Sub WriteLogFile(ByVal ApplicationPath As String, ByVal LogFolder As String, ByVal ApplicationName As String)
        '*****************************************************************************************
        'Sub:                   WriteLogFile()
        'This routine is used to write the debug console entries to an actual log file on the 
        'file system of the same name as the application.
        '*****************************************************************************************
        Try
            Dim LogFilePath As String = ""
            Dim NewPath As String = ""
            Dim DirectoryPath As String = ""
            Try
                LogFilePath = ApplicationPath & "\" & LogFolder
                DirectoryPath = LogFilePath
                If Not Directory.Exists(ApplicationPath & "\" & LogFolder) Then
                    Directory.CreateDirectory(LogFilePath)
                End If
            Catch ex As Exception
                LogFilePath = ""
                DirectoryPath = LogFilePath
            End Try

            If LogFolder = "" Then
                DirectoryPath = ApplicationPath
            End If
            NewPath = DirectoryPath & "\" & Date.Now.ToString("MM_dd_yyyy_hh_mm_ss_fff_tt__") & ApplicationName & ".log"
            Dim LogFileStream As FileStream = New FileStream(NewPath, FileMode.Create)
            Dim LogWriter As StreamWriter = New StreamWriter(LogFileStream)
            Dim i As Integer = 0

            ' As in AutoWriteLogFile, this entry is added before the copy and therefore appears in
            ' the file.
            LogMessage(New System.Diagnostics.StackTrace(True), "Debug Log Written to File: " & NewPath)


            For i = 0 To DebugLog.Items.Count - 1
                LogWriter.WriteLine(DebugLog.Items(i).Text)

            Next i

            ' Closing the writer flushes the rows and also closes the underlying file stream
            ' before the confirmation is shown.
            LogWriter.Close()
            MessageBox.Show("Log written to: " & NewPath)
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Log files written from LogErrorMessage are named with "app" unless the named constructor
        ' is used.
        m_ApplicationName = "app"
        m_IAssemblyInfo = New IAssembly.AssemblyInfo()
    End Sub
    ''' <summary>
    ''' The given name is used in log file names that LogErrorMessage produces when asked to write
    ''' to the log.
    ''' </summary>
    Public Sub New(ByVal ApplicationName As String)
        MyBase.New()
        InitializeComponent()
        m_ApplicationName = ApplicationName
        m_IAssemblyInfo = New IAssembly.AssemblyInfo()
    End Sub

End Class
