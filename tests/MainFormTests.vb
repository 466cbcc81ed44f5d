' The ILvlif window's jobs, run through MainForm as the program builds it, with the PIL-Box and disc
' drive stand-in of stubs/ on a pseudo-terminal.
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Four directories up from the test assembly's folder, where StartBox expects stubs/pilbox.sh.
    ''' </summary>
    Private ReadOnly root As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MainFormTests).Assembly.Location), "../../../.."))
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets a fresh MainForm
    ''' and temp file.
    ''' </summary>
    Private ReadOnly form As New MainForm()
    Private ReadOnly image As String = IO.Path.GetTempFileName()
    Private box As Process

    Public Sub New()
        ' Showing the form creates its controls, so Ctl can find them and clicks run the handlers.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        StopBox()
        IO.File.Delete(image)
    End Sub

    ''' <summary>
    ''' Searches nested containers too; the (0) index throws when no control has that name.
    ''' </summary>
    Private Function Ctl(ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Sub Click(ByVal name As String)
        CType(Ctl(name), Button).PerformClick()
    End Sub

    ' A LIF medium of n records: record 0 with label, catalog place, geometry and date; a catalog
    ' at record 2 with three entries and the end marker; numbered bytes in every other record.
    Private Shared Function Medium(ByVal n As Integer) As Byte()
        ' Bytes from 768 on, records 3 onward, hold i Mod 251; 256 is not a multiple of 251, so
        ' records differ and a copy with records out of place fails the comparison.
        Dim m(n * 256 - 1) As Byte
        For i As Integer = 768 To m.Length - 1
            m(i) = i Mod 251
        Next
        ' Bytes 0-1 are &H80 00, which ErrorPaths breaks to get "Unknown disc"; the label fills
        ' bytes 2-7, and bytes 8-11 hold catalog start 2, big-endian.
        Put(m, 0, &H80, 0, AscW("T"), AscW("E"), AscW("S"), AscW("T"), AscW("V"), AscW("L"), 0, 0, 0, 2)
        ' From byte 16: catalog length 2, version 1, 77 tracks, 2 surfaces and 16 sectors, then
        ' BCD bytes 26 12 16 10 20 30 that MediaInfo expects as 26/12/16 10:20:30.
        Put(m, 16, 0, 0, 0, 2, 0, 1, 0, 0, 0, 0, 0, 77, 0, 0, 0, 2, 0, 0, 0, 16, &H26, &H12, &H16, &H10, &H20, &H30)
        ' Length bytes 0,10 give 10 records, shown in Catalog as 2560; DATA1's 1,44 gives 300
        ' records, 76800 bytes, shown as 75K.
        Entry(m, 0, "WORKFILE  ", &HE2, &H14, 0, 10, &H26, 1, 2, 3, 4, 5)
        Entry(m, 1, "DATA1     ", &HE0, &HF0, 1, 44, &H25, &H11, &H30, &H23, &H59, 0)
        Entry(m, 2, "README    ", 0, 1, 0, 1, &H99, &H12, &H31, 0, 0, 1)
        ' Type bytes FF FF in a fourth entry end the catalog after three files.
        Put(m, 512 + 3 * 32 + 10, &HFF, &HFF)
        Return m
    End Function

    ''' <summary>
    ''' Entry k is 32 bytes from offset 512 (record 2): name in bytes 0-9, padded by the caller to
    ''' ten characters, type in 10-11, then rest from byte 18 on, covering length and date.
    ''' </summary>
    Private Shared Sub Entry(ByVal m() As Byte, ByVal k As Integer, ByVal name As String, ByVal ParamArray rest() As Integer)
        Put(m, 512 + 32 * k, Text.Encoding.ASCII.GetBytes(name).Select(Function(b) CInt(b)).ToArray())
        Put(m, 512 + 32 * k + 10, rest(0), rest(1))
        Put(m, 512 + 32 * k + 18, rest.Skip(2).ToArray())
    End Sub

    ''' <summary>
    ''' Each value must lie in 0 to 255 to fit its byte.
    ''' </summary>
    Private Shared Sub Put(ByVal m() As Byte, ByVal at As Integer, ByVal ParamArray b() As Integer)
        For i As Integer = 0 To b.Length - 1
            m(at + i) = b(i)
        Next
    End Sub

    ' Starts the stand-in on a medium (Nothing: no disc), types its port and presses Start.
    Private Sub StartBox(ByVal m() As Byte)
        ' Without a medium the image argument stays as '', which the no-disc case of ErrorPaths
        ' relies on.
        Dim arg As String = "''"
        If m IsNot Nothing Then
            IO.File.WriteAllBytes(image, m)
            arg = image
        End If
        box = Process.Start(New ProcessStartInfo("bash", root + "/stubs/pilbox.sh " + arg) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the script prints its first line, taken as the port name.
        Ctl("TextBox_ComPort").Text = box.StandardOutput.ReadLine()
        Click("ButtonStart")
    End Sub

    Private Sub StopBox()
        If box IsNot Nothing Then
            Process.Start("kill", CStr(box.Id)).WaitForExit()
            box.WaitForExit()
        End If
    End Sub

    ' Runs act on the next window that opens over the main form (a file dialog or a message box).
    Private Sub WhenShown(ByVal act As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread while a modal window pumps messages, so it
        ' must be started before the click that opens that window.
        Dim t As New Timer() With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f IsNot form AndAlso f.Visible Then
                                       t.Stop()
                                       act(f)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    Private Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
        ' Depth-first: each child's descendants come before the child.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) All(x).Concat({x}))
    End Function

    ' Presses Make image and gives the file dialog a file name.
    Private Sub MakeImage(ByVal file As String)
        WhenShown(Sub(dialog)
                      ' The first empty combo box is taken as the file name field.
                      All(dialog).OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = file
                      All(dialog).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                  End Sub)
        Click("Button_mkimage")
    End Sub

    ' Presses Make image and, once the copy has begun, the named button.
    Private Sub MakeImageAndClick(ByVal file As String, ByVal name As String)
        ' Polls for "Creating" in the display; the click can only land if Make image's handler
        ' lets window messages through during the copy.
        Dim t As New Timer() With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               If Ctl("TextBox_display").Text.Contains("Creating") Then
                                   t.Stop()
                                   Click(name)
                               End If
                           End Sub
        t.Start()
        MakeImage(file)
    End Sub

    <Fact>
    Public Sub WindowOpens()
        Assert.Equal("ILvlif", form.Text)
        ' Before Start only Start is usable; Stop and the control group stay disabled.
        Assert.True(Ctl("ButtonStart").Enabled)
        Assert.False(Ctl("ButtonStop").Enabled)
        Assert.False(Ctl("GroupBox_Ctrl").Enabled)
        Assert.StartsWith("Connect the PIL-Box", Ctl("TextBox_display").Text)
    End Sub

    <Fact>
    Public Sub ILMnemoNamesFrames()
        ' named commands, addressed and numbered frames
        Assert.Equal("SST ", ilscope.ILMnemo(&H561))
        ' TDIS is the PIL-Box's own frame; SST is a ready frame, both named.
        Assert.Equal("TDIS ", ilscope.ILMnemo(&H494))
        Assert.Equal("LAD 1 ", ilscope.ILMnemo(&H421))
        Assert.Equal("DDL 4 ", ilscope.ILMnemo(&H4A4))
        Assert.Equal("AAD 1 ", ilscope.ILMnemo(&H581))
        ' data frames by bits 9 and 8
        Assert.Equal("DAB 0A ", ilscope.ILMnemo(&HA))
        Assert.Equal("DSR 41 ", ilscope.ILMnemo(&H141))
        Assert.Equal("END FF ", ilscope.ILMnemo(&H2FF))
        Assert.Equal("ESR 00 ", ilscope.ILMnemo(&H300))
        ' other frames by class
        Assert.Equal("CMD 9C ", ilscope.ILMnemo(&H49C))
        Assert.Equal("RDY 70 ", ilscope.ILMnemo(&H570))
        Assert.Equal("IDY 05 ", ilscope.ILMnemo(&H605))
        Assert.Equal("IDY 05 ", ilscope.ILMnemo(&H705))
    End Sub

    <Fact>
    Public Sub StartAndStop()
        ' Checked before Start so the frames of the whole session reach the scope box.
        CType(Ctl("CheckBox_scope"), CheckBox).Checked = True
        StartBox(Medium(400))
        Assert.True(Ctl("ButtonStop").Enabled)
        Assert.True(Ctl("GroupBox_Ctrl").Enabled)
        Assert.False(Ctl("ButtonStart").Enabled)

        Click("ButtonStop")
        ' The TDIS that Stop sends shows in the scope.
        Assert.Contains("TDIS", Ctl("TextBox_scope").Text)
        Assert.True(Ctl("ButtonStart").Enabled)
        Assert.False(Ctl("GroupBox_Ctrl").Enabled)

        ' the port was closed, so Start opens it again
        Click("ButtonStart")
        Assert.True(Ctl("ButtonStop").Enabled)

        ' Stop during Make image ends the transfer through its error path
        Dim file As String = image + ".lif"
        MakeImageAndClick(file, "ButtonStop")
        ' A 400-record medium is still mid-copy when Stop lands, so the file holds 1 to 399
        ' records.
        Assert.InRange(New IO.FileInfo(file).Length, 256, 399 * 256)
        Assert.Contains("Read Error", Ctl("TextBox_display").Text)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub MediaInfo()
        StartBox(Medium(4))
        Click("Button_info")
        ' Each value traces back to the bytes Medium puts in record 0.
        Assert.Equal("LIF disc|Label : TESTVL|Catalog start  : 2|Catalog length  : 2|Version  : 1|Tracks/surface : 77|" +
                     "Surface number : 2|Sectors/track : 16|Initialized on : 26/12/16 10:20:30|",
                     Ctl("TextBox_display").Text.Replace(vbCrLf, "|"))
    End Sub

    <Fact>
    Public Sub Catalog()
        StartBox(Medium(4))
        Click("Button_catalog")
        Assert.Equal("File        Type   Len.    Date    Time|" +
                     "WORKFILE   BAS71   2560  26/01/02 03:04:05|" +
                     "DATA1      DTA71    75K  25/11/30 23:59:00|" +
                     "README     ASCII    256  99/12/31 00:00:01|",
                     Ctl("TextBox_display").Text.Replace(vbCrLf, "|"))
    End Sub

    <Fact>
    Public Sub MakeImageCopiesTheMedium()
        Dim file As String = image + ".lif"
        StartBox(Medium(12))
        MakeImage(file)
        ' With 12 records the drive reports status &H18 (24), its past-the-end error, after the
        ' last record.
        Assert.Equal(IO.File.ReadAllBytes(image), IO.File.ReadAllBytes(file))
        ' a medium shorter than a full disc ends with the drive's error status
        Assert.EndsWith("Read Error |Status = 24|", Ctl("TextBox_display").Text.Replace(vbCrLf, "|"))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub BreakStopsMakeImage()
        Dim file As String = image + ".lif"
        StartBox(Medium(400))
        MakeImageAndClick(file, "Button_break")
        Assert.InRange(New IO.FileInfo(file).Length, 256, 399 * 256)
        ' Unlike Stop, Break ends the copy without the error message.
        Assert.DoesNotContain("Read Error", Ctl("TextBox_display").Text)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ScopeShowsFrames()
        CType(Ctl("CheckBox_scope"), CheckBox).Checked = True
        StartBox(Medium(4))
        Click("Button_info")
        Dim scope As String = Ctl("TextBox_scope").Text
        Assert.StartsWith("CON IFC AAU " + vbCrLf + "AAD 1 TAD 1 SAI ", scope)
        ' DDL 4 is followed by the first seek byte, 00, of record 0.
        Assert.Contains("LAD 1 DDL 4 DAB 00 ", scope.Replace(vbCrLf, ""))
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        Dim message As String = ""
        ' a port that cannot be opened
        WhenShown(Sub(msg)
                      ' Mono's message box keeps its text in this field
                      message = msg.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(msg)
                      msg.Close()
                  End Sub)
        ' A path that does not exist makes opening the port fail and brings up the message box.
        Ctl("TextBox_ComPort").Text = "/nonexistent/port"
        Click("ButtonStart")
        Assert.Equal("Error: COM port not available.", message)
        Assert.False(Ctl("ButtonStop").Enabled)

        ' a medium that is not LIF, then a wrong address
        Dim m() As Byte = Medium(4)
        ' Clearing the &H80 id byte makes the medium unknown.
        m(0) = 0
        StartBox(m)
        Click("Button_info")
        Assert.Equal("Unknown disc" + vbCrLf, Ctl("TextBox_display").Text)
        ' Nothing on the loop has address 2, so the catalog gets no answer.
        Ctl("TextBox_addr").Text = "2"
        Click("Button_catalog")
        Assert.EndsWith("No response to Acc. ID" + vbCrLf, Ctl("TextBox_display").Text)

        ' no disc
        Click("ButtonStop")
        StopBox()
        Ctl("TextBox_addr").Text = "1"
        StartBox(Nothing)
        Click("Button_info")
        Assert.Equal("No disc" + vbCrLf, Ctl("TextBox_display").Text)
    End Sub

End Class
