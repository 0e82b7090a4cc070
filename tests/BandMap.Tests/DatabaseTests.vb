''' <summary>
''' Drives BandmapForm through a close and a restart, then reads BandMapData straight from the
''' SQLite file to see which stations were stored and which come back. Stations go in through
''' Kit.Note. After inFreq and f are set and PictureBox1 is repainted, stations older than two hours
''' are gone from BMdata.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub ClosingStoresNewStationsAndStartRestoresTheLastHour()
        Reset(True)
        Dim form As BandmapForm = Start()
        Note(form, "JA1AAA", 21010000, 10)
        ' At seventy minutes old it is stored on close, yet it is left out when the form starts
        ' again.
        Note(form, "JA1OLD", 21020000, 70)
        form.Close()
        Pump(100)
        Dim stored As DataTable = Rows("SELECT * FROM BandMapData ORDER BY ID")
        Assert.Equal({"1", "JA1AAA", "21010000", "CW", "21010", "0"},
                     {stored.Rows(0)("ID").ToString(), stored.Rows(0)("CallSign"), stored.Rows(0)("Freq"), stored.Rows(0)("Mode"), stored.Rows(0)("curFreq"), stored.Rows(0)("readFlag").ToString()})
        Assert.Equal("JA1OLD", stored.Rows(1)("CallSign"))

        form = Start()
        Assert.Equal(1, Field(form, "dataCount"))
        Assert.Equal("JA1AAA", Stations(form)(0).CallSign)
        ' It was stored with readFlag 0 and comes back with readFlag 1.
        Assert.Equal(1, Stations(form)(0).readFlag)
        ' Two rows were stored, so the next ID to hand out is 3.
        Assert.Equal(3, Field(form, "IDnumber"))
        ' The restored station ages past 120 minutes: it leaves the map and is not stored again.
        Dim aged As Date = Now.AddMinutes(-130)
        Stations(form)(0).qsoDate = Format(aged, "yyyy/MM/dd")
        Stations(form)(0).qsoTime = Format(aged, "HH:mm")
        SetField(form, "inFreq", 21.0237)
        SetField(form, "f", 21.0F)
        form.PictureBox1.Refresh()
        Assert.Equal(0, Field(form, "dataCount"))
        Note(form, "JA1NEW", 21030000)
        form.Close()
        Pump(100)
        stored = Rows("SELECT ID, CallSign FROM BandMapData ORDER BY ID")
        ' JA1AAA is not stored a second time: the rows are IDs 1 and 2 from the first run plus
        ' JA1NEW.
        Assert.Equal(3, stored.Rows.Count)
        Assert.Equal("JA1NEW", stored.Rows(2)("CallSign"))
        Assert.Equal(3L, stored.Rows(2)("ID"))
    End Sub

    <Fact>
    Public Sub StationOlderThanTwoHoursIsStoredOnceAndLeavesTheMap()
        Reset(True)
        Dim form As BandmapForm = Start()
        Note(form, "JA1AGE", 21010000, 130)
        Note(form, "JA1BBB", 21011000)
        Note(form, "JA1CCC", 21012000)
        SetField(form, "inFreq", 21.0237)
        SetField(form, "f", 21.0F)
        form.PictureBox1.Refresh()
        form.PictureBox1.Refresh()
        ' JA1AGE, heard 130 minutes ago, is dropped and the two after it move up, which leaves
        ' slot 2 empty.
        Assert.Equal({"JA1BBB", "JA1CCC", ""}, Stations(form).Take(3).Select(Function(s) If(s.CallSign, "")))
        Assert.Equal(2, Field(form, "dataCount"))
        Dim stored As DataTable = Rows("SELECT CallSign FROM BandMapData")
        Assert.Equal(1, stored.Rows.Count)
        Assert.Equal("JA1AGE", stored.Rows(0)("CallSign"))
        form.Close()
    End Sub

End Class
