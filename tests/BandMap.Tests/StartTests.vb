''' <summary>
''' Checks start-up and the ini file. After Reset(False) there is no set-up data folder, so the form
''' shows its setup message, closes itself and writes no BandMap.ini. After Reset(True), the first
''' start makes an empty BandMapData table. Closing saves size, location, GAP=1240 (one +240 wheel
''' turn from 1000) and an empty ComPort, and a second start reads these back. IniFileRead returns
''' the given default for a missing key or section.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub WithoutDataFolderShowsMessageAndCloses()
        Reset(False)
        Dim form As BandmapForm = Start()
        Assert.True(WaitFor(Function() form.IsDisposed))
        Assert.Contains(Messages, Function(m) m.StartsWith("正しくセットアップされていません。"))
        Assert.False(IO.File.Exists(DataFolder() & "BandMap.ini"))
    End Sub

    <Fact>
    Public Sub FirstStartMakesDatabaseAndSecondRestoresIniSettings()
        Reset(True)
        Dim form As BandmapForm = Start()
        Assert.Equal("BOT Band Map     Ver.1.00", form.Text)
        Assert.Equal(0, Rows("SELECT * FROM BandMapData").Rows.Count)
        Assert.Equal(1000, Field(form, "MouseValue"))
        form.Size = New Size(300, 600)
        form.Location = New Point(120, 40)
        CallPrivate(form, "PictureBox1_MouseWheel", form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 240))
        form.Close()
        Pump(100)
        Dim ini As String = IO.File.ReadAllText(DataFolder() & "BandMap.ini")
        Assert.Contains("[BandMap]", ini)
        Assert.Contains("GAP=1240", ini)
        Assert.Contains("ComPort=" & vbLf, ini.Replace(vbCr, ""))

        form = Start()
        Assert.Equal(New Size(300, 600), form.Size)
        Assert.Equal(New Point(120, 40), form.Location)
        Assert.Equal(1240, Field(form, "MouseValue"))
        Assert.Equal("dflt", form.IniFileRead("BandMap", "Missing", "dflt", form.iniPass))
        Assert.Equal("dflt", form.IniFileRead("Nosection", "Width", "dflt", form.iniPass))
        Assert.Equal("300", form.IniFileRead("BandMap", "Width", "dflt", form.iniPass))
        form.Close()
    End Sub

End Class
