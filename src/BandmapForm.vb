' Draws a live band map of stations heard near the transceiver's dial and keeps them in a Jet
' database. Timer1 polls the rig over SerialPort1 into inFreq (MHz) and inMode. The paint handler
' then draws a kHz scale around the dial, shows the stored calls beside it, and files the call
' typed in CallTextBox against the frequency the dial has just left. Spots live in BMdata, packed
' from slot 0 with dataCount as the next free slot. Entries older than 120 minutes, and those left
' at close, are inserted into BandMapData, and rows under an hour old are reloaded at start. Three
' rig families are handled (byte-frame rigs in the first Case, text-command rigs, and the
' 5-byte-block rig), and Startset must run after connecting because later commands reuse the byte
' it sets.
Imports System.IO
Imports System.Data.OleDb

Public Class BandmapForm

    ''' <summary>
    ''' ComPort and TRx are the chosen port and rig name, written to the ini file on close. TrxFlag
    ''' is true while the rig link is up and is flipped by TrxButton.
    ''' </summary>
    Public ComPort As String
    Public TRx As String
    Public TrxFlag As Boolean = False

    Dim VerNum As String = "1.00"

    Public Declare Function timeGetTime Lib "winmm.dll" () As Integer

    ''' <summary>
    ''' 701 slots (0 to 700), filled from slot 0 with no gaps. Every scan stops at the first slot
    ''' whose Freq or curFreq is empty, and removals shift the later entries down one place.
    ''' </summary>
    Dim BMdata(700) As BMcallData
    Dim Adapter As New OleDbDataAdapter()
    ''' <summary>
    ''' Filled in Load; BMdisplayForm reads both when it is created, so that form must be opened
    ''' only after Load has run.
    ''' </summary>
    Public dataBasePass As String = ""
    Public iniPass As String = ""

    Private Cn As OleDbConnection
    Private SQLCm As OleDbCommand
    Private Builder As OleDbCommandBuilder
    Private Table As New DataTable()

    ''' <summary>
    ''' Next primary key for inserts. Load sets it to one past the last ID read, and AddWatchData
    ''' advances it after each insert.
    ''' </summary>
    Dim IDnumber As Integer = 1
    ''' <summary>
    ''' Shared by Load and LoadWatchData: Load points it at the row to restore, then LoadWatchData
    ''' copies from it.
    ''' </summary>
    Private Row As DataRow

    ''' <summary>
    ''' MouseValue accumulates wheel deltas (0 to 10000). Gap is the scale in pixels per kHz, which
    ''' Paint recomputes from MouseValue on every paint.
    ''' </summary>
    Dim MouseValue As Integer = 1
    Dim Gap As Integer = 1

    ''' <summary>
    ''' centerPos is the y pixel where dispFreq (kHz) is drawn. The mouse handlers turn a y back
    ''' into a frequency using the values left by the last paint.
    ''' </summary>
    Dim centerPos As Integer = 0
    Dim dispFreq As Integer = 0
    ''' <summary>
    ''' presentFreq is the dial in Hz. OldpresentFreq is the dial position where the current call
    ''' entry began, and stays 0 until the first in-band paint.
    ''' </summary>
    Dim presentFreq As Integer = 0
    Dim OldpresentFreq As Integer = 0
    Dim RCpos As New Point

    Dim dataCount As Integer = 0
    ''' <summary>
    ''' Index of the station under the mouse, -1 for none. posCallColor keeps that station's
    ''' colorFlag so it can be restored after the red highlight.
    ''' </summary>
    Dim posCall As Integer = -1
    Dim posCallColor As Integer = 0

    Dim fnt As New Font("MS UI Gothic", 9, FontStyle.Bold)
    Dim p As New Pen(Color.Black, 1)
    Dim brs As Brush

    ''' <summary>
    ''' Parallel tables for indexes 1 to 13 (slot 0 unused). nomFreq is the nominal MHz value that f
    ''' is matched against, startFreq the band's lower edge in kHz, and bandFreq its width in kHz.
    ''' Example: f = 21 gives index 7, drawn from 21000 to 21449 kHz.
    ''' </summary>
    Dim nomFreq() As Single = {0, 1.9, 3.5, 7, 10, 14, 18, 21, 24, 28, 50, 144, 430, 1200}
    ' 1.9MHz =<1800=<2000
    Dim startFreq() As Integer = {0, 1800, 3500, 7000, 10100, 14000, 18068, 21000, 24890, 28000, 50000, 144000, 430000, 1200000}
    Dim bandFreq() As Integer = {0, 200, 500, 300, 50, 350, 100, 450, 100, 1700, 4000, 2000, 10000, 140000}
    Dim TrxName As String = ""

    ''' <summary>
    ''' Receive and send buffers for the byte protocols. Txdata(2) keeps the per-rig byte set in
    ''' Startset and is sent again with every later byte-frame command; Txdatas holds the text
    ''' command for the text-command rigs.
    ''' </summary>
    Dim Rxdata(32) As Byte
    Dim Rxdatas As String = ""
    Dim dataReceive As Integer = 0

    Dim Txdata(32) As Byte
    Dim Txdatas As String = ""
    ''' <summary>
    ''' Number of bytes to send; SendDataIcom then enlarges it to the number of bytes to read back.
    ''' </summary>
    Dim dataNumber As Integer = 0

    ''' <summary>
    ''' Failure points added by the send and read routines (1 or 2 per failure); Timer1 checks the
    ''' total every 60 ticks and resets it.
    ''' </summary>
    Dim errCount As Integer = 0

    ''' <summary>
    ''' inFreq is the last dial reading in MHz and inMode the rig's raw mode code as text. The send
    ''' routines write them, and Paint, Timer1 and SelectMod read them.
    ''' </summary>
    Dim inFreq As Double = 0, inMode As String = ""

    Private Sub BandmapForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'データベースの未保存データの処理 

        Dim ii As Integer = 0
        Dim po As Point = Me.Location
        ' Every entry not restored from the database (readFlag 0) is inserted so the spots still
        ' on the map are kept. The scan stops at the first slot with no call sign.
        For ii = 0 To BMdata.Length - 1
            If BMdata(ii).CallSign = Nothing Then
                Exit For
            End If
            If BMdata(ii).readFlag = 0 Then
                AddWatchData(ii)
            End If
        Next

        ' The window, the wheel scale and the port and rig choices are saved under BandMap for the
        ' next Load.
        WritePrivateProfileString("BandMap", "Width", Me.Width, iniPass)
        WritePrivateProfileString("BandMap", "Height", Me.Height, iniPass)
        WritePrivateProfileString("BandMap", "Lx", po.X, iniPass)
        WritePrivateProfileString("BandMap", "Ly", po.Y, iniPass)
        WritePrivateProfileString("BandMap", "GAP", MouseValue, iniPass)
        WritePrivateProfileString("BandMap", "ComPort", ComPort, iniPass)
        WritePrivateProfileString("BandMap", "TRx", TRx, iniPass)

        'データ処理の停止
        Table.Dispose()
        Adapter.Dispose()
        If SQLCm IsNot Nothing Then
            SQLCm.Dispose()
        End If
        If Cn IsNot Nothing Then
            Cn.Dispose()
        End If

    End Sub

    Private Sub BandmapForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim datapass As String ' データベースのパス
        Dim i As Integer, j As Integer
        Dim po As New Point
        Dim Port As String

        i = 0
        j = 0

        ' The data folder lives under the user's Documents folder; if it is missing, the form
        ' closes without opening any connection.
        Dim appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        datapass = appDataPath & "\BELVIZA\BOT BandMap\"

        Me.Text = "BOT Band Map     Ver." & VerNum

        If Not IO.Directory.Exists(datapass) Then
            'フォルダがない場合
            MsgBox("正しくセットアップされていません。" & vbNewLine & "アンイントール後、もう一度セットアップして下さい", MsgBoxStyle.Critical)
            Me.Close()
        Else
            iniPass = datapass & "BandMap.ini"

            ' Jet 4.0 OLE DB connection string. BMdisplayForm receives the same string, and
            ' MakeDBfile appends an engine type to it.
            dataBasePass = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & datapass & "BandMap.mdb"
            Cn = New OleDbConnection(dataBasePass)
            SQLCm = Cn.CreateCommand()
            Builder = New OleDbCommandBuilder(Adapter)

            Me.Width = IniFileRead("BandMap", "Width", "222", iniPass)
            Me.Height = IniFileRead("BandMap", "Height", "490", iniPass)

            po.X = Val(IniFileRead("BandMap", "Lx", "50", iniPass))
            po.Y = Val(IniFileRead("BandMap", "Ly", "50", iniPass))
            Me.Location = po

            'ComPortListを作成する
            ComComboBox.Items.Clear()
            TRxComboBox.Items.Clear()

            'シリアル・ポートの一覧を取得する
            For Each Port In My.Computer.Ports.SerialPortNames
                'シリアル・ポートをリストに追加する
                ComComboBox.Items.Add(Port)
            Next Port

            'リグリストを作成する
            TRxComboBox.Items.Add("IC-910")
            TRxComboBox.Items.Add("K-3")
            TRxComboBox.Items.Add("IC-756")
            TRxComboBox.Items.Add("IC-756PRO2")
            TRxComboBox.Items.Add("TS-790")
            TRxComboBox.Items.Add("FT1000MP MarkV")

            ComComboBox.Text = IniFileRead("BandMap", "ComPort", "", iniPass)
            TRxComboBox.Text = IniFileRead("BandMap", "TRx", "", iniPass)
            TRx = TRxComboBox.Text
            ComPort = ComComboBox.Text

            ' The default scale of 1000 becomes a Gap of 8 pixels per kHz in Paint.
            MouseValue = Val(IniFileRead("BandMap", "GAP", "1000", iniPass))

            ' A missing database file is created empty; otherwise every row is read in ID order.
            If Not IO.File.Exists(datapass & "BandMap.mdb") Then
                MakeDBfile()
            Else
                With Table
                    .Clear()
                End With

                'データを読み出す
                Adapter = New OleDbDataAdapter(SQLCm)
                SQLCm.CommandText = "SELECT * FROM BandMapData ORDER BY ID"
                Adapter.Fill(Table)

                ' Numbering continues from the last row read, which has the highest ID because of
                ' the ORDER BY.
                If Table.Rows.Count > 0 Then
                    Row = Table.Rows(Table.Rows.Count - 1)
                    IDnumber = Row.Item("ID") + 1
                Else
                    IDnumber = 1
                End If

                'データの復元
                For i = 0 To Table.Rows.Count - 1
                    Row = Table.Rows(i)
                    ' qsoDate and qsoTime are joined and parsed as one date-time, and only rows
                    ' logged less than 60 minutes ago go back on the map. LoadWatchData marks them
                    ' readFlag 1, so aging and closing do not insert them again.
                    If DateDiff(DateInterval.Minute, (DateTime.Parse(Row("qsoDate") & " " & Row("qsoTime"))), Now) < 60 Then
                        LoadWatchData()
                    End If
                Next
            End If

            ' Shows the 21 MHz band until the first dial reading arrives.
            f = 21

            ' Reconnects automatically when both a rig and a port were saved; PerformClick runs
            ' TrxButton_Click.
            If TRx <> "" AndAlso ComPort <> "" Then
                TrxButton.PerformClick()
            End If

            ' Focus on the picture box lets wheel events reach PictureBox1_MouseWheel.
            PictureBox1.Select()

        End If

    End Sub

    Private Function AutoRepaint(ByVal picBox As PictureBox) As Graphics

        If picBox.Image Is Nothing Then
            picBox.Image = New Bitmap _
                (picBox.ClientRectangle.Width, picBox.ClientRectangle.Height)
        End If

        Return Graphics.FromImage(picBox.Image)

    End Function

    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick

        ' Clicking gives the picture box focus so the wheel adjusts the scale.
        PictureBox1.Focus()

    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        Dim i As Integer = 0, j As Integer = 0, k As Integer = 0

        Dim startPos As Integer = 0
        Dim sPos As Single = 0.0
        Dim m As Integer = 0
        Dim tenth As Integer

        Dim flag As Boolean = False

        ' Statics keep their values between paints. bsfreq and bScope keep the last band so the
        ' OFF BAND branch can still place its arrow. bPushed marks that CallTextBox was filled
        ' from an existing entry, and lastBfreq is the kHz dial where the current entry started.
        Static bsfreq As Integer = 0
        Static bScope As Integer = 0
        Static bGap As Integer = 0
        Static rxFreq As Integer = 0
        Static bfreq As Integer = 0
        Static lastBfreq As Integer = 0
        Static bPushed As Boolean = False

        ' lastPos (83% of the height) is the lowest y used; 12% of the height is the top limit,
        ' leaving room for the clock and the highlighted station's details.
        Dim lastPos As Integer = PictureBox1.Height * 0.83

        e.Graphics.DrawString(Format(Now, "yyyy/MM/dd  HH:mm:ss"), fnt, Brushes.Black, 70, 5)

        ' Example: inFreq 21.0257 gives presentFreq 21025700 Hz, bfreq 21025 kHz and rxFreq 21025,
        ' the kHz value rounded down to a multiple of 5.
        presentFreq = Math.Floor(inFreq * 1000000)
        rxFreq = Math.Floor(presentFreq / 1000 / 5) * 5
        bfreq = Math.Floor(presentFreq / 1000)

        ' Finds the band index for f. The loop ends with i = 14 when nothing matches, which
        ' happens when Timer1 left f at 0 because the dial is outside every band.
        For i = 1 To 13
            If f = nomFreq(i) Then
                Exit For
            End If
        Next i

        If i < 14 Then

            bsfreq = startFreq(i)
            bScope = bandFreq(i)

            ' Draws only when the dial's kHz lies inside the matched band; otherwise only the
            ' clock appears.
            If bsfreq <= bfreq AndAlso bfreq < bsfreq + bScope Then
                '現在周波数からカーソルの位置を求める
                If MouseValue > 120 Then
                    ' Gap is MouseValue / 120, so a standard wheel notch of 120 changes the scale
                    ' by one pixel per kHz. It is capped at 31 and kept at least large enough to
                    ' spread the band over 70% of the height, with MouseValue rewritten whenever
                    ' Gap is clamped. Example: MouseValue 1000 gives Gap 8.
                    Gap = Int(MouseValue / 120)
                    If Gap > 31 Then
                        Gap = 31
                        MouseValue = Gap * 120
                    End If
                    If Gap < PictureBox1.Height * 0.7 / bScope Then
                        Gap = PictureBox1.Height * 0.7 / bScope
                        MouseValue = Gap * 120
                    End If
                Else
                    ' At or below 120, the scale is set so the whole band fits in 70% of the
                    ' height. Assigning to the Integer Gap rounds, so a wide band can give 0,
                    ' which is caught below.
                    Gap = (PictureBox1.Height * 0.7) / bScope
                    MouseValue = Gap * 120
                End If

                If Gap = 0 Then
                    Gap = 1
                    MouseValue = Gap * 120
                End If

                If dispFreq > bsfreq + bScope Then
                    dispFreq = bsfreq + bScope
                End If

                ' Places the scale. If fewer than half a picture height (in kHz) separate rxFreq
                ' from the band start, the start is pinned at the top limit; if the band end is
                ' that close, the end is pinned at lastPos; otherwise the dial's kHz sits at 40%
                ' of the height. Example: height 400, Gap 8, rxFreq 21010: 21010 - 25 < 21000, so
                ' 21000 is drawn at y 48.
                If rxFreq - (PictureBox1.Height / 2) / Gap < bsfreq Then
                    'FT1000MP用 Frequencyレジスタの数値が実周波数より小さいとき
                    dispFreq = bsfreq
                    centerPos = PictureBox1.Height * 0.12
                ElseIf rxFreq + (PictureBox1.Height / 2) / Gap > bsfreq + bScope Then
                    'FT1000MP用 Frequencyレジスタの数値が実周波数より大きいとき
                    dispFreq = bsfreq + bScope
                    centerPos = lastPos
                Else
                    dispFreq = bfreq
                    centerPos = PictureBox1.Height * 0.4
                End If

                ' A dial move of more than 125 Hz closes the current entry, and the typed call is
                ' filed against OldpresentFreq, the frequency just left. Unless clipboard mode is
                ' on, the form comes forward with the cursor in CallTextBox, ready for the next
                ' call.
                If OldpresentFreq <> 0 AndAlso Math.Abs(presentFreq - OldpresentFreq) > 125 Then
                    'マウスのカーソルを移動する
                    If ClipCheckBox.Checked = False Then
                        Activate()
                        Me.BringToFront()
                        CallTextBox.Focus()
                    End If
                    ' Calls of 15 or more characters are ignored, matching the 15-character
                    ' CallSign column. Entries within 125 Hz of the old dial are renamed; if none
                    ' exists, a new entry is appended, unless bPushed shows the text came from an
                    ' existing entry.
                    If CallTextBox.Text <> "" AndAlso Len(Trim(CallTextBox.Text)) < 15 Then
                        j = 0
                        Do
                            If BMdata(j).Freq = "" Then
                                Exit Do
                            ElseIf Math.Abs(OldpresentFreq - CInt(BMdata(j).Freq)) <= 125 Then
                                flag = True
                                If CallTextBox.Text <> BMdata(j).CallSign Then
                                    BMdata(j).CallSign = Trim(CallTextBox.Text)
                                End If
                            End If
                            j += 1
                        Loop Until j > 700

                        If flag = False AndAlso bPushed = False Then
                            BMdata(dataCount).CallSign = Trim(CallTextBox.Text)
                            BMdata(dataCount).qsoDate = Format(Now, "yyyy/MM/dd")
                            BMdata(dataCount).qsoTime = Format(Now, "HH:mm")
                            ' Freq is kept in Hz and curFreq in kHz: a call filed at 21025700 Hz
                            ' gets Freq 21025700 and curFreq 21025. Mode is whatever SelectMod
                            ' last set.
                            BMdata(dataCount).Freq = OldpresentFreq
                            BMdata(dataCount).curFreq = lastBfreq
                            BMdata(dataCount).Mode = Mode
                            BMdata(dataCount).HRST = ""

                            dataCount += 1
                            ' After slot 700 is used, the next new entry goes to slot 0.
                            If dataCount > 700 Then
                                dataCount = 0
                            End If
                        Else
                            flag = False
                        End If

                    End If

                    ' Starts over at the new dial position: the box is cleared, the new starting
                    ' frequency is recorded, and any mouse highlight is dropped with its saved
                    ' colour restored.
                    bPushed = False
                    CallTextBox.Text = ""
                    OldpresentFreq = presentFreq
                    bGap = rxFreq
                    lastBfreq = bfreq

                    If posCall > -1 Then
                        BMdata(posCall).colorFlag = posCallColor
                        posCall = -1
                    End If

                ElseIf OldpresentFreq = 0 Then
                    ' On the first in-band reading after start or disconnect, only the baseline is
                    ' set and nothing is filed.
                    CallTextBox.Text = ""
                    OldpresentFreq = presentFreq
                    bGap = rxFreq
                    lastBfreq = bfreq
                    If posCall > -1 Then
                        BMdata(posCall).colorFlag = posCallColor
                        posCall = -1
                    End If
                End If

                'Data Receive DataBase

                k = 0
                Do
                    If BMdata(k).Freq = "" Then
                        Exit Do
                    End If

                    ' An entry older than 120 minutes is stored unless it was restored from the
                    ' database (readFlag 1), then removed by shifting the rest down. Slot k then
                    ' holds the next entry, which is checked against the dial on this pass but aged
                    ' only on a later paint.
                    If DateDiff(DateInterval.Minute, (DateTime.Parse(BMdata(k).qsoDate & " " & BMdata(k).qsoTime)), Now) > 120 Then
                        'データベースに登録
                        If BMdata(k).readFlag = 0 Then
                            AddWatchData(k)
                        End If
                        dataCount -= 1

                        For m = k To dataCount
                            BMdata(m) = BMdata(m + 1)
                        Next

                        BMdata(dataCount).Clear()
                    End If

                    If BMdata(k).Freq = "" Then
                        Exit Do
                    End If

                    ' A stored entry within 50 Hz of the dial fills CallTextBox and sets bPushed,
                    ' so tuning away later renames that entry instead of appending a copy. Only
                    ' the first such entry is used.
                    If Math.Abs(presentFreq - CInt(BMdata(k).Freq)) < 50 AndAlso bPushed = False Then
                        CallTextBox.Text = BMdata(k).CallSign
                        bPushed = True
                        Exit Do
                    End If
                    k += 1
                Loop Until k > 700

                'Itemの書き込み
                For i = 0 To bScope
                    ' Upward pass: i counts kHz below dispFreq, each drawn i*Gap pixels higher,
                    ' and stops at the band start or the top limit. startPos records how far the
                    ' pass got and bounds the downward pass.
                    If dispFreq - i >= bsfreq Then
                        If centerPos - (i - 1) * Gap < PictureBox1.Height * 0.12 Then
                            Exit For
                        Else
                            startPos = i 'リモートコントロール用

                            m = 0
                            Do
                                If BMdata(m).Freq = "" Then
                                    Exit Do
                                End If

                                ' Each entry is compared with the ten 100 Hz steps below this kHz
                                ' mark, and one within 125 Hz is placed by its offset in whole 100
                                ' Hz. Example: mark 21010 with Freq 21009700 gives sPos -0.3, so
                                ' the call is drawn 0.3 Gap above the mark.
                                For k = 0 To 9
                                    If Math.Abs(((dispFreq - i) - (k / 10)) * 1000 - CInt(BMdata(m).Freq)) < 125 Then
                                        ' colorFlag 1 is the mouse highlight, drawn red with its
                                        ' frequency and time printed near the top. A flag of 2,
                                        ' set by ChangeColor, draws brown; any other value draws
                                        ' black.
                                        If BMdata(m).colorFlag = 1 Then
                                            brs = Brushes.Red
                                            e.Graphics.DrawString(Format(CInt(BMdata(m).Freq), "#,0."), fnt, brs, 100, 20)
                                            e.Graphics.DrawString(BMdata(m).qsoTime, fnt, brs, 100, 32)
                                        ElseIf BMdata(m).colorFlag = 2 Then
                                            brs = Brushes.Brown
                                        Else
                                            brs = Brushes.Black
                                        End If
                                        sPos = Math.Floor((CInt(BMdata(m).Freq) - ((dispFreq - i) * 1000)) / 100) / 10
                                        If centerPos - ((i - sPos) * Gap) - 5 > PictureBox1.Height * 0.12 Then
                                            e.Graphics.DrawString(BMdata(m).CallSign, fnt, brs, 90, centerPos - ((i - sPos) * Gap) - 5)
                                            e.Graphics.DrawLine(p, 75, centerPos - ((i - sPos) * Gap), 90, centerPos - ((i - sPos) * Gap))
                                        End If
                                    End If
                                Next
                                m += 1
                            Loop Until m > 700

                            ' The dial marker is a thick arrow-capped stroke placed within its kHz
                            ' to the nearest lower 100 Hz.
                            If dispFreq - i = bfreq Then
                                p = New Pen(Color.YellowGreen, 7)
                                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                                sPos = Math.Floor((presentFreq - ((dispFreq - i) * 1000)) / 100) / 10
                                e.Graphics.DrawLine(p, 70, centerPos - ((i - sPos) * Gap), 75, centerPos - ((i - sPos) * Gap))
                                p = New Pen(Color.Black, 1)
                            End If

                            ' Every 5 kHz gets a number and a longer tick, and the band start and
                            ' end get a longer one still. The x offset right-aligns the numbers: a
                            ' 5-digit dispFreq puts them at x 22, a 6-digit one at x 17.
                            If (dispFreq - i) Mod 5 = 0 Then
                                e.Graphics.DrawString(dispFreq - i, fnt, Brushes.DarkGreen, 17 + ((6 - Len(CStr(dispFreq))) * 5), centerPos - (i * Gap) - 7)
                                If dispFreq - i = bsfreq OrElse dispFreq - i = bsfreq + bScope Then
                                    e.Graphics.DrawLine(p, 62, centerPos - (i * Gap), 88, centerPos - (i * Gap))
                                Else
                                    e.Graphics.DrawLine(p, 62, centerPos - (i * Gap), 75, centerPos - (i * Gap))
                                End If
                            Else
                                e.Graphics.DrawLine(p, 70, centerPos - (i * Gap), 75, centerPos - (i * Gap))
                            End If

                            ' Extends the vertical axis at x 75 from centerPos up to the next
                            ' mark, except at the band start.
                            If centerPos - (i * Gap) > PictureBox1.Height * 0.12 Then
                                If Not dispFreq - i = bsfreq Then
                                    e.Graphics.DrawLine(p, 75, centerPos, 75, centerPos - ((i + 1) * Gap))
                                End If
                            End If

                        End If
                    Else
                        Exit For
                    End If
                Next i

                ' Downward pass, mirroring the upward one. j counts kHz above dispFreq, each drawn
                ' j*Gap lower, until the band end or lastPos, and entries are checked against the
                ' ten 100 Hz steps above each mark.
                For j = 0 To bScope - startPos
                    If dispFreq + j <= bsfreq + bScope Then
                        If centerPos + (j * Gap) > lastPos Then
                            Exit For
                        Else
                            k = 0
                            Do
                                If BMdata(k).Freq = "" Then
                                    Exit Do
                                End If

                                For tenth = 0 To 9
                                    If Math.Abs(((dispFreq + j) + (tenth / 10)) * 1000 - CInt(BMdata(k).Freq)) < 125 Then
                                        If BMdata(k).colorFlag = 1 Then
                                            brs = Brushes.Red
                                            e.Graphics.DrawString(Format(CInt(BMdata(k).Freq), "#,0."), fnt, brs, 100, 20)
                                            e.Graphics.DrawString(BMdata(k).qsoTime, fnt, brs, 100, 32)
                                        ElseIf BMdata(k).colorFlag = 2 Then
                                            brs = Brushes.Brown
                                        Else
                                            brs = Brushes.Black
                                        End If
                                        sPos = Math.Floor((CInt(BMdata(k).Freq) - ((dispFreq + j) * 1000)) / 100) / 10
                                        If centerPos + ((j + 1 + sPos) * Gap) - 5 < lastPos Then
                                            e.Graphics.DrawString(BMdata(k).CallSign, fnt, brs, 90, centerPos + ((j + sPos) * Gap) - 5)
                                            e.Graphics.DrawLine(p, 75, centerPos + ((j + sPos) * Gap), 90, centerPos + ((j + sPos) * Gap))
                                        End If
                                    End If
                                Next
                                k += 1
                            Loop Until k > 700

                            If dispFreq + j = bfreq Then
                                sPos = Math.Floor((presentFreq - ((dispFreq + j) * 1000)) / 100) / 10
                                p = New Pen(Color.YellowGreen, 7)
                                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                                e.Graphics.DrawLine(p, 70, centerPos + ((j + sPos) * Gap), 75, centerPos + ((j + sPos) * Gap))
                                p = New Pen(Color.Black, 1)
                            End If

                            If (dispFreq + j) Mod 5 = 0 Then
                                e.Graphics.DrawString(dispFreq + j, fnt, Brushes.DarkGreen, 17 + ((6 - Len(CStr(dispFreq))) * 5), centerPos + (j * Gap) - 7)
                                If dispFreq + j = bsfreq Then
                                    e.Graphics.DrawLine(p, 62, centerPos - (j * Gap), 88, centerPos - (j * Gap))
                                Else
                                    e.Graphics.DrawLine(p, 62, centerPos + (j * Gap), 75, centerPos + (j * Gap))
                                End If
                            Else
                                e.Graphics.DrawLine(p, 70, centerPos + (j * Gap), 75, centerPos + (j * Gap))
                            End If

                            If centerPos + ((j + 1) * Gap) <= lastPos Then
                                e.Graphics.DrawLine(p, 75, centerPos, 75, centerPos + ((j + 1) * Gap))
                            End If

                        End If
                    End If
                Next

            End If

        Else

            ' Off-band branch. It uses the bsfreq, bScope, dispFreq and centerPos left by the last
            ' in-band paint to draw the arrow and an OFF BAND label at the band edge the dial has
            ' passed.
            If bfreq < bsfreq Then
                p = New Pen(Color.YellowGreen, 7)
                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                e.Graphics.DrawLine(p, 70, centerPos - ((dispFreq - bsfreq) * Gap), 75, centerPos - ((dispFreq - bsfreq) * Gap))
                e.Graphics.DrawString("OFF BAND", fnt, Brushes.Red, 80, centerPos - ((dispFreq - bsfreq) * Gap) + 15)
                p = New Pen(Color.Black, 1)
            End If

            If bfreq >= bsfreq + bScope Then
                p = New Pen(Color.YellowGreen, 7)
                p.EndCap = Drawing2D.LineCap.ArrowAnchor
                e.Graphics.DrawLine(p, 70, centerPos - ((bScope - (dispFreq - bsfreq)) * Gap), 75, centerPos - ((bScope - (dispFreq - bsfreq)) * Gap))
                e.Graphics.DrawString("OFF BAND", fnt, Brushes.Red, 80, centerPos - ((bScope - (dispFreq - bsfreq)) * Gap) - 30)
                p = New Pen(Color.Black, 1)
            End If

        End If

    End Sub

    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel

        ' One notch adds or subtracts 120; the clamped value becomes the new Gap on the repaint.
        MouseValue = MouseValue + e.Delta
        If MouseValue > 10000 Then
            MouseValue = 10000
        ElseIf MouseValue < 0 Then
            MouseValue = 0
        End If

        PictureBox1.Invalidate()

    End Sub

    Private Sub PictureBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDoubleClick

        Dim mousePos As New Point

        ' A highlighted station tunes the rig to its stored Hz. Otherwise the click's height is
        ' converted to whole kHz from dispFreq. Example: centerPos 160, Gap 8, click at y 200
        ' tunes to dispFreq + 5 kHz; a click exactly at centerPos does nothing.
        mousePos = PictureBox1.PointToClient(Cursor.Position)

        'Band Map上の局を指定してTRxの周波数を移動
        If posCall > -1 Then
            BMdata(posCall).colorFlag = posCallColor
            GoToFreq(BMdata(posCall).Freq)
            posCall = -1
        Else
            If mousePos.Y > centerPos Then
                'GZO、FT1000MPの100Hzまでの仕様
                GoToFreq((dispFreq + Math.Floor((mousePos.Y - centerPos) / Gap)) * 1000)
            ElseIf mousePos.Y < centerPos Then
                GoToFreq((dispFreq - Math.Floor((centerPos - mousePos.Y) / Gap)) * 1000)
            Else
                '何もしない
            End If
        End If

    End Sub

    ''' <summary>
    ''' On a right click, the cursor position is stored in RCpos; MouseMove also overwrites RCpos on
    ''' every move.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        '右クリックされた時、座標を取得する
        If (Control.MouseButtons And MouseButtons.Right) = MouseButtons.Right Then
            'マウスのスクリーン座標を取得する
            RCpos = PictureBox1.PointToClient(Cursor.Position)
        End If
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        Static i As Integer = 0
        Static j As Integer = 0

        Activate()

        ' Restores the previous highlight's colour only while it is still red; MouseLeave may
        ' have restored it already. The station under the cursor is found again below.
        If posCall > -1 Then
            If BMdata(posCall).colorFlag = 1 Then
                BMdata(posCall).colorFlag = posCallColor
            End If
            posCall = -1
        End If

        'DisplayRigのカーソルがタッチしている局に色を付ける
        RCpos = PictureBox1.PointToClient(Cursor.Position)

        ' Hit-testing happens only in the column where calls are drawn, from x 90 to 30 pixels
        ' short of the right edge. The frequency under the cursor is rebuilt from centerPos,
        ' dispFreq and Gap, and an entry within 125 Hz turns red, with its colour saved in
        ' posCallColor. When several match, the last one scanned keeps the highlight.
        If RCpos.X > 90 AndAlso RCpos.X < PictureBox1.Width - 30 Then

            For i = 0 To 700
                If BMdata(i).curFreq = "" Then
                    Exit For
                End If
                If RCpos.Y > centerPos Then
                    If Math.Abs(((dispFreq + ((RCpos.Y - centerPos) / Gap)) * 1000) - BMdata(i).Freq) < 125 Then
                        posCallColor = BMdata(i).colorFlag
                        BMdata(i).colorFlag = 1
                        posCall = i
                    End If
                ElseIf RCpos.Y < centerPos Then
                    If Math.Abs(((dispFreq - ((centerPos - RCpos.Y) / Gap)) * 1000) - BMdata(i).Freq) < 125 Then
                        posCallColor = BMdata(i).colorFlag
                        BMdata(i).colorFlag = 1
                        posCall = i
                    End If
                End If
            Next

        Else

            ' Outside that column the colour is restored, but posCall keeps the index.
            If posCall > -1 Then
                BMdata(posCall).colorFlag = posCallColor
            End If

        End If

    End Sub

    Private Sub CallTextBox_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CallTextBox.MouseDoubleClick

        If CallTextBox.Text <> "" Then
            Clipboard.SetText(CallTextBox.Text)
        End If

    End Sub

    Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave

        If posCall > -1 Then
            BMdata(posCall).colorFlag = posCallColor
        End If

    End Sub

    Private Sub この局を削除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles この局を削除ToolStripMenuItem.Click

        Dim i As Integer

        ' The highlighted entry is removed by shifting every later entry down a slot and clearing
        ' the slot freed at the end.
        If posCall > -1 Then

            dataCount -= 1

            For i = posCall To dataCount
                BMdata(i) = BMdata(i + 1)
            Next

            BMdata(dataCount).Clear()
            posCall = -1

        End If

        CallTextBox.Focus()

    End Sub

    ''' <summary>
    ''' Removes entries whose curFreq is in the same band as dispFreq, found as the first band start
    ''' in startFreq above each: 28010 and 29600 both give 50000.
    ''' </summary>
    Private Sub このバンドの局を全て削除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles このバンドの局を全て削除ToolStripMenuItem.Click

        Dim i As Integer = 0, j As Integer = 0

        ' After a removal, i is stepped back so the entry shifted into slot i is checked as well.
        Do
            If BMdata(i).curFreq = "" Then
                Exit Do
            ElseIf Array.FindIndex(startFreq, Function(s) s > dispFreq) = Array.FindIndex(startFreq, Function(s) s > CInt(BMdata(i).curFreq)) Then
                BMdata(i).Clear()
                dataCount -= 1
                For j = i To dataCount
                    BMdata(j) = BMdata(j + 1)
                Next
                BMdata(dataCount).Clear()
                i -= 1
            End If
            i += 1
        Loop Until i > 700

        posCall = -1
        CallTextBox.Focus()

    End Sub

    Private Sub 全ての局を削除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 全ての局を削除ToolStripMenuItem.Click

        Dim i As Integer = 0

        ' Clears from slot 0 up to the first empty slot, then restarts filling at slot 0.
        Do
            If BMdata(i).curFreq = "" Then
                Exit Do
            Else
                BMdata(i).Clear()
                i += 1
            End If
        Loop Until i > 700

        dataCount = 0
        posCall = -1
        CallTextBox.Focus()

    End Sub

    Private Sub 過去データの表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 過去データの表示ToolStripMenuItem.Click

        ' Modal, so the history view is closed before the band map takes input again.
        BMdisplayForm.ShowDialog()

    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

        ' The first menu item shows only while posCall holds a highlighted entry.
        If posCall > -1 Then
            ContextMenuStrip1.Items(0).Visible = True
        Else
            ContextMenuStrip1.Items(0).Visible = False
        End If

    End Sub

    Private Function MakeDBfile() As Integer

        ' Engine type 5 makes ADOX create a Jet 4 format file from the same connection string used
        ' everywhere else.
        Dim connect As String = dataBasePass & "; Jet OLEDB:Engine Type= 5"
        Dim Catalog As New ADOX.Catalog

        ' データベースの作成
        Catalog.Create(connect)
        Catalog = Nothing

        ' テーブルの作成
        Catalog = New ADOX.Catalog
        Catalog.let_ActiveConnection(connect)
        Dim Table As New ADOX.Table
        Table.Name = "BandMapData" 'テーブル名
        Table.ParentCatalog = Catalog

        ' フィールドの追加
        Table.Columns.Append("ID", ADOX.DataTypeEnum.adInteger)
        ' The column order is what AddWatchData's ten positional values and BMdisplayForm's
        ' ItemArray indices both rely on. The 15-character CallSign width matches the length check
        ' in Paint.
        Table.Columns.Append("qsoDate", ADOX.DataTypeEnum.adVarWChar, 12)
        Table.Columns.Append("qsoTime", ADOX.DataTypeEnum.adVarWChar, 6)
        Table.Columns.Append("CallSign", ADOX.DataTypeEnum.adVarWChar, 15)  'size指定で文字数指定
        Table.Columns.Append("Freq", ADOX.DataTypeEnum.adVarWChar, 11)
        Table.Columns.Append("Mode", ADOX.DataTypeEnum.adVarWChar, 5)
        Table.Columns.Append("curFreq", ADOX.DataTypeEnum.adVarWChar, 8)
        Table.Columns.Append("HRST", ADOX.DataTypeEnum.adVarWChar, 4)
        Table.Columns.Append("colorFlag", ADOX.DataTypeEnum.adInteger)
        Table.Columns.Append("readFlag", ADOX.DataTypeEnum.adInteger)

        Catalog.Tables.Append(Table)
        Catalog = Nothing

    End Function

    Private Function AddWatchData(ByVal i As Integer) As Integer

        Dim strSQL As String = ""

        ' The inserted row carries readFlag 0.
        BMdata(i).readFlag = 0

        strSQL = "INSERT INTO BandMapData VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

        SQLCm.CommandText = strSQL
        SQLCm.Parameters.Clear()
        ' The parameters are positional, so they must be added in column order. Nothing strings
        ' are sent as "" through If().
        SQLCm.Parameters.AddWithValue("ID", IDnumber)
        SQLCm.Parameters.AddWithValue("qsoDate", If(BMdata(i).qsoDate, ""))
        SQLCm.Parameters.AddWithValue("qsoTime", If(BMdata(i).qsoTime, ""))
        SQLCm.Parameters.AddWithValue("CallSign", If(BMdata(i).CallSign, ""))
        SQLCm.Parameters.AddWithValue("Freq", If(BMdata(i).Freq, ""))
        SQLCm.Parameters.AddWithValue("Mode", If(BMdata(i).Mode, ""))
        SQLCm.Parameters.AddWithValue("curFreq", If(BMdata(i).curFreq, ""))
        SQLCm.Parameters.AddWithValue("HRST", If(BMdata(i).HRST, ""))
        SQLCm.Parameters.AddWithValue("colorFlag", BMdata(i).colorFlag)
        SQLCm.Parameters.AddWithValue("readFlag", BMdata(i).readFlag)

        ' The connection is opened just for this insert and closed again.
        Cn.Open()
        SQLCm.ExecuteNonQuery()
        Cn.Close()
        SQLCm.Parameters.Clear()

        ' Advanced only after the insert returns, so the next row gets the next key.
        IDnumber += 1

    End Function

    ''' <summary>
    ''' Copies the shared Row into slot dataCount, so Load must set Row first.
    ''' </summary>
    Private Function LoadWatchData() As Integer

        BMdata(dataCount).CallSign = Row("CallSign")
        BMdata(dataCount).qsoDate = Row("qsoDate")
        BMdata(dataCount).qsoTime = Row("qsoTime")
        BMdata(dataCount).Freq = Row("Freq")
        BMdata(dataCount).Mode = Row("Mode")
        BMdata(dataCount).curFreq = Row("curFreq")
        BMdata(dataCount).HRST = Row("HRST")
        BMdata(dataCount).colorFlag = Row("colorFlag")
        ' readFlag 1 marks the entry as already stored, so neither aging nor closing inserts it
        ' again.
        BMdata(dataCount).readFlag = 1

        dataCount += 1

    End Function

    Public Function ChangeColor(ByVal checkCall As String) As Integer

        Dim j As Integer = 0

        ' Sets colorFlag 2 (drawn brown) on every entry from the last 60 minutes whose call
        ' matches checkCall exactly, scanning up to the first empty slot.
        Do
            If BMdata(j).Freq = "" Then
                Exit Do
            ElseIf DateDiff(DateInterval.Minute, (DateTime.Parse(BMdata(j).qsoDate & " " & BMdata(j).qsoTime)), Now) < 60 Then
                If BMdata(j).CallSign = checkCall Then
                    BMdata(j).colorFlag = 2
                End If
            End If
            j += 1
        Loop Until j > 700

    End Function

    Public Function IniFileRead(ByVal SecName As String, ByVal KeyName As String, ByVal DefValue As String, ByVal Filename As String) As String
        'Arguments: SecName(Section), KeyName, Filename, lpDefValue
        'Example Return Value: IniFileRead("Option","Top","0","c:\MCP.ini")

        Dim tmpRead As String
        Dim ReadLen As Integer

        ' The profile call fills this 255-space buffer and ends the text with a null character;
        ' everything before the first null is returned. Example: a stored Height of 490 comes back
        ' as "490", and a missing key returns DefValue.
        tmpRead = Space(255)
        ReadLen = Len(tmpRead)

        GetPrivateProfileString(SecName, KeyName, DefValue, tmpRead, ReadLen, Filename)

        IniFileRead = Strings.Left(tmpRead, InStr(tmpRead, vbNullChar) - 1)
    End Function

    ''' <summary>
    ''' Toggles the rig link. On a connect failure the flag is flipped back and the port and rig
    ''' can be chosen again. Disconnecting resets the view to 21 MHz with no dial reading.
    ''' </summary>
    Private Sub TrxButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrxButton.Click

        TrxFlag = Not (TrxFlag)

        If TrxFlag = True Then
            '無線機のリグを指定してコネクションを作成する
            ComPort = ComComboBox.Text
            ' The port and rig are read from the combo boxes again at connect time, and both boxes
            ' stay locked while the link is up.
            TRx = TRxComboBox.Text

            ComComboBox.Enabled = False
            TRxComboBox.Enabled = False

            ' Startset runs right after a successful connect. It sets the byte later commands
            ' reuse and takes the first reading before Timer1 starts polling.
            If ConnectToTRX(ComPort, TRx) = 0 Then

                '無線機のリグの初期設定
                Startset()

                'リアルタイムモニター１開始
                Timer1.Enabled = True
                TrxButton.BackColor = Color.Salmon

            Else
                MsgBox("COMポートへの接続に失敗しました。連動できません。", MsgBoxStyle.Critical)
                TrxFlag = Not (TrxFlag)
                ComComboBox.Enabled = True
                TRxComboBox.Enabled = True
                TrxButton.BackColor = Color.YellowGreen
                Exit Sub
            End If

        Else
            '無線機のリグのコネクションを終了
            ComComboBox.Enabled = True
            TRxComboBox.Enabled = True
            TrxButton.BackColor = Color.YellowGreen
            MsgBox("無線機との連動を解除します。", MsgBoxStyle.Critical)
            ' With inFreq 0 the dial reads 0 kHz, outside every band, so the repaint draws only
            ' the clock until the next connection.
            inFreq = 0.0
            centerPos = 0
            f = 21

            PictureBox1.Invalidate()

            'リアルタイムモニター１停止
            Timer1.Enabled = False

            'リグとのコネクションを閉じる
            SerialPort1.Close()

        End If

        Clipboard.SetDataObject("")
        CallTextBox.Focus()

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 1 when naming or opening the port throws. Each rig gets its own
    ''' speed, stop bits and line terminator, and ReadLine depends on that terminator.
    ''' </summary>
    Private Function ConnectToTRX(ByVal ComPort As String, ByVal TRx As String) As Integer

        ' TrxName selects the command format in every later rig routine.
        TrxName = TRx

        Try
            SerialPort1.PortName = ComPort
            Select Case TrxName
                Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"
                    SerialPort1.BaudRate = 19200 'Linux用
                    SerialPort1.StopBits = IO.Ports.StopBits.One
                    ' Each family gets its own speed, stop bits and line terminator; ReadLine in
                    ' the text routines waits for that terminator.
                    SerialPort1.NewLine = &HFD
                    SerialPort1.Open()
                Case "K-3"
                    SerialPort1.BaudRate = 38400
                    SerialPort1.StopBits = IO.Ports.StopBits.One
                    SerialPort1.NewLine = ";"
                    SerialPort1.Open()
                Case "TS-790"
                    SerialPort1.BaudRate = 4800
                    SerialPort1.StopBits = IO.Ports.StopBits.Two
                    SerialPort1.NewLine = ";"
                    SerialPort1.Open()
                Case "FT1000MP MarkV"
                    SerialPort1.BaudRate = 4800
                    SerialPort1.StopBits = IO.Ports.StopBits.Two
                    SerialPort1.NewLine = vbCr
                    SerialPort1.Open()
            End Select

        Catch ex As Exception
            ConnectToTRX = 1
            Exit Function
        End Try

        ConnectToTRX = 0
        Exit Function

    End Function

    Private Function Startset() As Integer

        ' Sends one initial command in the rig's own format, then takes the first frequency and
        ' mode reading. For the byte-frame rigs only slot 2 differs between rigs, and it stays set
        ' for every later command.
        Select Case TrxName
            Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"
                Select Case TrxName
                    Case "IC-910"
                        Txdata(2) = &H60
                    Case "IC-756"
                        Txdata(2) = &H50
                    Case "IC-756PRO"
                        Txdata(2) = &H5C
                    Case "IC-756PRO2"
                        Txdata(2) = &H64
                End Select
                Txdata(0) = &HFE    'Preamble code
                Txdata(1) = &HFE    'Preamble code
                Txdata(3) = &HE0    'Controller
                Txdata(4) = &H7     '0.19以降
                Txdata(5) = 0
                Txdata(6) = &HFD
                dataNumber = 7
                ' Seven bytes are sent. The opcode in slot 4 is neither 3 nor 4, so no reply is
                ' parsed.
                SendDataIcom(Txdata)

            Case "K-3", "TS-790"
                Txdatas = "DC0"
                SendDataKenw()

            Case "FT1000MP MarkV"
                Txdata(4) = &HE
                Txdata(3) = 0
                Txdata(2) = 0
                Txdata(1) = 0
                Txdata(0) = 0
                dataNumber = 5
                SendDataYaesu(Txdata)

        End Select

        ' The first reading fills inFreq and inMode before Timer1 starts.
        Call readFreq()

    End Function

    Private Function SendDataKenw() As Integer

        Try
            'リグのコマンドの受信待ち
            SerialPort1.DiscardInBuffer()
            ' Stale bytes are thrown away so the reply read below belongs to this command.
            SerialPort1.DiscardOutBuffer()

            If SerialPort1.IsOpen Then
                SerialPort1.WriteLine(Txdatas)
            End If

            ' Busy-waits 50 ms on the UI thread for the reply; Timer2 is enabled only for that
            ' wait.
            Timer2.Enabled = True
            stopWatch = New Stopwatch
            stopWatch.Start()
            Do While stopWatch.ElapsedMilliseconds <= 50
                'Timer2で処理するのでタイムアウト時間待ち
            Loop
            stopWatch.Stop()
            Timer2.Enabled = False

            ' Only the FA and MD queries are parsed. Example: a reply of FA00021025000 gives
            ' inFreq 21.025, and an MD reply keeps its third character as inMode.
            If Txdatas = "FA" OrElse Txdatas = "MD" Then
                Rxdatas = ""
                ' Fewer than three waiting bytes adds 2 error points toward the limit Timer1
                ' checks.
                If SerialPort1.BytesToRead > 2 Then
                    Rxdatas = SerialPort1.ReadLine()
                    SerialPort1.DiscardInBuffer()

                    If Strings.Left(Rxdatas, 2) = "FA" Then
                        inFreq = CInt(Mid(Rxdatas, 3, 11)) / 1000000
                    ElseIf Strings.Left(Rxdatas, 2) = "MD" Then
                        inMode = Mid(Rxdatas, 3, 1)
                    End If

                Else
                    errCount += 2
                    'リグの交信を行わないALCモードの時はタイムオーバーとなる
                End If
            End If

        Catch ex As Exception
            ' A port error also adds 2 points, and the function returns 1.
            errCount += 2
            'ポート使用不能
            SendDataKenw = 1
            Exit Function
        End Try

        SendDataKenw = 0
        Exit Function

    End Function

    Private Function SendDataIcom(ByVal Txdata() As Byte) As Integer

        ' On entry, dataNumber is the command length, and that many bytes are sent one at a time.
        ' It then grows by the expected reply length (11 for a frequency read, 8 otherwise), and
        ' that total is read back, counting the sent bytes too. Example: a 6-byte frequency query
        ' reads 17 bytes and expects 253 as the terminator in byte 16.
        Dim holdNum As Integer = dataNumber
        Dim Rxdatas As String = ""

        'リグのコマンドの受信待ち
        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()

        If Txdata(4) = 3 Then
            dataNumber += 11
        Else
            dataNumber += 8
        End If

        If SerialPort1.IsOpen Then
            For i = 0 To holdNum - 1
                SerialPort1.Write(Txdata, i, 1)
            Next

        End If

        Timer2.Enabled = True
        stopWatch = New Stopwatch
        stopWatch.Start()
        Do While stopWatch.ElapsedMilliseconds <= 70
            'Timer2で処理するのでタイムアウト時間待ち
        Loop
        stopWatch.Stop()
        Timer2.Enabled = False

        ' Replies are parsed only for the frequency (3) and mode (4) queries; anything returned by
        ' other commands is discarded at the start of the next call.
        If Txdata(4) = &H3 OrElse Txdata(4) = &H4 Then

            For i = 0 To 32
                Rxdata(i) = 0
            Next
            dataReceive = 0

            If SerialPort1.BytesToRead > 2 Then
                SerialPort1.Read(Rxdata, 0, dataNumber)
                SerialPort1.DiscardInBuffer()

                dataReceive = dataNumber

                If Txdata(4) = &H3 Then
                    '0.19からプリアンブル後は、アンテナのデータが送られる。
                    If Rxdata(16) = 253 Then
                        For i = 15 To 11 Step -1
                            Rxdatas = Rxdatas & Format(Val(Hex(Rxdata(i))), "00")
                        Next
                        ' The string is compared as a number, which keeps the CInt below within
                        ' Integer range.
                        If Rxdatas < 2000000000 Then
                            inFreq = CInt(Rxdatas) / 1000000
                        End If
                    Else
                        errCount += 1
                    End If

                ElseIf Txdata(4) = &H4 Then
                    ' The mode reply has its mode byte at 11 and its terminator at 13.
                    If Rxdata(13) = 253 Then
                        inMode = Rxdata(11)
                    Else
                        errCount += 1
                    End If

                End If
            Else
                errCount += 2
                'リグの交信を行わないALCモードの時はタイムオーバーとなる
            End If
        End If

        SendDataIcom = 0
        Exit Function

    End Function

    Private Function SendDataYaesu(ByVal Txdata() As Byte) As Integer

        Dim holdNum As Integer = dataNumber
        Dim freqHex As String = ""

        'リグのコマンドの受信待ち
        SerialPort1.DiscardInBuffer()
        SerialPort1.DiscardOutBuffer()

        If SerialPort1.IsOpen Then
            For i = 0 To holdNum - 1
                SerialPort1.Write(Txdata, i, 1)
            Next
        End If

        Timer2.Enabled = True
        stopWatch = New Stopwatch
        stopWatch.Start()
        Do While stopWatch.ElapsedMilliseconds <= 50
            'Timer2で処理するのでタイムアウト時間待ち
        Loop
        stopWatch.Stop()
        Timer2.Enabled = False

        ' Only the status read (&H10) and opcode 4 wait for a reply; 16 bytes are read.
        If Txdata(4) = &H10 OrElse Txdata(4) = 4 Then

            For i = 0 To 32
                Rxdata(i) = 0
            Next
            dataReceive = 0

            If SerialPort1.BytesToRead > 2 Then
                SerialPort1.Read(Rxdata, 0, 16)
                SerialPort1.DiscardInBuffer()

                dataReceive = 16

                If Txdata(4) = &H10 Then
                    ' The frequency is bytes 1 to 3 as two hex digits each, plus the first hex
                    ' digit of byte 4, read as one hex number in 10 Hz units. Only results from
                    ' 1.7 to 30 MHz are accepted, with the mode code taken from byte 7.
                    For i = 1 To 3
                        If Rxdata(i) < &H10 Then
                            freqHex = freqHex & "0" & Hex(Rxdata(i))
                        Else
                            freqHex = freqHex & Hex(Rxdata(i))
                        End If
                    Next
                    freqHex = freqHex & Strings.Left(Hex(Rxdata(4)), 1)
                    i = Convert.ToInt32(freqHex, 16) * 10
                    If i >= 1700000 AndAlso i <= 30000000 Then  'FT1000MP
                        inFreq = i / 1000000
                        inMode = Rxdata(7)
                    Else
                        errCount += 2
                    End If
                End If
            Else
                errCount += 2
            End If
        End If


        SendDataYaesu = 0
        Exit Function

    End Function

    Public Function GoToFreq(ByVal sendFreq As String) As Integer

        Dim freqHex As String = ""

        ' sendFreq is in Hz as text. Each family encodes it in its own command.
        Select Case TrxName
            Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"

                ' Padded to 10 digits and packed two decimal digits per byte, lowest pair first.
                ' Example: 21025000 becomes "0021025000", and bytes 5 to 9 become &H00, &H50,
                ' &H02, &H21, &H00.
                sendFreq = Replace(RSet(sendFreq, 10), " ", "0")

                Txdata(0) = &HFE  'Preamble code
                Txdata(1) = &HFE  'Preamble code
                Txdata(3) = &HE0  'Controller
                Txdata(4) = &H5   'Operation code
                Txdata(5) = CByte("&H" & CByte(Mid(sendFreq, 9, 2)))
                Txdata(6) = CByte("&H" & CByte(Mid(sendFreq, 7, 2)))
                Txdata(7) = CByte("&H" & CByte(Mid(sendFreq, 5, 2)))
                Txdata(8) = CByte("&H" & CByte(Mid(sendFreq, 3, 2)))
                Txdata(9) = CByte("&H" & CByte(Mid(sendFreq, 1, 2)))
                Txdata(10) = &HFD  'Terminator code
                dataNumber = 11
                SendDataIcom(Txdata)

                ' inFreq is set to the requested frequency straight away, without waiting for the
                ' rig's next reading.
                inFreq = CInt(sendFreq) / 1000000

            Case "K-3", "TS-790"
                ' Example: 21025000 is sent as FA00021025000.
                Txdatas = "FA" & Replace(RSet(sendFreq, 11), " ", "0")
                SendDataKenw()

            Case "FT1000MP MarkV"
                ' Converted to 10 Hz units, the digits reversed, and packed two per byte lowest
                ' first. Example: 21025000 becomes 2102500, reversed "0052012", giving bytes 0 to
                ' 3 of &H00, &H25, &H10, &H02, with opcode 10 in byte 4.
                sendFreq = Val(sendFreq) / 10
                For i = 7 To 1 Step -1
                    freqHex = freqHex & Mid(sendFreq, i, 1)
                Next
                Txdata(4) = 10
                Txdata(0) = CByte("&H" & CByte(Mid(freqHex, 2, 1)) & CByte(Mid(freqHex, 1, 1)))
                Txdata(1) = CByte("&H" & CByte(Mid(freqHex, 4, 1)) & CByte(Mid(freqHex, 3, 1)))
                Txdata(2) = CByte("&H" & CByte(Mid(freqHex, 6, 1)) & CByte(Mid(freqHex, 5, 1)))
                Txdata(3) = CByte("&H" & CByte(Mid(freqHex, 7, 1)))
                dataNumber = 5
                SendDataYaesu(Txdata)

        End Select

    End Function

    Private Function readFreq() As Integer

        ' Polls the dial. The byte-frame rigs get a frequency query and then a mode query; the
        ' text-command rigs get FA, plus MD for one of them; the block rig gets a status read.
        Select Case TrxName
            Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"
                'Frequencyコマンド
                Txdata(0) = &HFE  'Preamble code
                Txdata(1) = &HFE  'Preamble code
                Txdata(3) = &HE0  'Controller
                Txdata(4) = &H3   'Operation code
                Txdata(5) = &HFD  'Terminator code
                dataNumber = 6
                SendDataIcom(Txdata)
                'Modeコマンド
                Txdata(0) = &HFE   'Preamble code
                Txdata(1) = &HFE   'Preamble code
                Txdata(3) = &HE0   'Controller
                Txdata(4) = &H4    'Operation code
                Txdata(5) = &HFD   'Terminator code
                dataNumber = 6
                SendDataIcom(Txdata)

            Case "K-3", "TS-790"
                Txdatas = "FA"
                SendDataKenw()
                If TrxName = "K-3" Then
                    '周波数読み取り後、ModeはMDで取得する
                    Txdatas = "MD"
                    SendDataKenw()
                End If

            Case "FT1000MP MarkV"
                Txdata(4) = &H10
                Txdata(3) = 2
                Txdata(2) = 0
                Txdata(1) = 0
                Txdata(0) = 0
                dataNumber = 5
                SendDataYaesu(Txdata)

        End Select

    End Function

    ''' <summary>
    ''' The class-level i is the loop and scratch variable for methods that do not declare their
    ''' own, such as SendDataIcom, SendDataYaesu and GoToFreq. f is the current band's nomFreq
    ''' value; Timer1 sets it and Paint matches it.
    ''' </summary>
    Dim i As Integer = 0
    Dim f As Single = 0

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' count counts ticks. v holds the last clipboard text taken, so the same text is not
        ' copied into CallTextBox again.
        Static count As Integer = 0
        Static v As String

        If SerialPort1.IsOpen() Then
            readIF()
        End If

        count += 1

        ' Every 60 ticks, 120 or more error points in that window drop the rig link through the
        ' TrxButton toggle, and both counters restart.
        If count = 60 Then
            If errCount >= 120 Then
                TrxButton.PerformClick()
            End If
            count = 0
            errCount = 0
        End If

        ' f is zeroed on every tick, so a dial outside every band leaves it at 0 and Paint takes
        ' the OFF BAND branch.
        f = 0.0

        If inFreq > 0 Then

            GetNominalFreq(inFreq)

            Call SelectMod()

            'PictureBox1の書き換え
            PictureBox1.Invalidate()

            ' In clipboard mode, newly copied text becomes the call entry.
            If ClipCheckBox.Checked = True Then
                If Clipboard.ContainsText() AndAlso v <> Clipboard.GetText() Then
                    '呼び出し文字をクリップボードからコピペ
                    CallTextBox.Text = Clipboard.GetText()
                    v = CallTextBox.Text
                End If
            End If
        End If

    End Sub

    Private Function readIF() As Integer

        Dim IFs As String = ""
        Dim i As Integer = 0
        Dim inErr As Boolean = False

        ' For the byte-frame rigs, more than 7 waiting bytes are parsed as frames from the rig, up
        ' to 28 bytes. Byte 4 = 0 carries a frequency in bytes 9 to 5; byte 4 = 1 carries a mode
        ' in byte 5 and is followed by a frequency frame in bytes 17 to 13. With less waiting, the
        ' rig is polled instead.
        Select Case TrxName
            Case "IC-910", "IC-756", "IC-756PRO", "IC-756PRO2"
                'IF応答が返ってきている
                If SerialPort1.BytesToRead > 7 Then
                    SerialPort1.Read(Rxdata, 0, 28)
                    SerialPort1.DiscardInBuffer()
                    If Rxdata(4) = 0 Then
                        If Rxdata(10) = &HFD Then
                            For i = 9 To 5 Step -1
                                IFs = IFs & Format(Val(Hex(Rxdata(i))), "00")
                            Next
                            If IFs < 2000000000 Then
                                inFreq = CInt(IFs) / 1000000
                            End If
                        Else
                            inErr = True
                        End If
                    ElseIf Rxdata(4) = 1 Then
                        inMode = Rxdata(5)
                        If Rxdata(9) = &HFE AndAlso Rxdata(12) = 0 Then
                            If Rxdata(18) = &HFD Then
                                For i = 17 To 13 Step -1
                                    IFs = IFs & Format(Val(Hex(Rxdata(i))), "00")
                                Next
                                If IFs < 2000000000 Then
                                    inFreq = CInt(IFs) / 1000000
                                End If
                            Else
                                inErr = True
                            End If
                        End If
                    End If
                Else
                    readFreq()
                End If

            Case "K-3", "TS-790"
                ' A waiting IF line longer than 36 characters gives the frequency from characters
                ' 3 to 13 and the mode from character 30; otherwise the rig is polled.
                If SerialPort1.BytesToRead > 36 Then
                    Rxdatas = SerialPort1.ReadLine()
                    SerialPort1.DiscardInBuffer()

                    If Strings.Left(Rxdatas, 2) = "IF" Then
                        inFreq = CInt(Mid$(Rxdatas, 3, 11)) / 1000000
                        inMode = Mid$(Rxdatas, 30, 1)   'mode 18,19,20
                    End If
                    Rxdatas = ""
                Else
                    readFreq()
                End If

            Case "FT1000MP MarkV"
                ' The block rig is polled on every tick.
                readFreq()

        End Select

    End Function

    Public Function GetNominalFreq(ByVal iFreq As Double) As Single

        ' Maps a dial in MHz to its band's nomFreq value, such as 21.025 to 21 or 7.1 to 7.
        ' Outside every range f keeps its value, which Timer1 has just set to 0.
        If 144 <= iFreq AndAlso iFreq <= 146 Then
            f = 144
        End If
        If 430 <= iFreq AndAlso iFreq <= 440 Then
            f = 430
        End If
        If 1260 <= iFreq AndAlso iFreq <= 1300 Then
            f = 1200
        End If
        If 1.8 <= iFreq AndAlso iFreq < 2 Then
            f = 1.9
        End If
        If 3.5 <= iFreq AndAlso iFreq < 4 Then
            f = 3.5
        End If
        If 7 <= iFreq AndAlso iFreq < 7.3 Then
            f = 7
        End If
        If 10.1 <= iFreq AndAlso iFreq < 10.15 Then
            f = 10
        End If
        If 14 <= iFreq AndAlso iFreq < 14.35 Then
            f = 14
        End If
        If 18.068 <= iFreq AndAlso iFreq < 18.168 Then
            f = 18
        End If
        If 21 <= iFreq AndAlso iFreq < 21.45 Then
            f = 21
        End If
        If 24.89 <= iFreq AndAlso iFreq < 24.99 Then
            f = 24
        End If
        If 28 <= iFreq AndAlso iFreq < 29.7 Then
            f = 28
        End If
        If 50 <= iFreq AndAlso iFreq < 54 Then
            f = 50
        End If

        Return f

    End Function

    ''' <summary>
    ''' Mode holds the text mode of the current reading, set by SelectMod and stored with new
    ''' entries in Paint.
    ''' </summary>
    Dim Mode As String = ""
    ''' <summary>
    ''' Shared by the three send routines to time their reply waits.
    ''' </summary>
    Dim stopWatch As Stopwatch

    Private Function SelectMod() As String

        ' Turns the raw mode code into Mode. The block rig has its own table; the other rigs share
        ' one.
        Select Case TrxName
            Case "FT1000MP MarkV"
                Select Case inMode
                    Case "0", "1"
                        Mode = "SSB"
                    Case "2"
                        Mode = "CW"
                    Case "3"
                        Mode = "AM"
                    Case "4"
                        Mode = "FM"
                    Case "5"
                        Mode = "RTTY"
                    Case "6"
                        Mode = "DATA"
                    Case Else
                        Mode = ""
                End Select
            Case Else
                Select Case inMode
                    Case "0"
                        Mode = "SSB"
                    Case "1"
                        Mode = "SSB"
                    Case "2"
                        Mode = "SSB"
                    Case "3"
                        Mode = "CW"
                    Case "4"
                        Mode = "FM"
                    Case "5"
                        ' Code 5 maps to FM only for rig names with this prefix, and to AM
                        ' otherwise.
                        If Strings.Left(TrxName, 2) = "IC" Then
                            Mode = "FM"
                        Else
                            Mode = "AM"
                        End If
                    Case "6"
                        Mode = "DATA"
                    Case "7"
                        Mode = "CW"
                    Case "9"
                        Mode = "DATA"
                    Case Else
                        Mode = ""
                End Select
        End Select
        Return ""

    End Function

End Class
