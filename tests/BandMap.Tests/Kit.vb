Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms on the test's thread, as the program joins them, with HOME pointed at
''' the tests' own folder (test.runsettings). Message boxes and file dialogs are answered here.
''' </summary>
Public Module Kit

    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' What the next file dialog gets: a path to save to, or Nothing to cancel it.
    ''' </summary>
    Public SaveAs As String
    Public Answer As DialogResult = DialogResult.OK
    Private WithEvents Dismisser As Windows.Forms.Timer

    Public Function DataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "/BELVIZA/BOT BandMap/"
    End Function

    ''' <summary>
    ''' A fresh data folder (or none), and no form left open.
    ''' </summary>
    Public Sub Reset(ByVal withFolder As Boolean)
        Dim f As Form
        Assert.StartsWith("/tmp/bandmap-tests", DataFolder())
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Pump(100)
        If IO.Directory.Exists(DataFolder()) Then IO.Directory.Delete(DataFolder(), True)
        If withFolder Then IO.Directory.CreateDirectory(DataFolder())
        Messages.Clear()
        Answer = DialogResult.OK
        If Dismisser IsNot Nothing Then Dismisser.Dispose()
        Dismisser = New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
    End Sub

    Public Function Start() As BandmapForm
        Dim form As BandmapForm = Global.BandMap.My.MyProject.Forms.BandmapForm
        form.Show()
        Pump(300)
        Return form
    End Function

    Public Sub Pump(ByVal ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(5)
        Loop While sw.ElapsedMilliseconds < ms
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If sw.ElapsedMilliseconds > ms Then Return False
            Pump(20)
        Loop
        Return True
    End Function

    Private Sub Dismisser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Dismisser.Tick
        Dim f As Form
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            Select Case f.GetType().Name
                Case "MessageBoxForm"
                    Messages.Add(Field(f, "msgbox_text"))
                    f.DialogResult = Answer
                Case "DialogForm"
                    If SaveAs Is Nothing Then
                        f.DialogResult = DialogResult.Cancel
                    Else
                        Controls(f).OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".csv")).Text = SaveAs
                        Controls(f).OfType(Of Button).First(Function(c) c.Text = "Save").PerformClick()
                    End If
            End Select
        Next
    End Sub

    Private Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    Public Function Field(ByVal o As Object, ByVal name As String) As Object
        Return FieldInfo(o, name).GetValue(o)
    End Function

    Public Sub SetField(ByVal o As Object, ByVal name As String, ByVal value As Object)
        FieldInfo(o, name).SetValue(o, value)
    End Sub

    Private Function FieldInfo(ByVal o As Object, ByVal name As String) As FieldInfo
        Dim t As Type = o.GetType()
        Dim info As FieldInfo
        Do
            info = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            t = t.BaseType
        Loop While info Is Nothing
        Return info
    End Function

    ''' <summary>
    ''' Calls one of the form's private handlers or functions.
    ''' </summary>
    Public Function CallPrivate(ByVal o As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    ''' <summary>
    ''' The y of hz on the map as Paint last drew it.
    ''' </summary>
    Public Function RowOf(ByVal form As BandmapForm, ByVal hz As Double) As Integer
        Return Field(form, "centerPos") + (hz / 1000 - Field(form, "dispFreq")) * Field(form, "Gap")
    End Function

    ''' <summary>
    ''' Moves the mouse to (x, y) on the map, as the user does.
    ''' </summary>
    Public Sub Hover(ByVal form As BandmapForm, ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = form.PictureBox1.PointToScreen(New Point(x, y))
        CallPrivate(form, "PictureBox1_MouseMove", form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub

    Public Function Stations(ByVal form As BandmapForm) As BMcallData()
        Return CType(Field(form, "BMdata"), BMcallData())
    End Function

    ''' <summary>
    ''' Puts a station on the map as Paint files it: heard minutesAgo, at hz.
    ''' </summary>
    Public Sub Note(ByVal form As BandmapForm, ByVal callSign As String, ByVal hz As Integer, Optional ByVal minutesAgo As Integer = 1, Optional ByVal mode As String = "CW")
        Dim n As Integer = Field(form, "dataCount")
        Dim at As Date = Now.AddMinutes(-minutesAgo)
        Stations(form)(n) = New BMcallData With {.CallSign = callSign, .qsoDate = Format(at, "yyyy/MM/dd"),
            .qsoTime = Format(at, "HH:mm"), .Freq = hz, .curFreq = hz \ 1000, .Mode = mode, .HRST = ""}
        SetField(form, "dataCount", n + 1)
    End Sub

    ''' <summary>
    ''' Rows of BandMap.mdb, read straight from the file.
    ''' </summary>
    Public Function Rows(ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & DataFolder() & "BandMap.mdb")
            Call New Mono.Data.Sqlite.SqliteDataAdapter(sql, cn).Fill(table)
        End Using
        Return table
    End Function

End Module

''' <summary>
''' A serial line /dev/ttyUSB77 from socat with the rig stand-in (stubs/Rig) on its other end.
''' </summary>
Public Class RigLine
    Implements IDisposable

    Public Const Port As String = "/dev/ttyUSB77"
    Private Const Other As String = "/tmp/bandmap-tests-rig"
    Private Socat As Process
    Public Rig As Process
    Public ReadOnly Said As New List(Of String)

    Public Sub New(ByVal model As String)
        Socat = Process.Start("socat", "pty,raw,echo=0,link=" & Port & " pty,raw,echo=0,link=" & Other)
        Assert.True(WaitFor(Function() IO.File.Exists(Port) AndAlso IO.File.Exists(Other)))
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Rig.exe") & """ """ & model & """ " & Other)
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Rig = Process.Start(info)
        AddHandler Rig.OutputDataReceived, Sub(s, e)
                                               SyncLock Said
                                                   Said.Add(e.Data)
                                               End SyncLock
                                           End Sub
        Rig.BeginOutputReadLine()
    End Sub

    ''' <summary>
    ''' Types a line on the stand-in's console and waits for it to take it.
    ''' </summary>
    Public Sub Type(ByVal line As String)
        Dim n As Integer = Said.Count
        Rig.StandardInput.WriteLine(line)
        Assert.True(WaitFor(Function() Said.Count > n))
    End Sub

    Public Function Heard(ByVal line As String) As Boolean
        Return WaitFor(Function()
                           SyncLock Said
                               Return Said.Contains(line)
                           End SyncLock
                       End Function)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Rig.HasExited Then Rig.Kill()
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit()
        IO.File.Delete(Port)
        IO.File.Delete(Other)
    End Sub

End Class
