' Stand-in for the Windows profile calls GetPrivateProfileStringA and WritePrivateProfileStringA of
' KERNEL32.DLL, which Mono cannot reach. They read and write the caller's ini file for real: lines
' of "[section]" and "key=value".
Partial Class BandmapForm

    ''' <summary>
    ''' Copies the key's value, or lpDefValue where the file, section or key is missing, into the
    ''' caller's buffer followed by vbNullChar, at most nSize - 1 characters, and returns how many.
    ''' </summary>
    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefValue As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lines As String() = ProfileLines(lpFileName)
        Dim index As Integer = ProfileKeyIndex(lines, lpAppName, lpKeyName)
        Dim value As String = lpDefValue

        If index >= 0 Then
            value = Mid(lines(index), InStr(lines(index), "=") + 1)
        End If
        value = Strings.Left(value, nSize - 1)
        lpReturnedString = value & vbNullChar & Mid(lpReturnedString, Len(value) + 2)
        Return Len(value)
    End Function

    ''' <summary>
    ''' Adds or replaces the key in its section, making the file or the section where missing.
    ''' Returns 0 when the file cannot be written.
    ''' </summary>
    Public Shared Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As New Collections.Generic.List(Of String)(ProfileLines(lpFileName))
        Dim index As Integer = ProfileKeyIndex(lines.ToArray(), lpAppName, lpKeyName)
        Dim entry As String = lpKeyName & "=" & lpString

        If index >= 0 Then
            lines(index) = entry
        Else
            index = lines.IndexOf("[" & lpAppName & "]")
            If index < 0 Then
                lines.Add("[" & lpAppName & "]")
                lines.Add(entry)
            Else
                Do
                    index += 1
                Loop While index < lines.Count AndAlso Not lines(index).StartsWith("[")
                lines.Insert(index, entry)
            End If
        End If
        Try
            IO.File.WriteAllLines(lpFileName, lines.ToArray())
        Catch ex As Exception
            Return 0
        End Try
        Return 1
    End Function

    Private Shared Function ProfileLines(ByVal fileName As String) As String()
        If fileName = "" OrElse Not IO.File.Exists(fileName) Then
            Return New String() {}
        End If
        Return IO.File.ReadAllLines(fileName)
    End Function

    ''' <summary>
    ''' Line index of the key within its section, or -1.
    ''' </summary>
    Private Shared Function ProfileKeyIndex(ByVal lines As String(), ByVal section As String, ByVal key As String) As Integer
        Dim i As Integer
        Dim inSection As Boolean = False

        For i = 0 To lines.Length - 1
            If lines(i).StartsWith("[") Then
                inSection = (lines(i) = "[" & section & "]")
            ElseIf inSection AndAlso lines(i).StartsWith(key & "=") Then
                Return i
            End If
        Next
        Return -1
    End Function

End Class
