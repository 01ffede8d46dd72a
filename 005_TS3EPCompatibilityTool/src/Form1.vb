#Region "Imports"

Imports System.IO

Imports S3PIWrapper.EPCompatibilityTool
Imports S3PIWrapper.SimsGameData.DataTypes
Imports S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
Imports S3PIWrapper.SimsGameData.Local

Imports DebugConsoleControl

#End Region

''' <summary>
''' This is the main window. The user picks packages or a folder, then chooses either the ticked
''' games' codes or a hex override, and converts each package in turn.
''' </summary>
Public Class Form1

#Region "Instance Variables"

    ''' <summary>
    ''' These flags are set by the two chooser buttons and set again by the Convert button from the
    ''' text box.
    ''' </summary>
    Private HaveSingleFile As Boolean = False
    Private HaveMultipleFiles As Boolean = False
    Private HaveDirectory As Boolean = False
    Private GameInterop As StaticGameData
    Private CompatibilityTool As EPCompatible
    ''' <summary>
    ''' These are lookup codes of the ticked games, in the order they were ticked. The Contains
    ''' checks in both CheckChanged handlers keep each code in the list at most once.
    ''' </summary>
    Private EPConversionCode As New List(Of String)

#End Region

#Region "Debugging Properties"

    ''' <value>
    ''' The logger used to record debugging information
    ''' </value>
    Private ConsoleLogger As DebugConsoleControl.DebugConsoleControl
    ''' <value>
    ''' The property value of the name of this application
    ''' </value>
    Private m_ApplicationName As String = My.Application.Info.Title
    ''' <value>
    ''' The property value of the path to this executing application
    ''' </value>
    Private m_ApplicationPath As String = My.Application.Info.DirectoryPath
    ''' <value>
    ''' The property value which sets where to place any log files created by the debug logger
    ''' </value>
    ''' <remarks>This property value contains the sub-container name of the folder where logs will be placed</remarks>
    Private m_ApplicationLogPath As String = m_ApplicationName & "_Logs"

#End Region

#Region "Custom Properties"

    ''' <summary>
    ''' This mirrors checkUseArbitraryBitFlags. When True, the hex value replaces the ticked list
    ''' for every package in the run.
    ''' </summary>
    Private UseArbitraryBitFlags As Boolean = False

    ''' <summary>
    ''' This is used as the search pattern for directory conversion.
    ''' </summary>
    Private Sims3PackageFileMasks As String = "*.package"

#End Region

