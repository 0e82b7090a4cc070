''' <summary>
''' Checks that GetNominalFreq turns a frequency in MHz inside each listed band into that band's key
''' and returns 0 outside them; field f is zeroed before every call.
''' </summary>
Public Class BandTests

    <Fact>
    Public Sub EachBandGivesItsKeyAndOutsideLeavesZero()
        Dim form As New BandmapForm
        ' Each row gives a frequency, then the key expected back: 3.6 gives 3.5 and 1295 gives
        ' 1200.
        Dim bands As Double(,) = {{1.85, 1.9}, {3.6, 3.5}, {7.05, 7}, {10.12, 10}, {14.2, 14}, {18.1, 18},
            {21.0237, 21}, {24.9, 24}, {28.5, 28}, {50.1, 50}, {145, 144}, {435, 430}, {1295, 1200}}
        Dim i As Integer
        For i = 0 To bands.GetLength(0) - 1
            SetField(form, "f", 0.0F)
            Assert.Equal(CSng(bands(i, 1)), form.GetNominalFreq(bands(i, 0)))
        Next
        For Each outside As Double In {2.5, 7.3, 29.7, 100, 1250}
            SetField(form, "f", 0.0F)
            Assert.Equal(0.0F, form.GetNominalFreq(outside))
        Next
        form.Dispose()
    End Sub

End Class
