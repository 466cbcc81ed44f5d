' HP-IL frame mnemonics, as MainForm.SendFrame shows them in the HP-IL Scope box.
Public Module ilscope

    ' Frame classes by bits 10-8: data frames (DAB, DSR, END, ESR), then CMD, RDY and IDY.
    Private ReadOnly FrameClass() As String = {"DAB", "DSR", "END", "ESR", "CMD", "RDY", "IDY", "IDY"}

    ''' <summary>
    ''' Returns the mnemonic of an 11-bit frame followed by one space: the name of a known command,
    ''' an addressed or numbered frame with its number, else the frame class with the low byte in hex.
    ''' </summary>
    Public Function ILMnemo(ByVal frame As Integer) As String
        Dim s As String

        Select Case frame
            Case &H408
                s = "GET"
            Case &H414
                s = "DCL"
            Case &H43F
                s = "UNL"
            Case &H45F
                s = "UNT"
            Case &H490
                s = "IFC"
            Case &H492
                s = "REN"
            Case &H493
                s = "NRE"
            Case &H494
                s = "TDIS"
            Case &H496
                s = "CON"
            Case &H497
                s = "COFF"
            Case &H49A
                s = "AAU"
            Case &H540
                s = "ETO"
            Case &H541
                s = "ETE"
            Case &H542
                s = "NRD"
            Case &H560
                s = "SDA"
            Case &H561
                s = "SST"
            Case &H562
                s = "SDI"
            Case &H563
                s = "SAI"
            Case &H420 To &H43E
                s = "LAD " + CStr(frame And &H1F)
            Case &H440 To &H45E
                s = "TAD " + CStr(frame And &H1F)
            Case &H4A0 To &H4BF
                s = "DDL " + CStr(frame And &H1F)
            Case &H4C0 To &H4DF
                s = "DDT " + CStr(frame And &H1F)
            Case &H580 To &H59E
                s = "AAD " + CStr(frame And &H1F)
            Case Else
                s = FrameClass((frame >> 8) And 7) + " " + Right("0" + Hex(frame And &HFF), 2)
        End Select
        Return s + " "
    End Function

End Module