#Region "Form & Constructors (ish)"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Let's set the defaults for our debug logger
        ConsoleLogger = New DebugConsoleControl.DebugConsoleControl(m_ApplicationName)
        ' Let's log the fact that we are starting up
        ConsoleLogger.LogApplicationStartup(New StackTrace(True), False)

    End Sub

    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' The log file is written once, on close, into the folder named by m_ApplicationLogPath
        ' under the application path.
        ConsoleLogger.AutoWriteLogFile(m_ApplicationPath, m_ApplicationLogPath, m_ApplicationName)
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Handlers for Events
            ' Create the handler to update the form as its worked through the tool
            AddHandler FormUpdater.Tick, New EventHandler(AddressOf Me.FormUpdater_Tick)
            ' Let's clear the textbox
            txtStatus.Text = ""

            ConsoleLogger.LogMessage(New StackTrace(True), "Form1_Load() - Form Loading.", False)

            'Start by reading the XML File which contains game information.
            GameInterop = New StaticGameData
            ' DoConversion replaces this instance for every package, so its settings here are not
            ' used for conversion.
            CompatibilityTool = New EPCompatible
            ' Get any command line arguments if they were supplied (http://msdn.microsoft.com/en-us/library/ms173702.aspx)
            Dim startupArgs() As String = System.Environment.GetCommandLineArgs()
            ' If there is only 1 argument, it is the path to our program. If we need to deal with a supplied package file on startup, then there will have been another
            If startupArgs.Length > 1 Then
                ' We have something that hopefully is supposed to be the package file/list of package files to convert
                txtPackage.Text = startupArgs(1)
            End If

            Dim LogText As String = ""
            LogText &= vbNewLine
            LogText &= "Enumerating Game Info - " & vbNewLine
            LogText &= "Game Documents Path: " & GameInterop.GameInfo.GameDocumentsPath & vbNewLine
            ConsoleLogger.LogMessage(New StackTrace(True), vbNewLine & LogText, False)

            For Each game As GameDataType In GameInterop.GameData

                LogText = ""
                LogText &= vbNewLine
                LogText &= "Running Game Detection - " & vbNewLine
                LogText &= "Game's EPKey: " & game.EPKey.Key.UniqueKey & vbNewLine
                LogText &= "Game's Name: " & game.Name & vbNewLine
                LogText &= "Game's Path: " & game.GameMetrics.GamePath & vbNewLine
                LogText &= "Game's Language Name: " & game.GameMetrics.GameLanguageName & vbNewLine
                ' The language code is written as four hex digits, so 9 is logged as "0x0009".
                LogText &= "Game's Language Code: " & "0x" & game.GameMetrics.GameLanguageCode.ToString("X4") & vbNewLine
                LogText &= "Game is Installed: " & game.GameMetrics.GameIsInstalled.ToString & vbNewLine
                ConsoleLogger.LogMessage(New StackTrace(True), LogText, False)

                ' A game whose lookup code matches the base key gets a radio button that starts
                ' checked. Every other game gets an unchecked check box.
                If game.EPKey.Key.LookupCode = (New KeyType(ExpansionKeyType.Base, 0)).Key.LookupCode Then

                    Dim Radio As New RadioButton
                    Radio.Text = game.Name & " (" & game.EPKey.Key.LookupCode & ")"
                    ' The Name has no space before "(" while the Text has one, so the two strings
                    ' differ.
                    Radio.Name = game.Name & "(" & game.EPKey.Key.LookupCode & ")"
                    Radio.Tag = game.EPKey.Key.LookupCode
                    Radio.Font = grpEPSelector.Font
                    Dim g As Graphics = Radio.CreateGraphics()
                    Dim RadioSize As SizeF = g.MeasureString(Radio.Text, Radio.Font)
                    g.Dispose()
                    ' The 25 pixels are added to the measured text width to leave room for the
                    ' radio or check glyph. A 140-pixel label gives a 165-pixel control.
                    Radio.Width = RadioSize.ToSize().Width + 25
                    ' The handler is attached before Checked is set to True below, so that
                    ' assignment fires it and adds the base game's code to EPConversionCode. If
                    ' the order were swapped, the base code would stay out of the list until the
                    ' user clicked the button.
                    AddHandler Radio.CheckedChanged, AddressOf Me.EPBaseSelector_RadioBtn_CheckChanged

                    ' Set this to true - it is the base game
                    Radio.Checked = True
                    flow_EpSelector.Controls.Add(Radio)

                Else
                    Dim check As New CheckBox
                    check.Text = game.Name & " (" & game.EPKey.Key.LookupCode & ")"
                    check.Name = game.Name & "(" & game.EPKey.Key.LookupCode & ")"
                    check.Tag = game.EPKey.Key.LookupCode
                    check.Font = grpEPSelector.Font
                    Dim g As Graphics = check.CreateGraphics()
                    Dim CheckSize As SizeF = g.MeasureString(check.Text, check.Font)
                    g.Dispose()
                    ' Check boxes start unchecked, so an expansion's code enters EPConversionCode
                    ' only when the user ticks it.
                    AddHandler check.CheckedChanged, AddressOf Me.EPSelector_CheckBox_CheckChanged
                    check.Width = CheckSize.ToSize().Width + 25

                    flow_EpSelector.Controls.Add(check)

                End If

            Next

            ConsoleLogger.LogMessage(New StackTrace(True), "Form1_Load() - Form Loaded.", False)
        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each check box's Tag holds its game's lookup code. Ticking adds that code to
    ''' EPConversionCode and unticking removes it.
    ''' </summary>
    Private Sub EPSelector_CheckBox_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim GenericCheckBox As CheckBox = CType(sender, CheckBox)
            Dim EPFlag As String = CType(GenericCheckBox.Tag, String)
            If GenericCheckBox.Checked Then
                If Not EPConversionCode.Contains(EPFlag) Then
                    EPConversionCode.Add(EPFlag)
                    ConsoleLogger.LogMessage(New StackTrace(True), "Adding EPFlag: " & EPFlag & " to EPConversionCode.", False)
                End If
            Else
                If EPConversionCode.Contains(EPFlag) Then
                    EPConversionCode.Remove(EPFlag)
                    ConsoleLogger.LogMessage(New StackTrace(True), "Removing EPFlag: " & EPFlag & " from EPConversionCode.", False)
                End If
            End If
        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the check-box handler, for the base game's radio button. If it is unchecked,
    ''' the base code leaves the list.
    ''' </summary>
    Private Sub EPBaseSelector_RadioBtn_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim BaseRadio As RadioButton = CType(sender, RadioButton)
            Dim EPFlag As String = CType(BaseRadio.Tag, String)
            If BaseRadio.Checked Then
                If Not EPConversionCode.Contains(EPFlag) Then
                    EPConversionCode.Add(EPFlag)
                    ConsoleLogger.LogMessage(New StackTrace(True), "Adding EPFlag: " & EPFlag & " to EPConversionCode.", False)
                End If
            Else
                If EPConversionCode.Contains(EPFlag) Then
                    EPConversionCode.Remove(EPFlag)
                    ConsoleLogger.LogMessage(New StackTrace(True), "Removing EPFlag: " & EPFlag & " from EPConversionCode.", False)
                End If
            End If
        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' A BitFlags of zero means no override, so the ticked list is used. A hex value of 0 typed by
    ''' the user therefore acts as if no override had been given. Each package gets its own
    ''' EPCompatible instance, made from whichever source applies.
    ''' </summary>
    Private Function DoConversion(ByVal PackageToConvert As String, Optional ByVal BitFlags As ULong = &H0UL) As Boolean
        ' Configure the CompatibilityTool
        If Not BitFlags = &H0UL Then
            ' We are using an override value, create a new tool instance using that
            CompatibilityTool = New EPCompatible(BitFlags)
        Else
            ' Get our EPFlagCode from the form
            CompatibilityTool = New EPCompatible(EPConversionCode)
        End If
        ' Set our package file to convert
        CompatibilityTool.Package = PackageToConvert
        txtStatus.Text = "Converting - " & CompatibilityTool.Package
        Me.Update()
        ConsoleLogger.LogMessage(New StackTrace(True), "Converting Package: " & CompatibilityTool.Package, False)
        ' Conversion runs on the UI thread, so Me.Update forces the status text to repaint now.
        ' Each sleep holds a message for 100 ms. Every package therefore costs at least 200 ms of
        ' pauses, for example 10 seconds for 50 packages.
        Threading.Thread.Sleep(100)
        ' Do the conversion
        Dim Converted As Boolean = CompatibilityTool.ConvertPackage(Me, txtStatus)

        ' Update the user 
        If Converted Then
            Dim EPCodeText As String = ""
            ' This joins the codes with commas, so three codes A, B and C become "A,B,C", and a
            ' single code is shown alone.
            For Each EPCode As String In CompatibilityTool.ConvertedEPCode
                ' Need to add a comma for every value added but the first
                If CompatibilityTool.ConvertedEPCode.Count > 1 Then
                    If CompatibilityTool.ConvertedEPCode.IndexOf(EPCode) = 0 Then
                        ' it is the first value and therefore no comma
                        EPCodeText &= EPCode
                    Else
                        ' Add the comma
                        EPCodeText &= "," & EPCode
                    End If
                Else
                    ' it doesn't require the comma
                    EPCodeText = EPCode
                End If
            Next
            txtStatus.Text = "Successfully Converted - " & CompatibilityTool.Package & " to - " & EPCodeText
            Me.Update()
            ConsoleLogger.LogMessage(New StackTrace(True), "Successfully Converted: " & CompatibilityTool.Package & " to: " & EPCodeText, False)
            Threading.Thread.Sleep(100)
        Else
            ' On failure every code gets a leading comma, so two codes are logged as ",A,B".
            Dim EPCodeText As String = ""
            For Each EPCode As String In CompatibilityTool.ConvertedEPCode
                EPCodeText &= "," & EPCode
            Next
            txtStatus.Text = "Failed To Convert - " & CompatibilityTool.Package
            Me.Update()
            ConsoleLogger.LogMessage(New StackTrace(True), "Failed To Convert: " & CompatibilityTool.Package & " to: " & EPCodeText, False)
            Threading.Thread.Sleep(100)
        End If

        Return Converted
    End Function

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Try
            ' First We need to check our variable usage
            ' Make sure that we have a filename:
            If txtPackage.Text = "" Then
                FormUpdater.Enabled = False
                ' We must supply a filename
                MessageBox.Show("The Package filename to convert, must be supplied.", "Input Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Set these to their reset values
            Dim BitFlags As ULong = &H0UL

            ' Now that we listed EP codes, if Advanced Options aren't enabled
            ' then ignore the above.
            If UseArbitraryBitFlags = True Then
                ' An override with no value stops the click. The ticked list is not used as a
                ' fallback here.
                If txtArbitraryBitFlags.Text = "" Then
                    ' We have hit a snag - it should go no further
                    MessageBox.Show("Use Arbitrary Bit Flags is Set, but you have not supplied the value", "BitFlags not Supplied", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                ElseIf txtArbitraryBitFlags.Text <> "" Then
                    ' Get the flag codes from the string
                    Try
                        ' Base 16 parsing turns "1F" into 31. Text that is not hex, or that needs
                        ' more than 64 bits, throws. The error is logged and the click ends before
                        ' any file is checked or converted.
                        BitFlags = Convert.ToUInt64(txtArbitraryBitFlags.Text, 16)
                    Catch ex As Exception
                        ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
                        Exit Sub
                    End Try
                End If
            End If

            ' It seems that we just have them enter in semi-colon path list terms, and let the code find out what to do!
            ' Now we have multiple files to convert

            ' Determine what to do:
            ' If Advanced Options are enabled, use the advanced option's bitflag as the override,
            ' Else if we have known EP's in the box, we should determine what code to send based on what we know
            ' Finally, send a file by file, or directory lookup based on the files in a path that end in .package
            ' Let's find out if we have a single file supplied
            Try
                ' A ";" list is never an existing file or directory, so for a list both this flag
                ' and HaveDirectory come out False. The multiple-file branch is then the one
                ' taken.
                If System.IO.File.Exists(txtPackage.Text) Then
                    ' We have a single file
                    HaveSingleFile = True
                Else
                    HaveSingleFile = False
                End If
            Catch ex As Exception
                HaveSingleFile = False
            End Try

            ' Also determine if we have a directory, though this could still have a single file or multiple string in the same value
            Try
                If System.IO.Directory.Exists(txtPackage.Text) Then
                    ' We have a directory
                    HaveDirectory = True
                Else
                    HaveDirectory = False
                End If
            Catch ex As Exception
                HaveDirectory = False
            End Try

            ' Unless we have both a single file and a directory, check if we have multiple files.
            If Not (HaveSingleFile And HaveDirectory) Then
                ' Determine if we have multiple files
                If txtPackage.Text.Contains(";") Then
                    Dim charString As String = ""
                    ' Only one trailing ";" is dropped, so "a;b;" splits into "a" and "b". With
                    ' "a;;" an empty entry is left, which fails the existence check below.
                    If txtPackage.Text.Substring(txtPackage.Text.Length - 1, 1) = ";" Then
                        ' We have a ; at the end of the string, remove it
                        charString = txtPackage.Text.Remove(txtPackage.Text.Length - 1, 1)
                    Else
                        charString = txtPackage.Text
                    End If
                    Dim files() As String = charString.Split(";")
                    Dim count As Integer = 0
                    Dim LookupCodesFound As Boolean = False
                    ' Every entry must exist as a file, or nothing is converted. Entries are not
                    ' trimmed, so "a; b" looks for a file named " b". HaveMultipleFiles ends True
                    ' only when the loop finishes.
                    For count = 0 To files.Length - 1
                        If System.IO.File.Exists(files(count)) Then
                            HaveMultipleFiles = True
                        Else
                            HaveMultipleFiles = False
                            ' We must supply a filename
                            MessageBox.Show("Could not find one or more files - Please Check the supplied file list", "Could not find some files", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                            Exit Sub
                        End If

                    Next
                Else
                    ' We only have our initial file of all.
                    ' which we have checked - and confirmed already above
                    ' or we have a directory
                    HaveMultipleFiles = False
                End If
            End If


            ' The checks run in this order: a single file first, then a list, then a directory.
            ' The first flag that is True decides the path.
            Dim ConvertedFiles As Boolean = False
            ' So, we have a package file passed in, let's convert it
            If HaveSingleFile = True Then
                FormUpdater.Enabled = True
                ' Set our display for the file(s) to convert to this file
                ' Handle whether we are setting flags from above
                ' or handling our brute force method to convert - if brute force, the method to code check packages will handle it
                If UseArbitraryBitFlags = True Then
                    DoConversion(txtPackage.Text, BitFlags)
                Else
                    DoConversion(txtPackage.Text)
                End If

                ' Tell the user we are done converting the files
                txtStatus.Text = "Done Converting."
                Me.Update()
                ConsoleLogger.LogMessage(New StackTrace(True), "Finished Converting: " & vbNewLine & txtPackage.Text, False)
                Threading.Thread.Sleep(100)
                FormUpdater.Enabled = False

            ElseIf HaveMultipleFiles = True Then
                ' We have multiple files
                FormUpdater.Enabled = True
                ' The list is split the same way as in the validation above, so the same entries
                ' that were checked are converted here.
                Dim charString As String = txtPackage.Text
                ' Drop a trailing ; so that no empty file name is converted
                If charString.EndsWith(";", StringComparison.Ordinal) Then
                    charString = charString.Remove(charString.Length - 1, 1)
                End If
                Dim files() As String = charString.Split(";")
                Dim ConvertedList As String = ""
                Dim count As Integer = 0
                For count = 0 To files.Length - 1
                    ' This collects every converted path, one per line, for the single log entry
                    ' written after the loop.
                    ConvertedList &= vbTab & files(count) & vbNewLine

                    ' Handle whether we are setting flags from above
                    ' or handling our brute force method to convert - if brute force, the method to code check packages will handle it
                    If UseArbitraryBitFlags = True Then
                        DoConversion(files(count), BitFlags)
                    Else
                        DoConversion(files(count))
                    End If


                Next
                ' Tell the user we are done converting the files
                txtStatus.Text = "Done Converting."
                Me.Update()
                ConsoleLogger.LogMessage(New StackTrace(True), "Finished Converting: " & vbNewLine & ConvertedList, False)
                Threading.Thread.Sleep(100)
                FormUpdater.Enabled = False
            ElseIf HaveDirectory = True Then
                FormUpdater.Enabled = True
                ' Check the directory still exists
                If System.IO.Directory.Exists(txtPackage.Text) Then
                    ' Do our directory exists code
                    Dim Folder As New IO.DirectoryInfo(txtPackage.Text)
                    ' The mask matches files in the chosen folder only, not in subfolders. An
                    ' empty folder converts nothing but still reports "Done Converting."
                    Dim PackageFiles As IO.FileInfo() = Folder.GetFiles(Sims3PackageFileMasks)
                    For Each PackageFile As IO.FileInfo In PackageFiles
                        If UseArbitraryBitFlags = True Then
                            DoConversion(PackageFile.FullName, BitFlags)
                        Else
                            DoConversion(PackageFile.FullName)
                        End If
                    Next
                Else
                    ' Directory seems to have been renamed or moved, again we must supply a filename
                    MessageBox.Show("Could not find part of the directory path, please check the supplied path", "Could not find directory", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If

                ' Tell the user we are done converting the files
                txtStatus.Text = "Done Converting."
                Me.Update()
                ConsoleLogger.LogMessage(New StackTrace(True), "Finished Converting Directory: " & vbNewLine & txtPackage.Text, False)
                Threading.Thread.Sleep(100)
                FormUpdater.Enabled = False
            Else
                ' We have an issue - either the user supplied nothing, or gave a list of bad files or an unknown directory
                FormUpdater.Enabled = False
                ' We must supply a filename
                Dim str_Errors As String = ""
                ' Reached when the text names no existing file or directory and contains no ";".
                Dim str_Exception As String = ""
                str_Errors &= "Please supply one of the following: " & vbNewLine
                str_Errors &= vbTab & "1) A single package file (full path)" & vbNewLine
                str_Errors &= vbTab & "2) A List of files (full path) with an ';' added after each file" & vbNewLine
                str_Errors &= vbTab & "3) A directory (full path)" & vbNewLine
                str_Errors &= vbTab & "** These can be entered in the textbox directory or by using the buttons to the right of it." & vbNewLine
                str_Exception &= "Exception: " & vbNewLine
                str_Exception &= "Could not Determine one or more of the following: " & vbNewLine
                str_Exception &= vbTab & "1) If a Single File Was Supplied: Could Not Find The File" & vbNewLine
                str_Exception &= vbTab & "2) If Multiple File(s) Were Supplied: Could Not Find One/More of the File(s)" & vbNewLine
                str_Exception &= vbTab & "3) If a Directory was Supplied: Could Not Find The Directory" & vbNewLine
                ' We must supply a filename
                MessageBox.Show(str_Errors & vbNewLine & vbNewLine & str_Exception, "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If


        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    Private Sub btnLocatePackage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLocatePackage.Click
        Try
            ' Only Cancel exits early.
            Dim ChooserResult As DialogResult = PackageChooser.ShowDialog
            If ChooserResult = DialogResult.Cancel Then
                ' we will use this for when we need to do something here eventually.
                Exit Sub
            End If
            ' First, reset the textbox
            txtPackage.Text = ""
            ' If the length is equal to 1, then we only want a single file conversion
            ' This will bypass checks for directory or files, since these aren't checked above, but this state is now known,
            ' Some tweaking may be required to accomodate this change.
            If PackageChooser.FileNames.Length = 1 Then
                ' Check that the file still exists
                If System.IO.File.Exists(PackageChooser.FileName) Then
                    HaveSingleFile = True
                    HaveMultipleFiles = False
                    HaveDirectory = False
                    ' btnConvert_Click recomputes the single-file and directory flags from the
                    ' text, so these assignments only hold until the next Convert click.
                    txtPackage.Text = PackageChooser.FileName
                Else
                    Throw New FileNotFoundException("An error occured and the selected file cannot be found.")
                End If

                ' Else if the length is greater than 1, we want several files to batch convert, 
            ElseIf (PackageChooser.FileNames.Length > 1) Then
                ' If so, increase our variables and set our directions text to the proper usage
                ' Set our variables
                HaveMultipleFiles = True
                HaveSingleFile = False
                HaveDirectory = False
                ' Fill the directory textbox.
                For Each File As String In PackageChooser.FileNames
                    ' Check the file still exists
                    If System.IO.File.Exists(File) = True Then
                        ' The paths are joined with ";", the same format the Convert button splits
                        ' on.
                        txtPackage.Text &= File & ";"
                    Else
                        Throw New FileNotFoundException("An error occured and the selected file cannot be found.")
                    End If
                Next
                ' If the last character is a ; then remove it.
                If txtPackage.Text.Substring(txtPackage.Text.Length - 1, 1) = ";" Then
                    ' At least two names were added here, so the text is never empty at this
                    ' point.
                    txtPackage.Text = txtPackage.Text.Remove(txtPackage.Text.Length - 1, 1)
                End If
            Else
                ' Many error - we have an unknown length value from the returned array
                ' Update the UI
                HaveSingleFile = False
                HaveMultipleFiles = False
                ' Reached when the dialog returns OK with zero file names. The exception is only
                ' logged.
                Throw New Exception("An unknown error occured - during the file choosing process.")
            End If

        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    Private Sub btnChooseDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseDirectory.Click
        Try

            ' Only Cancel leaves the text box unchanged. Any other result clears it first.
            Dim ChooserResult As DialogResult = FolderChooser.ShowDialog
            If ChooserResult = DialogResult.Cancel Then
                ' we will use this for when we need to do something here eventually.
                Exit Sub
            End If
            ' First, reset the textbox
            txtPackage.Text = ""
            ' Check that our directory still exists
            If System.IO.Directory.Exists(FolderChooser.SelectedPath) = True Then
                ' Set our variables
                HaveSingleFile = False
                HaveMultipleFiles = False
                HaveDirectory = True
                ' Fill the directory textbox.
                txtPackage.Text = FolderChooser.SelectedPath
            Else
                ' Directory Not Found.
                Throw New System.IO.DirectoryNotFoundException("An error occured and the selected directory cannot be found.")
            End If

        Catch ex As Exception
            ConsoleLogger.LogErrorMessage(ex, True, True, m_ApplicationPath, m_ApplicationLogPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' This runs only while FormUpdater is enabled, which is during a conversion run.
    ''' </summary>
    Private Sub FormUpdater_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormUpdater.Tick
        ' Set the "UI - during the conversion process
        Me.Update()
    End Sub

    Private Sub checkUseArbitraryBitFlags_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkUseArbitraryBitFlags.CheckedChanged
        If checkUseArbitraryBitFlags.Checked = True Then
            UseArbitraryBitFlags = True
        Else
            UseArbitraryBitFlags = False
        End If
    End Sub

#End Region

End Class
