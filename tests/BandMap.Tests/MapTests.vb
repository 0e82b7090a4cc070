''' <summary>
''' The band map's drawing and mouse jobs, with the dial reading put where the rig's reply puts it.
''' </summary>
Public Class MapTests
    Implements IDisposable

    ''' <summary>
    ''' The form under test. xUnit builds a new MapTests for each test, so every test gets a fresh
    ''' form started after Reset(True), and Dispose runs Reset(False) when the test ends.
    ''' </summary>
    Private Form As BandmapForm

    Public Sub New()
        Reset(True)
        Form = Start()
    End Sub

    ''' <summary>
    ''' The dial reads hz on the next Timer1 tick.
    ''' </summary>
    Private Sub Tune(ByVal hz As Integer)
        ' Integer divided by Integer with / gives a Double in VB, so 21023700 Hz is stored as
        ' 21.0237, the MHz value that inFreq holds.
        SetField(Form, "inFreq", hz / 1000000)
        ' Invoking the tick handler directly gives one timer step at once, with no wait for Timer1
        ' to fire.
        CallPrivate(Form, "Timer1_Tick", Form.Timer1, EventArgs.Empty)
        ' The picture is rendered once so that the tests read their fields after a paint has run.
        ' WheelZoomsWithinItsLimits also renders before it checks Gap.
        Shot()
    End Sub

    Private Function Shot() As Bitmap
        ' The caller owns the returned Bitmap. DrawToBitmap renders the picture box as it would be
        ' painted on screen.
        Dim bmp As New Bitmap(Form.PictureBox1.Width, Form.PictureBox1.Height)
        Form.PictureBox1.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
        Return bmp
    End Function

    ''' <summary>
    ''' Pixels of the colour within rows top to bottom of the picture.
    ''' </summary>
    Private Function Count(ByVal bmp As Bitmap, ByVal c As Color, Optional ByVal top As Integer = 0, Optional ByVal bottom As Integer = 9999) As Integer
        Dim n As Integer
        ' The clamp keeps the rows inside the bitmap, so the default bottom of 9999 and a negative
        ' top such as RowOf - 6 are both safe. If top is past bottom, the loop does not run and
        ' the result is 0.
        For y As Integer = Math.Max(top, 0) To Math.Min(bottom, bmp.Height - 1)
            For x As Integer = 0 To bmp.Width - 1
                ' Colours are compared by ToArgb because a pixel from GetPixel is never a named
                ' colour, so comparing it directly with Color.Red would not match.
                If bmp.GetPixel(x, y).ToArgb() = c.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function

    Private Function Calls() As String()
        ' Taking dataCount + 1 entries includes the empty slot after the last station, and a null
        ' call sign becomes "". For example, four stations give five items, the last of them "".
        Return Stations(Form).Take(Field(Form, "dataCount") + 1).Select(Function(s) If(s.CallSign, "")).ToArray()
    End Function

    <Fact>
    Public Sub DrawsTheBandAroundTheDialAndOffBandOutside()
        Note(Form, "JA1AAA", 21025000)
        Tune(21023700)
        ' A dial of 21.0237 MHz gives f = 21.0. The dial of 20.99 MHz below gives f = 0.0, and in
        ' that case the map shows red and no DarkGreen.
        Assert.Equal(21.0F, Field(Form, "f"))
        Dim bmp As Bitmap = Shot()
        Assert.True(Count(bmp, Color.DarkGreen) > 100)
        Assert.True(Count(bmp, Color.YellowGreen) > 10)
        ' The black call text of JA1AAA is looked for within six rows on either side of its row.
        Assert.True(Count(bmp, Color.Black, RowOf(Form, 21025000) - 6, RowOf(Form, 21025000) + 6) > 30)
        Assert.Equal(0, Count(bmp, Color.Red))

        Tune(20990000)
        Assert.Equal(0.0F, Field(Form, "f"))
        bmp = Shot()
        Assert.True(Count(bmp, Color.Red) > 30)
        Assert.Equal(0, Count(bmp, Color.DarkGreen))
    End Sub

    <Fact>
    Public Sub WheelZoomsWithinItsLimits()
        Tune(21023700)
        ' MouseValue starts at 1000 (see StartTests). A delta of +240 makes 1240 and gives Gap 10.
        ' A delta of +20000 overshoots and is held at Gap 31 with MouseValue 3720, and -20000 is
        ' held at Gap 1.
        Assert.Equal(8, Field(Form, "Gap"))
        CallPrivate(Form, "PictureBox1_MouseWheel", Form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 240))
        Shot()
        Assert.Equal(10, Field(Form, "Gap"))
        CallPrivate(Form, "PictureBox1_MouseWheel", Form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 20000))
        Shot()
        Assert.Equal(31, Field(Form, "Gap"))
        Assert.Equal(31 * 120, Field(Form, "MouseValue"))
        CallPrivate(Form, "PictureBox1_MouseWheel", Form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -20000))
        Shot()
        Assert.Equal(1, Field(Form, "Gap"))
    End Sub

    <Fact>
    Public Sub HoverTurnsTheCallRedWithItsFrequencyAndTime()
        Note(Form, "JA1AAA", 21025000)
        Note(Form, "JA1BBB", 21030000)
        Tune(21023700)
        Hover(Form, 120, RowOf(Form, 21025000))
        ' Only the station under the pointer gets colorFlag 1, the hover red. JA1BBB stays at 0.
        Assert.Equal({1, 0}, Stations(Form).Take(2).Select(Function(s) s.colorFlag))
        Assert.True(Count(Shot(), Color.Red, 18, 46) > 30)
        ' At x 40 the pointer is on the same row but not on the call, so the flag clears and no
        ' red is drawn.
        Hover(Form, 40, RowOf(Form, 21025000))
        Assert.Equal(0, Stations(Form)(0).colorFlag)
        Assert.Equal(0, Count(Shot(), Color.Red))

        ' Out of the map and back on an empty spot: no station is left to delete or tune to.
        Hover(Form, 120, RowOf(Form, 21030000))
        ' After the pointer leaves the map, it comes back on a row with no station. Items(0) must
        ' then stay hidden, because nothing is selected to delete or tune to.
        CallPrivate(Form, "PictureBox1_MouseLeave", Form.PictureBox1, EventArgs.Empty)
        Hover(Form, 120, RowOf(Form, 21027000))
        Form.ContextMenuStrip1.Show(Form.PictureBox1, New Point(120, 100))
        Assert.False(Form.ContextMenuStrip1.Items(0).Visible)
        Form.ContextMenuStrip1.Close()
    End Sub

    <Fact>
    Public Sub ContextMenuDeletesTheStationTheBandOrAll()
        Note(Form, "JA1AAA", 21025000)
        Note(Form, "JA7BBB", 7010000)
        Note(Form, "JA1CCC", 21030000)
        Note(Form, "JA7DDD", 7020000)
        Note(Form, "JA1EEE", 21035000)
        Tune(21023700)
        ' Before any hover, no station is selected, so Items(0), the delete-this-station item, is
        ' hidden.
        Form.ContextMenuStrip1.Show(Form.PictureBox1, New Point(120, 100))
        Assert.False(Form.ContextMenuStrip1.Items(0).Visible)
        Form.ContextMenuStrip1.Close()
        Hover(Form, 120, RowOf(Form, 21030000))
        Form.ContextMenuStrip1.Show(Form.PictureBox1, New Point(120, 100))
        Assert.True(Form.ContextMenuStrip1.Items(0).Visible)
        ' This deletes the hovered JA1CCC, and the later stations move up one slot.
        Form.この局を削除ToolStripMenuItem.PerformClick()
        Form.ContextMenuStrip1.Close()
        Assert.Equal({"JA1AAA", "JA7BBB", "JA7DDD", "JA1EEE", ""}, Calls())

        ' The dial is on 21 MHz, so only the 21 MHz stations go and the two 7 MHz ones remain.
        Form.このバンドの局を全て削除ToolStripMenuItem.PerformClick()
        Assert.Equal({"JA7BBB", "JA7DDD", ""}, Calls())

        Form.全ての局を削除ToolStripMenuItem.PerformClick()
        Assert.Equal({""}, Calls())
        ' Deleting all clears the slot itself as well, not only dataCount.
        Assert.Equal("", Stations(Form)(1).CallSign)
    End Sub

    <Fact>
    Public Sub ClipboardFillsTheCallBoxAndDoubleClickCopiesIt()
        Tune(21023700)
        ' With ClipCheckBox checked, the next tick copies the clipboard text into CallTextBox.
        Form.ClipCheckBox.Checked = True
        Clipboard.SetText("JA1CLP")
        Tune(21023700)
        Assert.Equal("JA1CLP", Form.CallTextBox.Text)
        Form.CallTextBox.Text = "JA1DBL"
        ' Double-clicking the call box puts its text on the clipboard.
        CallPrivate(Form, "CallTextBox_MouseDoubleClick", Form.CallTextBox, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
        Assert.Equal("JA1DBL", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub ChangeColorMarksTheCallsOfTheLastHourBrown()
        Note(Form, "JA1AAA", 21025000, 10)
        Note(Form, "JA1AAA", 21030000, 70)
        Note(Form, "JA1BBB", 21035000, 10)
        ' Of the two JA1AAA entries, only the one noted with 10 gets flag 2. The one noted with 70
        ' and the JA1BBB entry stay at 0.
        Form.ChangeColor("JA1AAA")
        Assert.Equal({2, 0, 0}, Stations(Form).Take(3).Select(Function(s) s.colorFlag))
        Tune(21023700)
        Assert.True(Count(Shot(), Color.Brown, RowOf(Form, 21025000) - 6, RowOf(Form, 21025000) + 6) > 20)
    End Sub

    <Fact>
    Public Sub ModeNamesFollowEachRigsTable()
        ' Each row holds a rig name, the raw mode code and the expected name, where "" means the
        ' code has no name. The same code differs by rig: 3 is AM on FT1000MP MarkV but CW on
        ' IC-910.
        Dim cases As String(,) = {{"FT1000MP MarkV", "1", "SSB"}, {"FT1000MP MarkV", "2", "CW"}, {"FT1000MP MarkV", "3", "AM"},
            {"FT1000MP MarkV", "5", "RTTY"}, {"FT1000MP MarkV", "7", ""}, {"IC-910", "3", "CW"}, {"IC-910", "5", "FM"},
            {"K-3", "5", "AM"}, {"K-3", "7", "CW"}, {"TS-790", "9", "DATA"}, {"TS-790", "8", ""}}
        For i As Integer = 0 To cases.GetLength(0) - 1
            SetField(Form, "TrxName", cases(i, 0))
            SetField(Form, "inMode", cases(i, 1))
            ' SelectMod maps TrxName and inMode to Mode.
            CallPrivate(Form, "SelectMod")
            Assert.Equal(cases(i, 2), Field(Form, "Mode"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reset(False)
    End Sub

End Class
