' Stand-in for the devices this machine lacks: a PIL-Box on a serial port and, on its HP-IL loop,
' one mass storage unit (disc drive) whose medium is a LIF image file, its length / 256 records.
' Usage: PilBox.exe PORT [IMAGE]; without an image the drive holds no disc.
Module PilBox

    ' TDIS, CON and COFF are the box's own and come back unchanged, like every frame the drive passes.
    Const IFC As Integer = &H490
    Const AAU As Integer = &H49A
    Const UNL As Integer = &H43F
    Const UNT As Integer = &H45F
    Const ETO As Integer = &H540
    Const ETE As Integer = &H541
    Const NRD As Integer = &H542
    Const SDA As Integer = &H560
    Const SST As Integer = &H561
    Const SAI As Integer = &H563

    ' drive status: no disc, and a record past the end of the medium
    Const NODISC As Integer = &H14
    Const BADRECORD As Integer = &H18

    Dim medium As IO.FileStream
    Dim records As Integer

    ' loop address, -1 while it has none
    Dim addr As Integer = -1
    Dim talker As Boolean, listener As Boolean
    Dim status As Integer

    ' the record buffer, the next byte that SDA sends, the record that is read next
    Dim buffer(255) As Byte
    Dim bufpos As Integer = 256
    Dim current As Integer

    ' data frames still expected after DDL 4, and the record number they carry
    Dim seekbytes As Integer
    Dim seekrecord As Integer

    ' the ready frame (SST, SAI, SDA) being answered, 0 when not sending; ending once NRD is seen
    Dim sending As Integer
    Dim ending As Boolean

    Sub Main(ByVal args() As String)
        Dim port As New IO.Ports.SerialPort(args(0), 115200)
        Dim lasth As Integer, b As Integer, frame As Integer

        If args.Length > 1 Then
            medium = New IO.FileStream(args(1), IO.FileMode.Open, IO.FileAccess.Read)
            records = medium.Length \ 256
        Else
            status = NODISC
        End If

        port.Open()
        Console.WriteLine("ready")
        Do
            b = port.ReadByte()
            If (b And &HC0) = 0 Then
                ' high byte: frame bits 6-10
                lasth = b
            Else
                If (b And &H80) Then
                    frame = ((lasth And &H1E) << 6) + (b And &H7F)
                Else
                    frame = ((lasth And &H1F) << 6) + (b And &H3F)
                End If

                ' the frame that comes back round the loop, sent with its high byte every time
                frame = Drive(frame)
                lasth = ((frame >> 6) And &H1E) Or &H20
                port.Write(New Byte() {lasth, (frame And &H7F) Or &H80}, 0, 2)
            End If
        Loop
    End Sub

    ' The drive's answer to a frame: what it sends on round the loop.
    Function Drive(ByVal frame As Integer) As Integer
        If frame < &H400 Then
            ' a data frame: the one the drive sent has come back, or a seek byte, or another's
            If sending <> 0 Then Return NextByte()
            If seekbytes > 0 Then
                seekrecord = (seekrecord << 8) + (frame And &HFF)
                seekbytes -= 1
                If seekbytes = 0 Then Seek(seekrecord)
            End If
            Return frame
        End If

        Select Case frame
            Case IFC
                talker = False
                listener = False
                sending = 0
            Case AAU
                addr = -1
            Case &H580 To &H59E
                ' AAD n: take n and pass n+1 on
                If addr < 0 Then
                    addr = frame And &H1F
                    Return frame + 1
                End If
            Case UNL
                listener = False
            Case &H420 To &H43E
                listener = ((frame And &H1F) = addr)
            Case UNT
                talker = False
            Case &H440 To &H45E
                talker = ((frame And &H1F) = addr)
            Case &H4A4
                ' DDL 4: seek the record of the next two data frames
                If listener Then
                    seekbytes = 2
                    seekrecord = 0
                End If
            Case &H4C2
                ' DDT 2: read the current record into the buffer
                If talker Then ReadRecord()
            Case NRD
                ending = True
            Case SST, SAI, SDA
                If talker Then
                    sending = frame
                    ending = False
                    Return NextByte()
                End If
        End Select
        Return frame
    End Function

    ' The next frame of a transfer: a data byte, ETO at its end, ETE when SDA runs past the medium.
    Function NextByte() As Integer
        If sending = SDA And Not ending Then
            If bufpos = 256 AndAlso Not ReadRecord() Then
                sending = 0
                Return ETE
            End If
            bufpos += 1
            Return buffer(bufpos - 1)
        End If

        ' SST and SAI have one byte to send
        If Not ending Then
            ending = True
            If sending = SST Then Return status
            Return &H10
        End If
        sending = 0
        Return ETO
    End Function

    Sub Seek(ByVal n As Integer)
        If OnMedium(n) Then current = n
    End Sub

    ' True when record n is on the medium; else the error (no disc, past the end) goes into the status.
    Function OnMedium(ByVal n As Integer) As Boolean
        If medium Is Nothing Then
            status = NODISC
        ElseIf n >= records Then
            status = BADRECORD
        Else
            status = 0
        End If
        Return status = 0
    End Function

    ' Reads the current record into the buffer and makes the next one current; False, with the
    ' error in the status, without a disc or past the last record.
    Function ReadRecord() As Boolean
        If Not OnMedium(current) Then Return False
        medium.Seek(current * 256, IO.SeekOrigin.Begin)
        medium.Read(buffer, 0, 256)
        current += 1
        bufpos = 0
        Return True
    End Function

End Module
