''' <summary>
''' Drives an HP-IL mass storage unit through a PILBox on a serial port from a Windows form: it
''' shows the unit's LIF header, lists its catalog, or copies the medium record by record into a
''' local image file. Every bus exchange goes through SendFrame, which encodes one frame into one or
''' two serial bytes, waits for the reply frame and decodes it. StartTrans and EndTrans bracket each
''' transaction, and SeekRecord, ReadRecord, ReadStatus, ReadAID and GetBytes build device
''' operations on top of them. lasth holds the last header byte seen on either side of the link and
''' is reset at each transaction start. Start must succeed before the control buttons are enabled,
''' and every wait pumps Windows messages, so the timer, Break and Stop can act during a transfer.
''' </summary>
Public Class MainForm

    ' last secondary command in transission
    Dim lasth As Integer = 0

    ' global time-out error 
    Dim frame_timeout As Boolean

    ' flag that informs we have a break request 
    Dim break_oper As Boolean

    ' file name in the image file making process
    Dim image_filename As String

    ''' <summary>
    ''' Frame values handed to SendFrame; GetBytes and GetData treat any reply below &amp;H400 as a
    ''' data byte, and SendFrame picks its reply timeout from these ranges.
    ''' </summary>
    Private Const CON As Integer = &H496
    Private Const COFF As Integer = &H497
    Private Const TDIS As Integer = &H494
    Private Const USE8BITS As Boolean = True
    Private Const CRLF As String = vbCrLf
    Private Const _GET As Integer = &H408
    Private Const DCL As Integer = &H414
    Private Const LAD As Integer = &H420
    Private Const UNL As Integer = &H43F
    Private Const TAD As Integer = &H440
    Private Const UNT As Integer = &H45F
    Private Const IFC As Integer = &H490
    Private Const REN As Integer = &H492
    Private Const NRE As Integer = &H493
    Private Const AAU As Integer = &H49A
    Private Const DDL As Integer = &H4A0
    Private Const DDT As Integer = &H4C0
    Private Const ETO As Integer = &H540
    Private Const ETE As Integer = &H541
    Private Const NRD As Integer = &H542
    Private Const SDA As Integer = &H560
    Private Const SST As Integer = &H561
    Private Const SDI As Integer = &H562
    Private Const SAI As Integer = &H563
    Private Const AAD As Integer = &H580

    Public Sub DisplayStr(ByVal ch As String)
        TextBox_display.AppendText(ch)
    End Sub

    Public Sub ClrDisplay()
        TextBox_display.Clear()
    End Sub

    Public Sub DisplayMnemo(ByVal ch As String)
        ' The Static counter keeps its value between calls, so the scope box gets a line break
        ' after every third mnemonic; while the box is unchecked nothing is appended and the
        ' counter does not move.
        Static i As Integer = 0

        If CheckBox_scope.Checked Then
            TextBox_scope.AppendText(ch)
            i += 1
            If i = 3 Then
                i = 0
                TextBox_scope.AppendText(CRLF)
            End If
        End If
    End Sub

    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click
        ' clear the display area
        ClrDisplay()

        ' change serial port name, baud rate and buffer size
        SerialPort1.PortName = TextBox_ComPort.Text
        ' The PILBox link speed is chosen here and the port is only reconfigured while it is
        ' closed, which is why these controls are disabled once Start succeeds.
        If RadioButton_highspeed.Checked Then
            SerialPort1.BaudRate = 230400
        Else
            SerialPort1.BaudRate = 115200
        End If

        ' open the serial port
        Try
            ' Open throws if the port name does not exist or is already in use; the handler
            ' reports it and leaves all buttons as they were.
            SerialPort1.Open()
        Catch
            MessageBox.Show("Error: COM port not available.", "My Application", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Exit Sub
        End Try

        ' init the HP-IL link and detect media device
        If InitPILBox(CON) < 0 Then
            ' InitPILBox returned -1 because the CON frame did not come back unchanged; CON falls
            ' in the 500 ms timeout range of SendFrame, so this fails quickly, and the port is
            ' closed so Start can be tried again.
            MessageBox.Show("Error: no response from PILBox.", "My Application", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            SerialPort1.Close()
        Else
            ' enable crontrol buttons
            ButtonStop.Enabled = True
            ButtonStart.Enabled = False
            GroupBox_Ctrl.Enabled = True

            ' disable setup stuff during the operation session
            TextBox_ComPort.Enabled = False
            RadioButton_lowspeed.Enabled = False
            RadioButton_highspeed.Enabled = False
        End If
    End Sub

    ' stop the PILbox communication
    Private Sub StopPILbox()
        ' disable HP-IL bus
        Try
            ' If the port is already closed, SendFrame returns -1 at once without sending, so TDIS
            ' is only sent on an open link; the empty Catch keeps closing the form from failing.
            InitPILBox(TDIS)
        Catch
        End Try

        ' close the serial port
        Try
            SerialPort1.Close()
        Catch
        End Try
    End Sub

    Private Sub ButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStop.Click
        ' disable crontrol buttons
        ButtonStop.Enabled = False
        ButtonStart.Enabled = True
        GroupBox_Ctrl.Enabled = False

        ' enable setup stuff once operation is stopped
        TextBox_ComPort.Enabled = True
        RadioButton_lowspeed.Enabled = True
        RadioButton_highspeed.Enabled = True

        ' Runs after the buttons are reset, so a Stop clicked during a transfer (through DoEvents
        ' in SendFrame) closes the port and the waiting SendFrame loop ends with -1.
        StopPILbox()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        StopPILbox()
    End Sub

    Private Sub Button_info_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_info.Click
        Dim buf(256) As Byte
        Dim status As Integer, addr As Integer

        ' The buttons are disabled because SendFrame pumps messages; otherwise a second click
        ' could start a nested transfer on the same port while this one waits.
        Button_info.Enabled = False
        Button_catalog.Enabled = False
        Button_mkimage.Enabled = False

        addr = TextBox_addr.Text

        ' check that this is a mass storage unit
        status = CheckMassStorage(addr, buf)
        ' CheckMassStorage returns 0 only after record 0 was read and starts with &H8000, so buf
        ' then holds that 256-byte header for DisplayInfo.
        If status = 0 Then
            ' display general device information
            DisplayInfo(buf)
        End If

        Button_info.Enabled = True
        Button_catalog.Enabled = True
        Button_mkimage.Enabled = True
    End Sub

    Private Sub Button_catalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_catalog.Click
        Dim buf(256) As Byte
        Dim catinit As Integer, j As Integer, status As Integer, addr As Integer
        Dim cont As Boolean

        Button_info.Enabled = False
        Button_catalog.Enabled = False
        Button_mkimage.Enabled = False
        addr = TextBox_addr.Text()

        ' check that this is a mass storage unit
        status = CheckMassStorage(addr, buf)
        ' On success buf holds record 0; bytes 10-11 and 18-19 are read as big-endian 16-bit
        ' values, e.g. bytes 0 and 2 give 2.
        If status >= 0 Then
            ' get catalog start address
            status = buf(10)
            status = (status << 8) + buf(11)
            ' Only a catalog starting at record 2 is expected, but the code still seeks record 2
            ' after warning.
            If status <> 2 Then
                DisplayStr("Warning, wrong start of catalog: " + CStr(status) + CRLF)
            End If

            ' get catalog length
            status = buf(18)
            status = (status << 8) + buf(19)
            catinit = status

            ' this is a security, we assume that a catalog has never more than 80 tracks
            If catinit > 80 Then
                DisplayStr("Warning, excessive length of catalog: " + CStr(catinit) + CRLF)
                ' catinit is counted down once per 256-byte record read below, so at most 80
                ' records (640 entries of 32 bytes) are listed.
                catinit = 80
            End If

            ' seek start of catalog
            SeekRecord(addr, 2)
            ' ReadStatus must be 0 after the seek; any other value stops before the title is
            ' printed.
            status = ReadStatus(addr)
            If status <> 0 Then
                DisplayStr("Error " + CStr(status) + CRLF)
            Else
                ' display title
                DisplayStr("File        Type   Len.    Date    Time" + CRLF)

                ' read record
                ReadRecord(addr)
                ' Cleared before the loop so an earlier Break click does not end this listing;
                ' Button_break sets it again during DoEvents.
                break_oper = False
                Do
                    status = ReadStatus(addr)
                    If status <> 0 Then
                        DisplayStr("Error " + CStr(status) + CRLF)
                        Exit Do
                    End If
                    ' One ReadRecord is issued before the loop, and each pass pulls eight 32-byte
                    ' entries, i.e. one 256-byte record, through separate ReadBuffer calls.
                    For j = 1 To 8
                        ' read usefull data 2*16 bytes
                        status = ReadBuffer(addr, buf, 32)
                        If status <> 32 Then
                            DisplayStr("Read Error " + CStr(status) + CRLF)
                            Exit Do
                        End If

                        ' display catalog content
                        cont = DisplayCatalog(buf)
                        ' DisplayCatalog returns True only on the end-of-catalog entry; cont stays
                        ' True so the Do loop ends after this pass.
                        If cont Then Exit For
                    Next
                    ' let's give a chance to the USB driver
                    My.Application.DoEvents()

                    ' check for break request
                    If break_oper Then Exit Do

                    ' check end of catalog
                    catinit -= 1
                    ' Example: a catalog length of 3 allows three passes, 24 entries, unless the
                    ' end marker comes first.
                    If catinit = 0 Then cont = True
                Loop While Not cont
            End If
        End If

        Button_info.Enabled = True
        Button_catalog.Enabled = True
        Button_mkimage.Enabled = True
    End Sub

    Private Sub Button_mkimage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_mkimage.Click
        Dim buf(256) As Byte
        Dim status As Integer, i As Integer, addr As Integer

        Button_info.Enabled = False
        Button_catalog.Enabled = False
        Button_mkimage.Enabled = False

        ' open file dialog box
        OpenFileDialog1.InitialDirectory = ""
        ' CheckFileExists is False so a new file name can be typed; the chosen name reaches
        ' image_filename through the FileOk handler, which runs before ShowDialog returns OK.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "LIF files (*.lif)|*.lif|All files (*.*)|*.*"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.CheckFileExists = False
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            addr = TextBox_addr.Text()

            ' check that this is a mass storage unit
            status = CheckMassStorage(addr, buf)
            ' buf now holds record 0 as read by CheckMassStorage; it is written first as the
            ' image's first 256 bytes, and each later ReadBuffer call supplies the next record.
            If status >= 0 Then
                ' FileMode.Create below replaces any existing file of this name.
                DisplayStr("Creating " + image_filename + CRLF)

                ' open the local file
                Dim fs As New IO.FileStream(image_filename, IO.FileMode.Create)

                ' write the directory information, always standard LIF format
                fs.Write(buf, 0, 256)

                ' transfer content of the HP41 data file to local file
                i = 1
                ' i counts records already in the file, starting at 1 for the header just written.
                break_oper = False
                Do
                    status = ReadBuffer(addr, buf, 256)
                    ' A short read ends the copy; the device status is read only to show why, and
                    ' the partial file is still closed.
                    If status <> 256 Then
                        DisplayStr("Read Error " + CRLF)
                        status = ReadStatus(addr)
                        If status <> 0 Then
                            DisplayStr("Status = " + CStr(status) + CRLF)
                        End If
                        Exit Do
                    End If

                    ' save current record
                    fs.Write(buf, 0, 256)

                    ' The loop stops when i reaches 2464, so a full copy is 2464 records of 256
                    ' bytes, 630784 bytes with the header.
                    i += 1
                    If i Mod 32 = 0 Then
                        ' i / 32 is a whole number here since i Mod 32 is 0; e.g. i = 64 prints
                        ' Track 2.
                        DisplayStr("Track " + CStr(i / 32) + " done" + CRLF)
                    End If

                    ' let's give a chance to the USB driver
                    If i Mod 8 = 0 Then My.Application.DoEvents()

                    ' check for break request
                    If break_oper Then Exit Do
                Loop While i < 2464

                ' close the local file
                fs.Close()
            End If
        End If

        Button_info.Enabled = True
        Button_catalog.Enabled = True
        Button_mkimage.Enabled = True
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' Raised when the dialog is accepted, before ShowDialog returns, so Button_mkimage_Click
        ' can use image_filename right away.
        image_filename = OpenFileDialog1.FileName
    End Sub

    Private Sub Button_break_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_break.Click
        ' Only takes effect while a loop pumps messages (DoEvents in the loops and in SendFrame)
        ' and checks break_oper after a record.
        break_oper = True
    End Sub

    ''' <summary>
    ''' Returns 0 when the unit answers its accessory ID with &amp;H10, holds a disc, and record 0
    ''' is read in full and starts with &amp;H8000; otherwise -1 (ID), -2 (status or no disc), -3
    ''' (seek or read status), -4 (short read) or -5 (not LIF). buf keeps record 0 for the caller.
    ''' </summary>
    Public Function CheckMassStorage(ByVal addr As Integer, ByRef buf() As Byte) As Integer
        Dim status As Integer

        status = ReadAID(addr)
        If status < 0 Then
            DisplayStr("No response to Acc. ID" + CRLF)
            Return -1
        End If
        If status <> &H10 Then
            DisplayStr("Not a mass storage unit" + CRLF)
            Return -1
        End If

        ' check that the unit contains a disc
        status = ReadStatus(addr)
        If status < 0 Then
            DisplayStr("No response to Status" + CRLF)
            Return -2
        End If
        ' Status &H17 gets one more read; if it is still not 0 the seek status below reports the
        ' error.
        If status = &H17 Then
            ' a SRQ has just occured and aborted the command, try a second time
            status = ReadStatus(addr)
        End If
        If status = &H14 Then
            DisplayStr("No disc" + CRLF)
            Return -2
        End If

        ' Seek record 0
        SeekRecord(addr, 0)
        status = ReadStatus(addr)
        If status <> 0 Then
            DisplayStr("Error " + CStr(status) + CRLF)
            Return -3
        End If

        ' read record 0
        ReadRecord(addr)
        status = ReadStatus(addr)
        If status <> 0 Then
            DisplayStr("Error " + CStr(status) + CRLF)
            Return -3
        End If

        ' read usefull data
        status = ReadBuffer(addr, buf, 256)
        If status <> 256 Then
            DisplayStr("Read Error " + CStr(status) + CRLF)
            Return -4
        End If

        ' check that we have a LIF disc
        status = buf(0)
        status = (status << 8) + buf(1)
        ' Bytes 0 and 1 form a big-endian word; only &H8000 is accepted as a LIF disc.
        If status <> &H8000 Then
            DisplayStr("Unknown disc" + CRLF)
            Return -5
        End If

        Return (0)
    End Function

    Public Sub DisplayInfo(ByVal buf() As Byte)
        Dim i As Integer, lab As String, d As String

        ' display general device information
        i = buf(0)
        i = (i << 8) + buf(1)
        If i <> &H8000 Then
            DisplayStr("Unknown disc" + CRLF)
        Else
            DisplayStr("LIF disc" + CRLF)
        End If

        ' The six label bytes are shown only when the first is not zero; an empty label prints
        ' nothing after the colon.
        If buf(2) <> 0 Then
            lab = Chr(buf(2)) + Chr(buf(3)) + Chr(buf(4)) + Chr(buf(5)) + Chr(buf(6)) + Chr(buf(7))
        Else
            lab = ""
        End If
        DisplayStr("Label : " + lab + CRLF)

        i = buf(10)
        i = (i << 8) + buf(11)
        DisplayStr("Catalog start  : " + CStr(i) + CRLF)

        i = buf(18)
        i = (i << 8) + buf(19)
        DisplayStr("Catalog length  : " + CStr(i) + CRLF)

        i = buf(20)
        i = (i << 8) + buf(21)
        DisplayStr("Version  : " + CStr(i) + CRLF)

        ' Geometry and the creation date are shown only when the version word at bytes 20-21 is
        ' not zero.
        If i <> 0 Then
            i = buf(26)
            i = (i << 8) + buf(27)
            DisplayStr("Tracks/surface : " + CStr(i) + CRLF)

            i = buf(30)
            i = (i << 8) + buf(31)
            DisplayStr("Surface number : " + CStr(i) + CRLF)

            i = buf(34)
            i = (i << 8) + buf(35)
            DisplayStr("Sectors/track : " + CStr(i) + CRLF)

            i = buf(36)
            ' Each date byte holds two decimal digits in its nibbles, each turned into a character
            ' by adding &H30; e.g. byte &H25 gives "25".
            d = Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF)) + "/"
            i = buf(37)
            d = d + Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF)) + "/"
            i = buf(38)
            d = d + Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF)) + " "
            i = buf(39)
            d = d + Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF)) + ":"
            i = buf(40)
            d = d + Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF)) + ":"
            i = buf(41)
            d = d + Chr(&H30 + (i >> 4)) + Chr(&H30 + (i And &HF))
            DisplayStr("Initialized on : " + d + CRLF)
        End If
    End Sub

    Public Function DisplayCatalog(ByVal record() As Byte) As Boolean
        Dim i As Integer, n As Integer, c As Integer, lab As String, l As String, d As String

        ' A 32-byte catalog entry: name in bytes 0-9, type word in 10-11, sector count in 18-19,
        ' date and time in 20-25.
        lab = Chr(record(0)) + Chr(record(1)) + Chr(record(2)) + Chr(record(3)) + Chr(record(4))
        lab = lab + Chr(record(5)) + Chr(record(6)) + Chr(record(7)) + Chr(record(8)) + Chr(record(9))
        i = record(10)
        i = (i << 8) + record(11)

        ' convert unsigned int to signed
        If i > (65536 \ 2 - 1) Then
            i -= 65536
        End If

        ' check for end of catalog
        If i = -1 Then Return (True)

        ' length of file from number of sectors to Kbytes
        n = record(18)
        n = (n << 8) + record(19)
        ' Sector counts below 256 are shown in bytes (n * 256, e.g. 10 gives 2560); larger ones in
        ' K as n \ 4, e.g. 1000 gives 250K, then left-padded to five characters.
        If n < 256 Then
            l = CStr(n * 256)
        Else
            l = CStr(n \ 4) + "K"
        End If
        While Len(l) < 5
            l = " " + l
        End While

        ' catalog date information
        c = record(20)
        d = Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF)) + "/"
        c = record(21)
        d = d + Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF)) + "/"
        c = record(22)
        d = d + Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF)) + " "
        c = record(23)
        d = d + Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF)) + ":"
        c = record(24)
        d = d + Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF)) + ":"
        c = record(25)
        d = d + Chr(&H30 + (c >> 4)) + Chr(&H30 + (c And &HF))

        ' display catalog entry
        DisplayStr(lab + " ")

        ' Known type words get a five-character label; any other type prints as its signed decimal
        ' value.
        Select Case i
            Case &H0
                DisplayStr("(NUL)")
            Case &H1
                DisplayStr("ASCII")
            Case &HE008S
                DisplayStr("BIN8x")
            Case &HE010S
                DisplayStr("DTA8x")
            Case &HE020S
                DisplayStr("BAS8x")
            Case &HE040S
                DisplayStr("ALL41")
            Case &HE050S
                DisplayStr("KEY41")
            Case &HE052S
                DisplayStr("TXT75")
            Case &HE053S
                DisplayStr("APP75")
            Case &HE070S
                DisplayStr("X-M41")
            Case &HE080S
                DisplayStr("PGM41")
            Case &HE088S
                DisplayStr("BAS75")
            Case &HE089S
                DisplayStr("LEX75")
            Case &HE08AS
                DisplayStr("WKS75")
            Case &HE0D0S
                DisplayStr("SDATA")
            Case &HE0F1S, &HE0F0S
                DisplayStr("DTA71")
            Case &HE204S
                DisplayStr("BIN71")
            Case &HE20BS, &HE20AS, &HE209S, &HE208S
                DisplayStr("LEX71")
            Case &HE20DS, &HE20CS
                DisplayStr("KEY71")
            Case &HE218S
                DisplayStr("FTH71")
            Case &HE217S, &HE216S, &HE215S, &HE214S
                DisplayStr("BAS71")
            Case &HE21CS
                DisplayStr("ROM71")
            Case &HE942S
                DisplayStr("SYS9k")
            Case &HE94BS
                DisplayStr("HP-UX")
            Case &HE950S
                DisplayStr("BAS9k")
            Case &HE961S
                DisplayStr("BDA9k")
            Case &HE971S
                DisplayStr("BIN9k")
            Case &HEA0AS
                DisplayStr("DTA9k")
            Case &HEA32S
                DisplayStr("COD9k")
            Case &HEA3ES
                DisplayStr("TXT9k")
            Case Else
                DisplayStr(CStr(i))
        End Select
        DisplayStr("  " + l)
        DisplayStr("  " + d + CRLF)
        Return (False)
    End Function

    Public Function ReadAID(ByVal addr As Integer) As Integer
        Dim buf(2) As Byte

        ' GetBytes asks for one byte with the SAI frame; a count of 0 or -1 gives -1.
        If GetBytes(addr, SAI, buf, 1) > 0 Then
            ReadAID = buf(0)
        Else
            ReadAID = -1
        End If
    End Function

    Public Function ReadStatus(ByVal addr As Integer) As Integer
        Dim status As Integer
        Dim buf(2) As Byte

        ' Reads repeat while the byte is &H20 or more, so only values below &H20 or -1 (no reply)
        ' are returned.
        Do
            If GetBytes(addr, SST, buf, 1) > 0 Then
                status = buf(0)
            Else
                status = -1
            End If
        Loop While status >= &H20
        ReadStatus = status
    End Function

    Public Function SeekRecord(ByVal addr As Integer, ByVal n As Integer) As Integer
        StartTrans()
        ' The unit is made listener, then a DDL+4 frame is followed by the record number as two
        ' data frames, high byte first; e.g. n = 2 sends 0 then 2.
        SendFrame(LAD + addr)
        SendFrame(DDL + 4)
        SendFrame(n >> 8)
        SendFrame(n And &HFF)
        EndTrans()
    End Function

    Public Function ReadRecord(ByVal addr As Integer) As Integer
        StartTrans()
        ' The unit is made talker and sent DDT+2; ReadStatus afterwards tells whether the read
        ' worked.
        SendFrame(TAD + addr)
        SendFrame(DDT + 2)
        EndTrans()
    End Function

    Public Function ReadBuffer(ByVal addr As Integer, ByRef buf() As Byte, ByVal n As Integer) As Integer
        ' Returns the number of bytes stored in buf or -1; callers compare it with n to detect
        ' short reads.
        Return (GetBytes(addr, SDA, buf, n))
    End Function

    Private Function StartTrans()
        ' Resetting lasth forces the next SendFrame to send its header byte again.
        lasth = 0
        ' Each frame must come back unchanged (only a non-negative reply for AAD+1), else -1 is
        ' returned.
        If SendFrame(IFC) <> IFC Then
        ElseIf SendFrame(AAU) <> AAU Then
        ElseIf SendFrame(AAD + 1) < 0 Then
        Else
            Return (0)
        End If
        Return (-1)
    End Function

    Private Sub EndTrans()
        ' Resetting lasth keeps the next transaction from skipping a header byte the PILBox may
        ' not expect.
        lasth = 0
        SendFrame(UNL)
        SendFrame(UNT)
    End Sub

    ' send universal command no addressing in
    Private Sub SendUCG(ByVal frame As Integer)
        ' Only the start of transaction is checked; the frame's own reply is not.
        If StartTrans() < 0 Then GoTo TransmitError
        SendFrame(frame)
        Exit Sub

TransmitError:
        DisplayStr("TRANSMIT ERR" + CRLF)
    End Sub

    ' send addressed command no data in
    Private Sub SendACG(ByVal addr As Integer, ByVal frame As Integer)
        If StartTrans() < 0 Then GoTo TransmitError
        SendFrame(LAD + addr)
        SendFrame(frame)
        EndTrans()
        Exit Sub

TransmitError:
        DisplayStr("TRANSMIT ERR" + CRLF)
    End Sub

    ' send character string 
    Private Sub SendData(ByVal addr As Integer, ByVal s As String)
        Dim i As Integer

        If StartTrans() < 0 Then GoTo TransmitError
        SendFrame(LAD + addr)
        ' Each character is sent as a data frame with its Asc value; a negative reply stops the
        ' loop and reports the error without EndTrans.
        For i = 1 To Len(s)
            If SendFrame(Asc(Mid(s, i))) < 0 Then GoTo TransmitError
        Next
        EndTrans()
        Exit Sub

TransmitError:
        DisplayStr("TRANSMIT ERR" + CRLF)
    End Sub

    ' get character string of unknown length
    Private Sub GetData(ByVal addr As Integer, ByVal sot As Integer, ByRef s As String)
        Dim a As Integer, c As Integer
        Dim tailres As Boolean

        Dim bytecount As Integer

        s = ""
        bytecount = 0
        If StartTrans() < 0 Then GoTo TransmitError
        SendFrame(TAD + addr)
        ' The reply to the start frame is the first frame back; if it equals sot no data followed.
        c = SendFrame(sot)
        If c < 0 Then GoTo TransmitError
        If c <> sot Then
            Do
                If c = ETO Then Exit Do
                If c = ETE Then Exit Do
                If c < &H400 Then
                    s = s + Chr(c And 255)
                    bytecount += 1
                    ' NRD is sent after a byte whose low byte is 10, a byte with bit &H200 set, or
                    ' once more than 80 bytes have been taken.
                    tailres = ((c And &H4FF) = 10) Or ((c And &H600) = &H200) Or (bytecount > 80)
                    If tailres Then
                        a = SendFrame(NRD)
                        If a <> NRD Then GoTo TransmitError
                    End If
                End If
                ' The received frame is sent back out, and SendFrame's reply is the next frame;
                ' the loop ends on ETO, ETE or a failed reply.
                c = SendFrame(c)
                If c < 0 Then Exit Do
            Loop
        End If
        EndTrans()
        ' ETE or a failed reply is reported after EndTrans; ETO is a normal end.
        If (c = ETE) Or (c < 0) Then GoTo TransmitError
        Exit Sub

TransmitError:
        DisplayStr("TRANSMIT ERR" + CRLF)
    End Sub

    ' get fixed length byte string 
    Private Function GetBytes(ByVal addr As Integer, ByVal sot As Integer, ByRef s() As Byte, ByVal n As Integer) As Integer
        Dim i As Integer, a As Integer, c As Integer
        Dim tailres As Boolean

        If StartTrans() < 0 Then GoTo TransmitError
        SendFrame(TAD + addr)
        i = 0
        c = SendFrame(sot)
        If c < 0 Then GoTo TransmitError
        ' If the first reply equals sot, no data arrived and 0 is returned after EndTrans.
        If c <> sot Then
            Do
                If c = ETO Then Exit Do
                If c = ETE Then Exit Do
                If c < &H400 Then
                    ' s must hold at least n bytes; data bytes keep being stored until ETO or ETE
                    ' even after NRD.
                    s(i) = c And 255
                    i = i + 1
                    ' After the n-th byte NRD is sent; e.g. ReadAID with n = 1 sends it right
                    ' after the first byte.
                    tailres = (i >= n)
                    If tailres Then
                        a = SendFrame(NRD)
                        If a <> NRD Then GoTo TransmitError
                    End If
                End If
                c = SendFrame(c)
                If c < 0 Then Exit Do
            Loop
        End If
        EndTrans()
        ' A normal end returns the byte count; ETE or a lost reply returns -1 and prints TRANSMIT
        ' ERR.
        If (c = ETE) Or (c < 0) Then GoTo TransmitError

        Return (i)

TransmitError:
        DisplayStr("TRANSMIT ERR" + CRLF)
        Return (-1)
    End Function

    ' send a frame and receive binary byte
    Private Function InitPILBox(ByVal cmd As Integer) As Integer
        lasth = 0

        ' The PILBox must echo cmd; any other reply, or -1 on timeout, gives -1.
        If SendFrame(cmd) <> cmd Then
            Return (-1)
        End If
        Return (0)
    End Function

    ' send a frame encoded in binary half bytes and receive a frame codded in two 7 bit bytes
    Private Function SendFrame(ByVal frame As Integer) As Integer
        Dim buf(2) As Byte
        Dim chmsb As Byte
        Dim h As Integer, l As Integer, s As Integer

        ' A negative frame is an error code from an earlier call; it is returned as is and nothing
        ' is sent. Nor is anything sent once Stop, pumped by DoEvents, has closed the port.
        If frame < 0 Then Return (frame)
        If Not SerialPort1.IsOpen Then Return (-1)
        If False Then
            ' 8 bits transfert
            h = ((frame >> 6) And &H1F) Or &H20
            l = (frame And &H3F) Or &H40
        Else
            ' 7 bits transfert
            h = ((frame >> 6) And &H1E) Or &H20
            ' The frame is split into a header carrying bits 7 and up and a low byte carrying bits
            ' 0-6; e.g. &H496 gives header &H32 and low byte &H96.
            l = (frame And &H7F) Or &H80
        End If
        ' The header byte is sent only when it differs from lasth, so back-to-back frames with the
        ' same high bits cost one serial byte.
        If h <> lasth Then
            lasth = h
            buf(1) = h
            buf(2) = l
            s = 2
        Else
            buf(1) = l
            s = 1
        End If

        ' clear Rx buffer
        SerialPort1.DiscardInBuffer()

        ' send the frame
        SerialPort1.Write(buf, 1, s)

        ' display command mnemomic
        DisplayMnemo(ilscope.ILMnemo(frame))

        ' set timeout depending on the nature of the frame
        If frame < &H400 Then
            ' Data frames (below &H400) wait 20 s.
            Timer1.Interval = 20000
        Else
            ' The mask matches &H494-&H497 and &H49C-&H49F, so TDIS, CON and COFF all wait 500 ms,
            ' while AAU (&H49A) falls to the 10 s case.
            If (frame And &H7F4) = TDIS Then
                Timer1.Interval = 500
            Else
                If frame < &H500 Then
                    Timer1.Interval = 10000
                ElseIf frame < &H600 Then
                    Timer1.Interval = 20000
                Else
                    Timer1.Interval = 1000
                End If
            End If
        End If

        ' receive reply 0 - two 7 bit bytes reply with ext.address and set of MSB, 1 - value of MSB bit (two bytes) or 1 next byte (one byte) 
        frame = -1
        frame_timeout = False
        Timer1.Enabled = True
        Do
            Try
                ' A failed read is taken as a zero byte, which is ignored, and the loop keeps
                ' waiting.
                chmsb = SerialPort1.ReadByte
            Catch
                chmsb = 0
            End Try
            If chmsb <> &H0 Then
                ' Bytes with both top bits clear are headers; one with bit &H20 set is kept in
                ' lasth for the next data byte.
                If (chmsb And &HC0) = 0 Then
                    ' code extention address received
                    If (chmsb And &H20) Then lasth = chmsb
                Else
                    ' A byte with bit 7 set carries seven low bits under the header's bits 1-4;
                    ' e.g. &H32 then &H96 rebuild &H496, the echo of CON.
                    If (chmsb And &H80) Then
                        ' 2 bytes
                        frame = ((lasth And &H1E) << 6) + (chmsb And &H7F)
                    Else
                        ' 1 byte
                        frame = ((lasth And &H1F) << 6) + (chmsb And &H3F)
                    End If
                End If
            End If
            ' Timer1 is a Windows Forms timer, so its Tick only runs while messages are pumped
            ' here. Without DoEvents, frame_timeout would never become True and the loop would not
            ' end when no reply comes. DoEvents also lets the Break button be clicked during a
            ' transfer, and Stop, which closes the port and ends the wait with no reply.
            My.Application.DoEvents()
        Loop While Not (frame_timeout Or (frame >= 0) Or Not SerialPort1.IsOpen)
        ' The wait ends on a decoded frame, the timer tick, or a closed port, returning -1 on the
        ' last two.
        Timer1.Enabled = False

        ' return the frame
        Return (frame)
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Only read in SendFrame's wait loop, which clears it before each frame.
        frame_timeout = True
    End Sub

End Class
