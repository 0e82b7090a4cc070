' Shows the band-map history stored in the BandMapData table in a read-only grid, newest first.
' Users can jump to a date, filter on the current row's date, call, frequency or mode, export the
' selected rows to CSV, or delete them. Load fills one DataTable that stays bound to the grid
' while the form is open. The filters act on that table's default view, and deletes remove rows
' from both the database and the table, so the grid updates without a reload. The connection
' string and ini path come from BandmapForm, whose Load must have set them before this form is
' created.
Option Explicit On
Imports System.Data.OleDb

Public Class BMdisplayForm

    Private Adapter As New OleDbDataAdapter  ' 接続と検索
    ''' <summary>
    ''' Copied from BandmapForm when this form is constructed, so BandmapForm's Load must already
    ''' have built it.
    ''' </summary>
    Private dataBasePass As String = BandmapForm.dataBasePass

    Private Cn As New System.Data.OleDb.OleDbConnection(dataBasePass) ' データベースとの接続
    Private SQLCm As OleDbCommand = Cn.CreateCommand()
    ''' <summary>
    ''' Built around the first adapter; Load swaps in a new adapter, and this form makes its
    ''' database changes with explicit DELETE commands instead.
    ''' </summary>
    Private Builder As New System.Data.OleDb.OleDbCommandBuilder(Adapter) '更新用SQL作成オブジェクト
    Private Table As New DataTable                              ' 結果保存用テーブル
    ''' <summary>
    ''' Scratch row shared by the handlers below; each one loads the grid row it works on before
    ''' reading that row's bound values through DataBoundItem.
    ''' </summary>
    Private Row As New DataGridViewRow
    Private Picker1Pos As New Point
    ''' <summary>
    ''' The grid is bound to Table, which displays through this same default view, so setting
    ''' RowFilter here changes which rows the grid shows.
    ''' </summary>
    Private View As DataView = Table.DefaultView                ' フィルタリングなど用

    Private Sub 終了ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 終了ToolStripMenuItem.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Size and position go to the BMdisp section before anything is disposed, so the next Load
    ''' reopens the window where it was left.
    ''' </summary>
    Private Sub BMdisplayForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Lp As New Point   ' ini保存用の左上座標

        Lp = Me.Location
        BandmapForm.WritePrivateProfileString("BMdisp", "Width", CStr(Me.Width), BandmapForm.iniPass)   'WriteINI
        BandmapForm.WritePrivateProfileString("BMdisp", "Height", CStr(Me.Height), BandmapForm.iniPass)
        BandmapForm.WritePrivateProfileString("BMdisp", "Lx", CStr(Lp.X), BandmapForm.iniPass)
        BandmapForm.WritePrivateProfileString("BMdisp", "Ly", CStr(Lp.Y), BandmapForm.iniPass)

        Table.Dispose()     ' 作った物をすべて開放
        Adapter.Dispose()
        SQLCm.Dispose()
        Cn.Dispose()
        Me.Dispose()

    End Sub

    Private Sub BMdisplayForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim col As DataGridViewColumn
        Dim tableRow As DataRow
        Dim LP As New Point

        ' Width and Height convert the ini text implicitly, with 222 and 490 used when a key is
        ' missing; the position goes through Val, so non-numeric text gives 0.
        Me.Width = BandmapForm.IniFileRead("BMdisp", "Width", "222", BandmapForm.iniPass)
        Me.Height = BandmapForm.IniFileRead("BMdisp", "Height", "490", BandmapForm.iniPass)
        LP.X = Val(BandmapForm.IniFileRead("BMdisp", "Lx", "50", BandmapForm.iniPass))
        LP.Y = Val(BandmapForm.IniFileRead("BMdisp", "Ly", "50", BandmapForm.iniPass))
        Me.Location = LP

        Table.Clear()
        ' Newest first; the date search in DateTimePicker1_CloseUp walks the grid assuming qsoDate
        ' descends from row 0.
        SQLCm.CommandText = "SELECT * FROM BandMapData " & _
                            "ORDER BY qsoDate DESC, qsoTime DESC"
        Adapter = New OleDbDataAdapter(SQLCm)
        Adapter.Fill(Table)

        DataGridView1.DataSource = Table

        ' These columns stay in Table and are still read through ItemArray; they are only hidden.
        DataGridView1.Columns("ID").Visible = False
        DataGridView1.Columns("Freq").Visible = False
        DataGridView1.Columns("colorFlag").Visible = False
        DataGridView1.Columns("readFlag").Visible = False

        DataGridView1.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView1.Columns("CallSign").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridView1.Columns("qsoDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridView1.Columns("qsoTime").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        DataGridView1.Columns("qsoDate").Width = 100
        DataGridView1.Columns("qsoTime").Width = 70
        DataGridView1.Columns("CallSign").Width = 120
        DataGridView1.Columns("Mode").Width = 50
        DataGridView1.Columns("curFreq").Width = 90
        DataGridView1.Columns("HRST").Width = 50
        DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells

        DataGridView1.RowHeadersVisible = False
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.ReadOnly = True
        ' Sorting is switched off so the grid keeps the descending query order that the date
        ' search depends on.
        For Each col In DataGridView1.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Rewrites the stored numbers for display only: curFreq 21025 (kHz) becomes "21.025", and
        ' Freq 21025000 (Hz) becomes 21025, shown as "21,025". This leaves the rows Modified,
        ' which the AcceptChanges after a delete clears.
        For Each tableRow In Table.Rows
            tableRow.Item("curFreq") = Format(CInt(tableRow.Item("curFreq")) / 1000, "0.000")
            tableRow.Item("Freq") = Format(CInt(CInt(tableRow.Item("Freq")) / 1000), "#,0")
        Next
        DateTimePicker1.Visible = False

    End Sub

    Private Sub 指定年月日に移動ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 指定年月日に移動ToolStripMenuItem.Click
        Picker1Pos = DateTimePicker1.Location   ' 現在の位置。
        ' Location is relative to the form, so the screen cursor position is converted to form
        ' client coordinates to open the picker where the menu was used.
        DateTimePicker1.Location = Me.PointToClient(System.Windows.Forms.Cursor.Position)
        DateTimePicker1.Visible = True

    End Sub

    Private Sub DateTimePicker1_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker1.CloseUp
        Dim gridRow As DataGridViewRow
        Dim cRow As Integer = 0
        Dim dStr As String
        Dim I As Integer

        DateTimePicker1.Visible = False     ' 日付ピッカー消す
        ' The format is set before Text is read so the date comes back as yyyy/MM/dd, the same
        ' zero-padded form stored in qsoDate; that makes the plain string comparison below follow
        ' calendar order.
        DateTimePicker1.CustomFormat = "yyyy/MM/dd"             ' 日付の表示形式を指定
        DateTimePicker1.Format = DateTimePickerFormat.Custom    ' カスタムスタイルを用意
        dStr = DateTimePicker1.Text
        For Each gridRow In DataGridView1.SelectedRows   'データグリッド選択解除
            gridRow.Selected = False
        Next

        For I = 0 To DataGridView1.Rows.Count - 1   '行位置決定は単純なサーチ
            Row = DataGridView1.Rows(I)
            If dStr > Row.DataBoundItem.Row.ItemArray(1).ToString Then
                Exit For
            End If
        Next

        ' Example: rows dated D3, D3, D2, D1 (newest first) with D2 chosen. Row 3 is the first
        ' older row, so I = 3 and row 2, the earliest entry on D2, is selected. A day before D1
        ' leaves I = 4 and selects the last row; a day after D3 stops at I = 0 and selects row 0.
        Select Case I
            Case 1 To DataGridView1.Rows.Count - 1  '行位置決定成功
                ' For targets within the first ten rows the scroll position is left alone; further
                ' down, the row above the target becomes the first one displayed.
                If I > 10 Then
                    ' 行頭に移動。こうすればスクロールしてくれる。
                    DataGridView1.FirstDisplayedScrollingRowIndex = I - 1
                End If
                DataGridView1.Rows(I - 1).Selected = True

            Case Is > DataGridView1.Rows.Count - 1  '指定されたから過去オーバー
                DataGridView1.FirstDisplayedScrollingRowIndex = DataGridView1.Rows.Count - 1
                DataGridView1.Rows(DataGridView1.Rows.Count - 1).Selected = True

            Case 0          '指定されたから未来オーバー
                DataGridView1.FirstDisplayedScrollingRowIndex = 0
                DataGridView1.Rows(0).Selected = True

        End Select
    End Sub

    Private Sub ハイライトしたデータを保存ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ハイライトしたデータを保存ToolStripMenuItem.Click
        Dim dlg As New SaveFileDialog
        Dim sw As System.IO.StreamWriter
        Dim s As String = "" ' 時用バッファ
        Dim t As String = "" ' UTC用バッファ
        Dim fileName As String
        Dim I As Integer

        ' The suggested file name carries today's date as yyyyMMdd.
        s = Format(Now(), "yyyyMMdd")
        dlg.FileName = "BandMap" & s & ".csv"
        If dlg.ShowDialog() = DialogResult.OK Then ' Okボタンが押されたとき
            fileName = dlg.FileName
            ' Any existing file is deleted first because the writer below opens in append mode;
            ' without the delete, the new rows would follow the old contents.
            If System.IO.File.Exists(fileName) Then
                System.IO.File.Delete(fileName)     ' ファイル消し
            End If
        Else
            MsgBox("保存ファイル名を指定してくれないので、" & vbCrLf & _
                   "残念ながら、作業を中止します。", vbOKOnly + vbCritical)
            Exit Sub
        End If

        sw = New System.IO.StreamWriter(fileName, True, _
                    System.Text.Encoding.GetEncoding("Shift-JIS"))

        sw.WriteLine("Date, Time, CallSign, Frequency, Mode, HRST")

        ' The grid holds only the rows that pass the current filter, so only visible selected rows
        ' are written, in grid order. ItemArray indices follow the table's column order: 1 date, 2
        ' time, 3 call, 6 curFreq (in the text formatted by Load), 5 mode.
        For I = 0 To DataGridView1.Rows.Count - 1
            Row = DataGridView1.Rows(I)
            If Row.Selected = True Then
                sw.WriteLine(Row.DataBoundItem.Row.ItemArray(1) & "," & _
                             Row.DataBoundItem.Row.ItemArray(2) & "," & _
                             Row.DataBoundItem.Row.ItemArray(3) & "," & _
                             Row.DataBoundItem.Row.ItemArray(6) & "," & _
                             Row.DataBoundItem.Row.ItemArray(5))
            End If
        Next

        sw.Close()
        sw.Dispose()
        MsgBox("データをファイルに落としました。", vbOKOnly + vbInformation)
    End Sub

    ' 以下すべて行優先フィルター。
    Private Sub なしToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles なしToolStripMenuItem.Click
        ' Nothing clears the filter, so every row of Table shows again.
        View.RowFilter = Nothing    ' フィルターなし

    End Sub

    Private Sub 年月日ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 年月日ToolStripMenuItem.Click
        ' The filter value comes from the row holding the current cell, not from the selection.
        ' LIKE with no wildcard keeps only rows whose qsoDate equals that text.
        Row = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex)

        View.RowFilter = "qsoDate LIKE  '" & Row.DataBoundItem.Row.ItemArray(1) & "' "

    End Sub

    Private Sub コールサインToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles コールサインToolStripMenuItem.Click
        Row = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex)
        ' Same exact-match filter, on the current row's call sign.
        View.RowFilter = "CallSign LIKE  '" & Row.DataBoundItem.Row.ItemArray(3) & "' "

    End Sub

    Private Sub 周波数ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 周波数ToolStripMenuItem.Click
        Row = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex)
        ' Matches against curFreq as rewritten in Load, such as '21.025', so the filter uses the
        ' displayed text rather than the stored kHz value.
        View.RowFilter = "curFreq LIKE  '" & Row.DataBoundItem.Row.ItemArray(6) & "' "

    End Sub

    Private Sub モードToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles モードToolStripMenuItem.Click
        Row = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex)
        ' Same exact-match filter, on the current row's mode text.
        View.RowFilter = "Mode LIKE  '" & Row.DataBoundItem.Row.ItemArray(5) & "' "

    End Sub

    Private Sub ハイライトしたデータを削除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ハイライトしたデータを削除ToolStripMenuItem.Click
        Dim gridRow As New DataGridViewRow
        Dim col As Integer = 0

        ' With an empty table there is no current cell to read, so nothing is done.
        If Table.Rows.Count > 0 Then
            col = DataGridView1.CurrentCell.ColumnIndex

            If MsgBox("ハイライトされているデータを削除します。" & vbCrLf & _
                "削除されたデータを復元する方法はありません。" & vbCrLf & _
                        "削除しますか？", MsgBoxStyle.YesNo + MsgBoxStyle.Critical) = MsgBoxResult.Yes Then

                ' Each selected row is deleted in the database by its hidden ID through a
                ' positional parameter, and the connection is opened and closed for each row.
                For Each gridRow In DataGridView1.SelectedRows
                    If gridRow.IsNewRow = False Then
                        SQLCm.CommandText = "DELETE FROM  BandMapData " & _
                        " WHERE ID = ?"
                        SQLCm.Parameters.Clear()
                        SQLCm.Parameters.AddWithValue("ID", gridRow.DataBoundItem.Row.ItemArray(0))

                        Cn.Open()
                        SQLCm.ExecuteNonQuery()
                        Cn.Close()
                        ' Deleting the bound DataRow takes its grid row away too. Mono's Rows.Remove of a
                        ' bound row removes the wrong one once an earlier removal has shifted the rows.
                        gridRow.DataBoundItem.Row.Delete()     ' 表示上の行削除
                    End If
                Next
                ' Commits the row deletions in Table. It also clears the Modified state
                ' left on the rows by the frequency formatting in Load.
                Table.AcceptChanges()
            End If

        End If

    End Sub

End Class
