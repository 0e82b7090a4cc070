' Stand-in for System.Data.OleDb and the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0), which Mono
' does not implement. Only the members the program calls are here; the work goes to SQLite through
' Mono.Data.Sqlite, in the file that the connection string's Data Source names.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend Inner As SqliteConnection

        ''' <summary>
        ''' Keeps only the Data Source part; its backslashes become the path separator SQLite needs.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
            Dim part As String
            Dim path As String = ""

            For Each part In Split(connectionString, ";")
                If Trim(part).StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    path = Trim(Mid(Trim(part), Len("Data Source=") + 1))
                End If
            Next
            Inner = New SqliteConnection("Data Source=" & path.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(Me)
        End Function

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Friend Inner As SqliteCommand
        Public ReadOnly Parameters As OleDbParameterCollection

        Friend Sub New(ByVal connection As OleDbConnection)
            Inner = connection.Inner.CreateCommand()
            Parameters = New OleDbParameterCollection(Inner)
        End Sub

        Public Property CommandText() As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    ''' <summary>
    ''' "?" markers bind by position, as in OLE DB: the names given are not passed on.
    ''' </summary>
    Public Class OleDbParameterCollection

        Private Command As SqliteCommand

        Friend Sub New(ByVal command As SqliteCommand)
            Me.Command = command
        End Sub

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Dim param As New SqliteParameter()
            param.Value = value
            Command.Parameters.Add(param)
        End Sub

        Public Sub Clear()
            Command.Parameters.Clear()
        End Sub

    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private Inner As SqliteDataAdapter

        Public Sub New()
            Inner = New SqliteDataAdapter()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Inner = New SqliteDataAdapter(selectCommand.Inner)
        End Sub

        ''' <summary>
        ''' Opens and closes a closed connection itself.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return Inner.Fill(dataTable)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    ''' <summary>
    ''' The program never asks it for a command: it only has to be made on an adapter.
    ''' </summary>
    Public Class OleDbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub

    End Class

End Namespace
