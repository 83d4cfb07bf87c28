''' <summary>
''' Writes one timestamped line per call to a log file and reports success as True or False, so
''' callers need not handle IO errors themselves.
''' </summary>
Public Class Log_file
    ''' <summary>
    ''' Funcão que permite escrever as operações efetuadas por este dll para um ficheiro no pc, por defeito (string VAZIO) ele escreve para o diretorio public.
    ''' </summary>
    ''' <param name="sPerCursoFicheiro">Percurso e nome completo do ficheiro, se forem no enviado nada ele criara no pc global o ficheiro isiLog_dia-mes-ano</param>
    ''' <param name="sMensagem">Mensagem a escrever no log</param>
    ''' <returns>Verdadeiro ou False em caso de erro</returns>
    Public Function Log_escrever(ByVal sPerCursoFicheiro As String, ByVal sMensagem As String) As Boolean

        Dim sPercursoLog As String = sPerCursoFicheiro
        Dim objficheiro As IO.StreamWriter


        'Verificar se existe percurso
        If sPercursoLog.Trim = "" Then
            ' This gives one file per day, for example isiLog_05-Mar-2024.txt; the month
            ' abbreviation follows the current culture, and an unset PUBLIC variable leaves a path
            ' from the drive root.
            sPercursoLog = Environment.GetEnvironmentVariable("PUBLIC") & "\isiLog_" & Date.Today.ToString("dd-MMM-yyyy") & ".txt"
        End If

        Try
            'Verificar se o ficheiro Existe
            If IO.File.Exists(sPercursoLog) = False Then
                'Se nao existir
                objficheiro = IO.File.CreateText(sPercursoLog)
            Else
                objficheiro = IO.File.AppendText(sPercursoLog)
            End If
            objficheiro.WriteLine(Date.Now & ":" & sMensagem)
            objficheiro.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
