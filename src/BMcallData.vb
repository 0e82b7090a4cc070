''' <summary>
''' Holds one call record as seven string fields and two integer flags, with three methods that each
''' reset every field to a different blank form and zero both flags.
''' </summary>
Public Structure BMcallData
    Public CallSign As String
    Public qsoDate As String
    Public qsoTime As String
    Public Freq As String
    Public Mode As String
    Public curFreq As String
    Public HRST As String
    Public colorFlag As Integer
    Public readFlag As Integer
    Public Sub SetValue()
        ' Each string becomes two spaces, so none is left empty or Nothing.
        CallSign = Space(2)
        qsoDate = Space(2)
        qsoTime = Space(2)
        Freq = Space(2)
        Mode = Space(2)
        curFreq = Space(2)
        HRST = Space(2)
        colorFlag = 0
        readFlag = 0
    End Sub
    Public Sub FillSpace()
        ' Blank widths differ by field: eight for CallSign and qsoDate, six for qsoTime, seven for
        ' the rest.
        CallSign = Space(8)
        qsoDate = Space(8)
        qsoTime = Space(6)
        Freq = Space(7)
        Mode = Space(7)
        curFreq = Space(7)
        HRST = Space(7)
        colorFlag = 0
        readFlag = 0
    End Sub
    Public Sub Clear()
        ' Only this reset leaves the strings zero-length.
        CallSign = ""
        qsoDate = ""
        qsoTime = ""
        Freq = ""
        Mode = ""
        curFreq = ""
        HRST = ""
        colorFlag = 0
        readFlag = 0
    End Sub
End Structure
