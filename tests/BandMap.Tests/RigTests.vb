''' <summary>
''' The band map linked to the rig stand-in over a real serial line, as a user links it.
''' </summary>
Public Class RigTests
    Implements IDisposable

    ''' <summary>
    ''' The serial line is created before Reset and Start, so its port already exists when the form
    ''' tries to open it.
    ''' </summary>
    Private Line As RigLine
    Private Form As BandmapForm

    Private Sub Link(ByVal model As String)
        Line = New RigLine(model)
        Reset(True)
        Form = Start()
        Form.ComComboBox.Text = RigLine.Port
        Form.TRxComboBox.Text = model
        ' Clicking the button with a port and a model chosen links the rig, and the button turns
        ' Salmon.
        Form.TrxButton.PerformClick()
    End Sub

    Private Function Dial() As Double
        Return Field(Form, "inFreq")
    End Function

    ''' <summary>
    ''' Double-clicks the map on the row of kHz.
    ''' </summary>
    Private Sub DoubleClickAt(ByVal kHz As Integer)
        ' Adding half a Gap moves the click below the row that RowOf gives. For example, Gap 8
        ' moves it down 4 pixels.
        Dim y As Integer = RowOf(Form, kHz * 1000) + Field(Form, "Gap") \ 2
        ' The real cursor is placed on the same point as the event's coordinates, so the handler
        ' finds the same row whichever position it reads.
        Cursor.Position = Form.PictureBox1.PointToScreen(New Point(40, y))
        CallPrivate(Form, "PictureBox1_MouseDoubleClick", Form.PictureBox1, New MouseEventArgs(MouseButtons.Left, 2, 40, y, 0))
    End Sub

    <Theory>
    <InlineData("IC-910", "CW")>
    <InlineData("K-3", "CW")>
    <InlineData("FT1000MP MarkV", "AM")>
    Public Sub LinksFollowsTheDialTunesByDoubleClickAndUnlinks(ByVal model As String, ByVal modeThree As String)
        Link(model)
        Assert.Equal(Color.Salmon, Form.TrxButton.BackColor)
        ' 21.0237 MHz in SSB is the dial the rig reports on linking. After M3, the expected mode
        ' name comes from modeThree for each model.
        Assert.True(WaitFor(Function() Dial() = 21.0237 AndAlso Field(Form, "Mode") = "SSB"))
        Line.Type("21030000")
        Line.Type("M3")
        Assert.True(WaitFor(Function() Dial() = 21.03 AndAlso Field(Form, "Mode") = modeThree))

        DoubleClickAt(21032)
        ' The double-click must send the rig a FREQ command with the row's frequency in Hz.
        Assert.True(Line.Heard("FREQ 21032000"))
        Assert.True(WaitFor(Function() Dial() = 21.032))

        ' A second click unlinks: the port closes and the dial reads 0, while f keeps 21.0.
        Form.TrxButton.PerformClick()
        Assert.True(WaitFor(Function() Messages.Contains("無線機との連動を解除します。")))
        Assert.Equal(Color.YellowGreen, Form.TrxButton.BackColor)
        Assert.Equal(0.0, Dial())
        Assert.Equal(21.0F, Field(Form, "f"))
        Assert.False(Form.SerialPort1.IsOpen)
    End Sub

    <Fact>
    Public Sub LinksByItselfWhenPortAndRigWereSaved()
        Line = New RigLine("TS-790")
        Reset(True)
        ' An ini that already names the port and rig makes Start link by itself, with no button
        ' click.
        IO.File.WriteAllLines(DataFolder() & "BandMap.ini", {"[BandMap]", "ComPort=" & RigLine.Port, "TRx=TS-790"})
        Form = Start()
        Assert.Equal(Color.Salmon, Form.TrxButton.BackColor)
        Assert.True(WaitFor(Function() Dial() = 21.0237))
    End Sub

    <Fact>
    Public Sub NoPortOrOneThatFailsToOpenGivesItsMessageAndStaysUnlinked()
        Line = New RigLine("IC-756")
        Reset(True)
        Form = Start()
        ' The line is disposed before linking. Both an empty port and the disposed line's port
        ' then fail with the same message and leave the form unlinked.
        Line.Dispose()
        Form.TRxComboBox.Text = "IC-756"
        For Each port As String In {"", RigLine.Port}
            Messages.Clear()
            Form.ComComboBox.Text = port
            Form.TrxButton.PerformClick()
            Assert.True(WaitFor(Function() Messages.Contains("COMポートへの接続に失敗しました。連動できません。")))
            Assert.False(Form.TrxFlag)
            Assert.True(Form.ComComboBox.Enabled AndAlso Form.TRxComboBox.Enabled)
            Assert.Equal(Color.YellowGreen, Form.TrxButton.BackColor)
        Next
        ' Clearing Line stops Dispose from disposing it a second time.
        Line = Nothing
    End Sub

    <Fact>
    Public Sub ManyErrorsWithoutAnswerDropTheLink()
        Link("IC-756PRO2")
        Assert.True(WaitFor(Function() Dial() = 21.0237))
        ' With the rig process killed, nothing answers. A 1 ms timer runs the failing ticks
        ' quickly, and the test waits up to 40 s for the link to drop.
        Line.Rig.Kill()
        Form.Timer1.Interval = 1
        Assert.True(WaitFor(Function() Not Form.TrxFlag, 40000))
        Assert.Contains("無線機との連動を解除します。", Messages)
    End Sub

    <Fact>
    Public Sub NotesTypedCallWhenDialMovesAndRecallsItNearby()
        Link("IC-910")
        Assert.True(WaitFor(Function() Field(Form, "OldpresentFreq") = 21023700))
        Form.CallTextBox.Text = "JA1ABC"
        ' A move of 100 Hz from 21023700 is not enough to note the typed call.
        Line.Type("21023800")
        Pump(500)
        Assert.Equal(0, Field(Form, "dataCount"))
        Assert.Equal("JA1ABC", Form.CallTextBox.Text)

        ' A move of 1300 Hz notes the call at the old dial: Freq 21023700, curFreq 21023 kHz, SSB
        ' and today's date. The box is then cleared.
        Line.Type("21025000")
        Assert.True(WaitFor(Function() Field(Form, "dataCount") = 1))
        Dim s As BMcallData = Stations(Form)(0)
        Assert.Equal({"JA1ABC", "21023700", "21023", "SSB", Format(Now, "yyyy/MM/dd")}, {s.CallSign, s.Freq, s.curFreq, s.Mode, s.qsoDate})
        Assert.Equal("", Form.CallTextBox.Text)

        ' A dial within 40 Hz of the noted frequency brings the call back into the box.
        Line.Type("21023740")
        Assert.True(WaitFor(Function() Form.CallTextBox.Text = "JA1ABC"))
        Line.Type("21025000")
        Assert.True(WaitFor(Function() Dial() = 21.025))
        ' Moving away again with the recalled call does not add a second entry, so dataCount stays
        ' 1.
        Pump(300)
        Assert.Equal(1, Field(Form, "dataCount"))

        ' Hovering turns the call red; a double-click tunes the rig to it.
        Dim y As Integer = RowOf(Form, 21023700)
        Hover(Form, 120, y)
        Assert.Equal(1, Stations(Form)(0).colorFlag)
        CallPrivate(Form, "PictureBox1_MouseDoubleClick", Form.PictureBox1, New MouseEventArgs(MouseButtons.Left, 2, 120, y, 0))
        Assert.True(Line.Heard("FREQ 21023700"))
        ' Tuning by double-click also clears the station's hover red.
        Assert.Equal(0, Stations(Form)(0).colorFlag)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed first so it releases the port, then Pump lets the close finish before
        ' the line is disposed.
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Close()
        Pump(100)
        If Line IsNot Nothing Then Line.Dispose()
    End Sub

End Class
