' Stand-in for the transceiver on the serial line: plays one model of the 無線機 list on the
' serial line's other end (a pty from socat). It holds a dial frequency and a mode and answers the
' program's commands: Icom CI-V, the K-3/TS-790 text commands and the FT1000MP MarkV's five-byte
' commands. A line typed on its console turns the dial (a frequency in Hz) or, as M and a code,
' sets the mode. Each change is printed as "FREQ n" or "MODE n".
' Usage: mono Rig.exe MODEL LINE
Module Rig

    Private Freq As Long = 21023700
    Private ModeCode As Integer = 1
    Private LineIn As IO.FileStream
    Private LineOut As IO.FileStream

    Sub Main(ByVal args As String())
        Dim model As String = args(0)
        Dim console As New Threading.Thread(AddressOf ReadConsole)

        LineIn = New IO.FileStream(args(1), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        LineOut = New IO.FileStream(args(1), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        console.IsBackground = True
        console.Start()
        Select Case model
            Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"
                ServeIcom(model)
            Case "K-3", "TS-790"
                ServeKenwood()
            Case "FT1000MP MarkV"
                ServeYaesu()
        End Select
    End Sub

    Private Sub ReadConsole()
        Dim text As String

        Do
            text = System.Console.ReadLine()
            If text Is Nothing Then
                Exit Sub
            End If
            text = Trim(text)
            If UCase(Strings.Left(text, 1)) = "M" Then
                SetMode(CInt(Mid(text, 2)))
            ElseIf IsNumeric(text) Then
                SetFreq(CLng(text))
            End If
        Loop
    End Sub

    Private Sub SetFreq(ByVal hz As Long)
        Freq = hz
        System.Console.WriteLine("FREQ " & hz)
    End Sub

    Private Sub SetMode(ByVal code As Integer)
        ModeCode = code
        System.Console.WriteLine("MODE " & code)
    End Sub

    Private Function ReadByte() As Byte
        Dim b As Integer = LineIn.ReadByte()

        If b < 0 Then
            End
        End If
        Return CByte(b)
    End Function

    Private Sub Send(ByVal data As Byte())
        LineOut.Write(data, 0, data.Length)
        LineOut.Flush()
    End Sub

    ''' <summary>
    ''' Digits of n as BCD bytes, two a byte, least significant pair first.
    ''' </summary>
    Private Function ToBcd(ByVal n As Long, ByVal count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        Dim i As Integer

        For i = 0 To count - 1
            bytes(i) = CByte((n Mod 10) + ((n \ 10) Mod 10) * 16)
            n \= 100
        Next
        Return bytes
    End Function

    Private Function FromBcd(ByVal bytes As Byte(), ByVal first As Integer, ByVal count As Integer) As Long
        Dim n As Long = 0
        Dim i As Integer

        For i = first + count - 1 To first Step -1
            n = n * 100 + (bytes(i) \ 16) * 10 + (bytes(i) Mod 16)
        Next
        Return n
    End Function

    ''' <summary>
    ''' CI-V: each frame from FE FE to FD is echoed as the bus does, then answered from the rig's
    ''' address to the controller's.
    ''' </summary>
    Private Sub ServeIcom(ByVal model As String)
        Dim address As Byte
        Dim frame As New Collections.Generic.List(Of Byte)
        Dim cmd As Byte()
        Dim reply As New Collections.Generic.List(Of Byte)

        Select Case model
            Case "IC-910"
                address = &H60
            Case "IC-756"
                address = &H50
            Case "IC-756PRO"
                address = &H5C
            Case "IC-756PRO2"
                address = &H64
        End Select
        Do
            frame.Add(ReadByte())
            If frame(0) <> &HFE Then
                frame.Clear()
            ElseIf frame(frame.Count - 1) = &HFD AndAlso frame.Count >= 6 Then
                cmd = frame.ToArray()
                frame.Clear()
                reply.Clear()
                reply.AddRange(cmd)
                reply.AddRange(New Byte() {&HFE, &HFE, cmd(3), address})
                Select Case cmd(4)
                    Case 3
                        reply.Add(3)
                        reply.AddRange(ToBcd(Freq, 5))
                    Case 4
                        reply.AddRange(New Byte() {4, CByte(ModeCode), 1})
                    Case 5
                        SetFreq(FromBcd(cmd, 5, 5))
                        reply.Add(&HFB)
                    Case Else
                        reply.Add(&HFB)
                End Select
                reply.Add(&HFD)
                Send(reply.ToArray())
            End If
        Loop
    End Sub

    ''' <summary>
    ''' K-3 and TS-790: commands end with ";". FA; and MD; are answered; FA with 11 digits sets the
    ''' dial; the rest (DC0;) is taken without an answer.
    ''' </summary>
    Private Sub ServeKenwood()
        Dim cmd As String = ""
        Dim c As Char
        Dim answer As String

        Do
            c = Chr(ReadByte())
            If c <> ";"c Then
                cmd &= c
                Continue Do
            End If
            answer = ""
            If cmd = "FA" Then
                answer = "FA" & Format(Freq, "00000000000") & ";"
            ElseIf cmd = "MD" Then
                answer = "MD" & ModeCode & ";"
            ElseIf Strings.Left(cmd, 2) = "FA" AndAlso Len(cmd) = 13 Then
                SetFreq(CLng(Mid(cmd, 3)))
            End If
            Send(Text.Encoding.ASCII.GetBytes(answer))
            cmd = ""
        Loop
    End Sub

    ''' <summary>
    ''' FT1000MP MarkV: five-byte commands with the opcode in byte 4. &amp;H10 answers 16 bytes with
    ''' the dial in bytes 1 to 4 (a count of 0.625 Hz, most significant first) and the mode in byte
    ''' 7; 10 sets the dial from four BCD bytes in 10 Hz; the rest (&amp;HE) is taken.
    ''' </summary>
    Private Sub ServeYaesu()
        Dim cmd(4) As Byte
        Dim reply(15) As Byte
        Dim count As Long
        Dim i As Integer

        Do
            For i = 0 To 4
                cmd(i) = ReadByte()
            Next
            If cmd(4) = &H10 Then
                count = Freq * 16 \ 10
                For i = 4 To 1 Step -1
                    reply(i) = CByte(count Mod 256)
                    count \= 256
                Next
                reply(7) = CByte(ModeCode)
                Send(reply)
            ElseIf cmd(4) = 10 Then
                SetFreq(FromBcd(cmd, 0, 4) * 10)
            End If
        Loop
    End Sub

End Module
