Imports TS3.EPCompatibilityTool

''' <summary>
''' The program's jobs, run through Form1 as My.MyApplication shows it: the window lists the games
''' from the registry and its Convert button stamps EP flags on package files.
''' </summary>
<Collection("Program")>
Public Class Form1Tests

    ''' <summary>
    ''' These are resource types for the made packages. The tests show that OBJD and STBL take the
    ''' chosen flag, while Image keeps its 0x80.
    ''' </summary>
    Private Const OBJD As UInteger = &H319E4F1DUI
    Private Const STBL As UInteger = &H220557DAUI
    Private Const Image As UInteger = &H2F7D0004UI

    ''' <summary>
    ''' UseStubRegistry has to run before New Form1, so the form reads the copied stub registry.
    ''' DoEvents then processes the messages pending from Show before any control is read.
    ''' </summary>
    Private Shared Function OpenForm() As Form1
        UseStubRegistry()
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' PerformClick runs the Click handler on this thread before it returns, so the files are
    ''' already converted when Convert comes back.
    ''' </summary>
    Private Shared Sub Convert(ByVal form As Form1, ByVal packages As String)
        form.txtPackage.Text = packages
        form.btnConvert.PerformClick()
    End Sub

    <Fact>
    Public Sub Window_lists_the_base_game_checked_and_the_expansion_unchecked()
        OnUiThread(Sub()
            Using form As Form1 = OpenForm()
                Assert.Equal("The Sims - EP Compatibility Conversion Tool", form.Text)
                ' The base game appears as a radio button and each expansion as a check box.
                ' Single() proves the stub registry yields exactly one of each.
                Dim radio As RadioButton = form.flow_EpSelector.Controls.OfType(Of RadioButton)().Single()
                Assert.Equal("The Sims 3 (EP0)", radio.Text)
                Assert.True(radio.Checked)
                Dim check As CheckBox = form.flow_EpSelector.Controls.OfType(Of CheckBox)().Single()
                Assert.Equal("The Sims 3 World Adventures (EP1)", check.Text)
                Assert.False(check.Checked)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub Convert_with_the_base_game_only_stamps_zero_on_every_entry()
        OnUiThread(Sub()
            Dim file As String = MakePackage(Path.Combine(NewFolder(), "a.package"), OBJD, STBL, Image)
            Using form As Form1 = OpenForm()
                Convert(form, file)
                Assert.Equal("Done Converting.", form.txtStatus.Text)
            End Using
            ' With only EP0 chosen, every entry is set to 0, Image included, replacing its 0x80.
            Assert.All(FlagsOf(file).Values, Sub(flag) Assert.Equal(0, flag))
        End Sub)
    End Sub

    <Fact>
    Public Sub Convert_with_an_expansion_ticked_stamps_its_flag_on_the_overridable_types_only()
        OnUiThread(Sub()
            Dim file As String = MakePackage(Path.Combine(NewFolder(), "a.package"), OBJD, STBL, Image)
            Using form As Form1 = OpenForm()
                ' Ticking EP1 gives flag 1 on OBJD and STBL, while Image keeps 0x80.
                form.flow_EpSelector.Controls.OfType(Of CheckBox)().Single().Checked = True
                Convert(form, file)
            End Using
            Dim flags As Dictionary(Of UInteger, Byte) = FlagsOf(file)
            Assert.Equal(1, flags(OBJD))
            Assert.Equal(1, flags(STBL))
            Assert.Equal(&H80, flags(Image))
        End Sub)
    End Sub

    <Fact>
    Public Sub Convert_a_list_converts_each_listed_file()
        OnUiThread(Sub()
            Dim folder As String = NewFolder()
            Dim first As String = MakePackage(Path.Combine(folder, "a.package"), OBJD)
            Dim second As String = MakePackage(Path.Combine(folder, "b.package"), OBJD)
            Using form As Form1 = OpenForm()
                ' The trailing ";" leaves an empty last item, which is skipped without an error
                ' box.
                Convert(form, first & ";" & second & ";")
            End Using
            Assert.Equal(0, FlagsOf(first)(OBJD))
            Assert.Equal(0, FlagsOf(second)(OBJD))
        End Sub)
    End Sub

    <Fact>
    Public Sub Convert_a_folder_converts_its_packages_but_not_those_of_subfolders()
        OnUiThread(Sub()
            Dim folder As String = NewFolder()
            Dim inside As String = MakePackage(Path.Combine(folder, "a.package"), OBJD)
            ' a.txt is a real package but does not match *.package, and sub is not searched, so
            ' both keep 0x80.
            Dim other As String = MakePackage(Path.Combine(folder, "a.txt"), OBJD)
            Directory.CreateDirectory(Path.Combine(folder, "sub"))
            Dim nested As String = MakePackage(Path.Combine(folder, "sub", "b.package"), OBJD)
            Using form As Form1 = OpenForm()
                Convert(form, folder)
            End Using
            Assert.Equal(0, FlagsOf(inside)(OBJD))
            Assert.Equal(&H80, FlagsOf(other)(OBJD))
            Assert.Equal(&H80, FlagsOf(nested)(OBJD))
        End Sub)
    End Sub

    <Fact>
    Public Sub Hex_override_stores_the_low_byte_on_the_overridable_types()
        OnUiThread(Sub()
            Dim file As String = MakePackage(Path.Combine(NewFolder(), "a.package"), OBJD, Image)
            Dim wide As String = MakePackage(Path.Combine(NewFolder(), "b.package"), OBJD)
            Using form As Form1 = OpenForm()
                form.checkUseArbitraryBitFlags.Checked = True
                ' The text is read as hex. "1F0" is 0x1F0, and only the low byte 0xF0 is stored.
                form.txtArbitraryBitFlags.Text = "1F0"
                Convert(form, file)
                ' 0x123456789 is wider than 32 bits, yet it is not rejected: its low byte 0x89 is
                ' stored.
                form.txtArbitraryBitFlags.Text = "123456789"
                Convert(form, wide)
            End Using
            Assert.Equal(&HF0, FlagsOf(file)(OBJD))
            Assert.Equal(&H80, FlagsOf(file)(Image))
            Assert.Equal(&H89, FlagsOf(wide)(OBJD))
        End Sub)
    End Sub

    <Fact>
    Public Sub Input_errors_show_their_message_and_convert_nothing()
        OnUiThread(Sub()
            Dim folder As String = NewFolder()
            Dim file As String = MakePackage(Path.Combine(folder, "a.package"), OBJD)
            Using form As Form1 = OpenForm()
                ' Each bad input shows exactly one box, identified by its caption. A list with one
                ' missing file converts none of its files, a missing folder shows a box with an
                ' empty caption, and non-hex text ends in the "CAUGHT ERROR" box.
                Assert.Equal({"Input Error"}, ClosingMessageBoxes(Sub() Convert(form, "")))
                Assert.Equal({"Could not find some files"}, ClosingMessageBoxes(Sub() Convert(form, file & ";" & Path.Combine(folder, "missing.package"))))
                Assert.Equal({""}, ClosingMessageBoxes(Sub() Convert(form, Path.Combine(folder, "nothing"))))
                form.checkUseArbitraryBitFlags.Checked = True
                Assert.Equal({"BitFlags not Supplied"}, ClosingMessageBoxes(Sub() Convert(form, file)))
                form.txtArbitraryBitFlags.Text = "XYZ"
                Assert.Equal({"CAUGHT ERROR"}, ClosingMessageBoxes(Sub() Convert(form, file)))
            End Using
            ' None of the failed runs above changed the file.
            Assert.Equal(&H80, FlagsOf(file)(OBJD))
        End Sub)
    End Sub

    <Fact>
    Public Sub Closing_the_window_writes_the_log_with_the_conversions()
        OnUiThread(Sub()
            Dim file As String = MakePackage(Path.Combine(NewFolder(), "a.package"), OBJD)
            Dim text As String
            Using form As Form1 = OpenForm()
                ' Reads the private fields m_ApplicationPath and m_ApplicationLogPath by
                ' reflection, so renaming either field breaks this test.
                Dim field As Func(Of String, String) = Function(name) CStr(GetType(Form1).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                Dim logs As String = Path.Combine(field("m_ApplicationPath"), field("m_ApplicationLogPath"))
                ' Earlier runs may have left logs behind, so the test checks that the count grows
                ' by one and reads the newest file by write time.
                Dim before As Integer = If(Directory.Exists(logs), Directory.GetFiles(logs).Length, 0)
                Convert(form, file)
                ' Closing the form is what writes the log file.
                form.Close()
                Dim written As String = Directory.GetFiles(logs).OrderBy(Function(f) System.IO.File.GetLastWriteTimeUtc(f)).Last()
                Assert.Equal(before + 1, Directory.GetFiles(logs).Length)
                text = System.IO.File.ReadAllText(written)
            End Using
            ' The log names the expansion found in the stub registry, even though this conversion
            ' stamped EP0 only.
            Assert.Contains("Game's Name: The Sims 3 World Adventures", text)
            Assert.Contains("Successfully Converted: " & file & " to: EP0", text)
        End Sub)
    End Sub

End Class
