' Stand-in for the two Windows INI functions of kernel32 (GetPrivateProfileStringW and
' WritePrivateProfileStringW), which do not exist outside Windows. It does the same work on the
' file itself: sections and keys are matched without regard to case, a write adds or replaces the
' key and creates the section or the file as needed, and a read copies the value or the default.
Public Module PrivateProfile

    ''' <summary>
    ''' Copies the value of the key (or the default when the key is missing) into lpReturnedString,
    ''' cut to nSize - 1 characters, and returns the number of characters copied.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim sValor As String = If(lpDefault, "")
        If File.Exists(lpFileName) Then
            Dim linhas As String() = File.ReadAllLines(lpFileName)
            Dim iLinha As Integer = ProcuraChave(linhas, lpApplicationName, lpKeyName, -1)
            If iLinha >= 0 Then sValor = ValorDaLinha(linhas(iLinha))
        End If
        If sValor.Length > nSize - 1 Then sValor = sValor.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString = sValor
        Return sValor.Length
    End Function

    ''' <summary>
    ''' Writes key=value into the section, replacing the key if it is there. Returns 1, or 0 when
    ''' the file cannot be written.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            Dim linhas As New List(Of String)
            If File.Exists(lpFileName) Then linhas.AddRange(File.ReadAllLines(lpFileName))
            Dim sLinha As String = lpKeyName & "=" & lpString
            Dim iFimSeccao As Integer = -1
            Dim iLinha As Integer = ProcuraChave(linhas.ToArray, lpApplicationName, lpKeyName, iFimSeccao)
            If iLinha >= 0 Then
                linhas(iLinha) = sLinha
            ElseIf iFimSeccao >= 0 Then
                linhas.Insert(iFimSeccao, sLinha)
            Else
                linhas.Add("[" & lpApplicationName & "]")
                linhas.Add(sLinha)
            End If
            File.WriteAllLines(lpFileName, linhas)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of the key's line in the section, or -1. iFimSeccao receives the index
    ''' just after the section's last key, or -1 when the section is missing.
    ''' </summary>
    Private Function ProcuraChave(ByVal linhas As String(), ByVal sSeccao As String, ByVal sChave As String, ByRef iFimSeccao As Integer) As Integer
        Dim bNaSeccao As Boolean = False
        iFimSeccao = -1
        For i As Integer = 0 To linhas.Length - 1
            Dim s As String = linhas(i).Trim
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                bNaSeccao = String.Equals(s.Substring(1, s.Length - 2).Trim, sSeccao, StringComparison.OrdinalIgnoreCase)
                If bNaSeccao Then iFimSeccao = i + 1
            ElseIf bNaSeccao AndAlso s.Contains("=") Then
                If String.Equals(s.Substring(0, s.IndexOf("=")).Trim, sChave, StringComparison.OrdinalIgnoreCase) Then Return i
                iFimSeccao = i + 1
            End If
        Next
        Return -1
    End Function

    Private Function ValorDaLinha(ByVal sLinha As String) As String
        Dim sValor As String = sLinha.Substring(sLinha.IndexOf("=") + 1).Trim
        If sValor.Length >= 2 AndAlso sValor.StartsWith("""") AndAlso sValor.EndsWith("""") Then sValor = sValor.Substring(1, sValor.Length - 2)
        Return sValor
    End Function
End Module
