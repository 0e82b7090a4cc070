' Stand-in for ADOX, the COM library "ADO Ext. for DDL and Security", which does not exist here.
' Only the members the program calls are here; the database file and its table are made by SQLite
' through the OleDb stand-in (OleDb.vb).
Imports System.Data.OleDb

Namespace Global.ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adVarWChar = 202
    End Enum

    Public Class Catalog

        Friend Connect As String
        Public ReadOnly Tables As New Tables(Me)

        ''' <summary>
        ''' Makes the empty database file that connect's Data Source names.
        ''' </summary>
        Public Sub Create(ByVal connect As String)
            Dim cn As New OleDbConnection(connect)

            cn.Open()
            cn.Close()
            cn.Dispose()
            Me.Connect = connect
        End Sub

        Public Sub let_ActiveConnection(ByVal connect As String)
            Me.Connect = connect
        End Sub

    End Class

    Public Class Tables

        Private Catalog As Catalog

        Friend Sub New(ByVal catalog As Catalog)
            Me.Catalog = catalog
        End Sub

        ''' <summary>
        ''' Creates the table with its columns in the order they were appended.
        ''' </summary>
        Public Sub Append(ByVal table As Table)
            Dim cn As New OleDbConnection(Catalog.Connect)
            Dim cm As OleDbCommand = cn.CreateCommand()

            cm.CommandText = "CREATE TABLE [" & table.Name & "] (" & Join(table.Columns.Definitions.ToArray(), ", ") & ")"
            cn.Open()
            cm.ExecuteNonQuery()
            cn.Close()
            cm.Dispose()
            cn.Dispose()
        End Sub

    End Class

    Public Class Table

        Public Name As String
        Public ParentCatalog As Catalog
        Public ReadOnly Columns As New Columns

    End Class

    Public Class Columns

        Friend ReadOnly Definitions As New Collections.Generic.List(Of String)

        Public Sub Append(ByVal name As String, ByVal type As DataTypeEnum, Optional ByVal definedSize As Integer = 0)
            If type = DataTypeEnum.adInteger Then
                Definitions.Add("[" & name & "] INTEGER")
            Else
                Definitions.Add("[" & name & "] NVARCHAR(" & definedSize & ")")
            End If
        End Sub

    End Class

End Namespace
