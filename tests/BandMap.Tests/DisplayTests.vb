''' <summary>
''' The watch data dialog over the rows that the band map stored.
''' </summary>
Public Class DisplayTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts from the rows the constructor
    ''' stores and ends in Dispose.
    ''' </summary>
    Private Form As BandmapForm
    Private Dialog As BMdisplayForm

    ''' <summary>
    ''' Four stored rows, newest first: JA1AAA today, JA1CCC a day ago, JA1BBB two days ago and
    ''' JA1AAA three days ago; all CW but JA1BBB.
    ''' </summary>
    Public Sub New()
        Reset(True)
        ' It is written before Start, so the dialog opens at 500 by 300 and at 60, 70, as asserted
        ' below.
        IO.File.WriteAllLines(DataFolder() & "BandMap.ini", {"[BMdisp]", "Width=500", "Height=300", "Lx=60", "Ly=70"})
        Form = Start()
        ' In minutes ago, 4320 is three days, 2880 is two days and 1440 is one day; on close the
        ' stations are stored with IDs 1 to 4 in this order.
        Note(Form, "JA1AAA", 21010000, 4320)
        Note(Form, "JA1BBB", 7020000, 2880, "SSB")
        Note(Form, "JA1CCC", 21030000, 1440)
        Note(Form, "JA1AAA", 14020000, 10)
        Form.Close()
        Pump(100)
        Form = Start()
        Dialog = New BMdisplayForm
        Dialog.Show()
        Pump(200)
    End Sub

    Private Function Grid() As DataGridView
        Return Dialog.DataGridView1
    End Function

    Private Function Shown(ByVal column As String) As String()
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(column).Value)).ToArray()
    End Function

    ''' <summary>
    ''' CurrentCell is set first, since setting it can move the selection; the filters judge the
    ''' other rows against this current row.
    ''' </summary>
    Private Sub SelectRows(ByVal ParamArray rows As Integer())
        Grid.ClearSelection()
        Grid.CurrentCell = Grid.Rows(rows(0)).Cells("CallSign")
        For Each i As Integer In rows
            Grid.Rows(i).Selected = True
        Next
    End Sub

    <Fact>
    Public Sub ListsStoredRowsNewestFirstAndKeepsItsPlace()
        Assert.Equal({"JA1AAA", "JA1CCC", "JA1BBB", "JA1AAA"}, Shown("CallSign"))
        Assert.Equal({"14.020", "21.030", "7.020", "21.010"}, Shown("curFreq"))
        Assert.Equal("14,020", Shown("Freq")(0))
        Assert.False(Grid.Columns("ID").Visible Or Grid.Columns("Freq").Visible Or Grid.Columns("colorFlag").Visible Or Grid.Columns("readFlag").Visible)
        Assert.Equal(New Size(500, 300), Dialog.Size)
        Assert.Equal(New Point(60, 70), Dialog.Location)
        ' The dialog is moved, then closed through its menu: the new Lx and the unchanged Width
        ' are written back under BMdisp.
        Dialog.Location = New Point(80, 90)
        Dialog.終了ToolStripMenuItem.PerformClick()
        Pump(100)
        Assert.Equal("80", Form.IniFileRead("BMdisp", "Lx", "", Form.iniPass))
        Assert.Equal("500", Form.IniFileRead("BMdisp", "Width", "", Form.iniPass))
    End Sub

    <Fact>
    Public Sub DatePickerSelectsTheRowOfThatDate()
        Dialog.DateTimePicker1.Value = Now.AddDays(-2)
        CallPrivate(Dialog, "DateTimePicker1_CloseUp", Dialog.DateTimePicker1, EventArgs.Empty)
        ' Two days ago is JA1BBB's date, which is the third row.
        Assert.Equal({2}, Grid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index))
        Assert.False(Dialog.DateTimePicker1.Visible)
    End Sub

    <Fact>
    Public Sub SavesHighlightedRowsAsShiftJisCsv()
        Dim path As String = DataFolder() & "saved.csv"
        SelectRows(0, 2)
        ' Kit's dismisser types this path into the save dialog and presses Save.
        SaveAs = path
        Dialog.ハイライトしたデータを保存ToolStripMenuItem.PerformClick()
        Dim lines As String() = IO.File.ReadAllLines(path, Text.Encoding.GetEncoding("Shift-JIS"))
        ' The file holds a header and the two highlighted rows, in grid order.
        Assert.Equal(3, lines.Length)
        Assert.Equal("Date, Time, CallSign, Frequency, Mode, HRST", lines(0))
        Assert.Equal(Format(Now.AddMinutes(-10), "yyyy/MM/dd") & "," & Format(Now.AddMinutes(-10), "HH:mm") & ",JA1AAA,14.020,CW", lines(1))
        Assert.Matches("^[0-9/]{10},[0-9:]{5},JA1BBB,7.020,SSB$", lines(2))
        Assert.Contains("データをファイルに落としました。", Messages)

        ' With Nothing the dismisser cancels the dialog, and the form answers with a message.
        SaveAs = Nothing
        Messages.Clear()
        Dialog.ハイライトしたデータを保存ToolStripMenuItem.PerformClick()
        Assert.StartsWith("保存ファイル名を指定してくれないので、", Messages.Single())
    End Sub

    <Fact>
    Public Sub EachFilterKeepsOnlyTheRowsLikeTheCurrentOne()
        ' Row 0 is JA1AAA on 14.020 in CW today, so the date filter keeps only that row, the call
        ' filter keeps both JA1AAA rows, the frequency filter keeps only that row and the mode
        ' filter keeps the three CW rows.
        Dim filters As New Dictionary(Of ToolStripMenuItem, String()) From {
            {Dialog.年月日ToolStripMenuItem, {"JA1AAA"}},
            {Dialog.コールサインToolStripMenuItem, {"JA1AAA", "JA1AAA"}},
            {Dialog.周波数ToolStripMenuItem, {"JA1AAA"}},
            {Dialog.モードToolStripMenuItem, {"JA1AAA", "JA1CCC", "JA1AAA"}}}
        For Each item In filters
            SelectRows(0)
            item.Key.PerformClick()
            Assert.Equal(item.Value, Shown("CallSign"))
            ' なし lifts the filter and brings all four rows back before the next filter is tried.
            Dialog.なしToolStripMenuItem.PerformClick()
            Assert.Equal(4, Grid.Rows.Count)
        Next
    End Sub

    <Fact>
    Public Sub DeletesExactlyTheHighlightedRowsAfterTheQuestion()
        ' Rows 1 and 3 are JA1CCC (ID 3) and the oldest JA1AAA (ID 1), so IDs 2 and 4 should
        ' remain.
        SelectRows(1, 3)
        Assert.Equal({1, 3}, Grid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index).OrderBy(Function(i) i))
        ' The dismisser answers the delete question with Yes.
        Answer = DialogResult.Yes
        Dialog.ハイライトしたデータを削除ToolStripMenuItem.PerformClick()
        Assert.Equal({2L, 4L}, Rows("SELECT ID FROM BandMapData ORDER BY ID").Rows.Cast(Of DataRow).Select(Function(r) CLng(r("ID"))))
        Assert.Equal({"JA1AAA", "JA1BBB"}, Shown("CallSign"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SaveAs is cleared so that a later test's file dialog is cancelled unless that test sets
        ' its own path; Reset(False) closes the forms and removes the data folder.
        SaveAs = Nothing
        Reset(False)
    End Sub

End Class
