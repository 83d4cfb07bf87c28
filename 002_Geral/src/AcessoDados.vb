Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices

Public Class AcessoDados
    Private ReadOnly my_DataSetName As String = "NomeDataSet"
    Private ReadOnly my_SqlAdapter As SqlDataAdapter
    Private myCs As String
    Private myMensagem As String = String.Empty
    Private myResult As New Result


#Region "variaveis API"
    'Legado 
#End Region


    ''' <summary>
    ''' Setting Nothing makes ToString throw, so the catch stores an empty string instead.
    ''' </summary>
    Public WriteOnly Property ConectionString() As String
        Set(ByVal Value As String)
            Try
                myCs = Value.ToString
            Catch ex As Exception
                myCs = ""
            End Try
        End Set
    End Property
    Public ReadOnly Property UltimaMensagem() As String
        Get
            Return myMensagem
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing on any failure and leaves UltimaMensagem unchanged, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public Function DataTable_Get(ByRef sSql As String) As DataTable
        Dim myDataTable As New DataTable
        Try

            Using cn As New SqlClient.SqlConnection(myCs.ToString) ' Cria a ligação.
                cn.Open()
                Using da As New SqlClient.SqlDataAdapter(sSql.ToString, cn) ' Criação do adaptador.
                    da.Fill(myDataTable)
                End Using
                cn.Close()
            End Using


        Catch ex As Exception
            Return Nothing
        End Try
        Return myDataTable
    End Function

    ''' <summary>
    ''' Writes only the first row of oDataTable into the first row returned by sSql. If the query
    ''' returns no rows, a new row is inserted. Every column of oDataTable must exist in the query
    ''' result, and oDataTable needs at least one row. Otherwise it returns False with the error in
    ''' UltimaMensagem.
    ''' </summary>
    Public Function DataTable_Set(ByVal oDataTable As DataTable, ByVal sSql As String) As Boolean
        Dim Cn As New SqlConnection(myCs.ToString)
        Dim Da As SqlDataAdapter
        Dim Ds As DataSet
        Dim Dt As DataTable
        Dim Dr As DataRow
        Dim namedCol As DataColumn
        Dim dbCmdBuilder As SqlCommandBuilder

        Try
            Cn.Open()
            Da = New SqlDataAdapter(sSql, Cn)
            Ds = New DataSet(my_DataSetName)
            ' FillSchema with SchemaType.Source loads the primary key. SqlCommandBuilder needs it
            ' to generate the UPDATE, so sSql must select from a single table that has a key.
            Da.FillSchema(Ds, SchemaType.Source, my_DataSetName)
            Da.Fill(Ds, my_DataSetName)
            'Get the DataTable reference from the DataSet
            Dt = Ds.Tables(my_DataSetName)
            'If the table doesn't have any rows, we are adding a row to the table.
            'Next create a new DataRow based on the table's schema.
            If Dt.Rows.Count = 0 Then
                Dr = Dt.NewRow
                'Loop through the DataColumn collection to read the names
                'of the columns.
                For Each namedCol In oDataTable.Columns
                    'Inside the loop, assign values to the cells of the DataRow.
                    'When completed, the DataRow is ready to be added to the DataTable.
                    Dr(namedCol.ColumnName.ToString) = oDataTable.Rows(0).Item(namedCol.ColumnName.ToString)
                Next
                'Add the new row to the DataTable.
                Dt.Rows.Add(Dr)
            Else
                'Otherwise, grab the first existing row for updating
                'with the values of the given table.
                Dr = Dt.Rows(0)
                'Call the BeginEdit method to prepare the DataRow for editing.
                Dr.BeginEdit()
                For Each namedCol In oDataTable.Columns
                    'Assign values from the given table to the DataRow cells.
                    Dr(namedCol.ColumnName.ToString) = oDataTable.Rows(0).Item(namedCol.ColumnName.ToString)
                Next
                'Call the EndEdit method to signal the completion of editing.
                Dr.EndEdit()
            End If
            'Next we create a SqlCommandBuilder object and pass the
            'constructor the SqlDataAdapter object.  The SqlCommandBuilder object
            'automatically generates SQL statements for updating SQL Server
            'based on the commands in the SqlDataAdapter object.
            'Below, we see that the Update method is passed both a DataSet
            'object and the name of a table for updating SQL Server.
            'Because we have a SqlCommandBuilder object capable of
            'automatically generating SQL statements, passing the
            'DataSet object along with the table name is sufficient to
            'update SQL Server.
            dbCmdBuilder = New SqlCommandBuilder(Da)
            ' The builder created above supplies the INSERT or UPDATE command, so it has to exist
            ' before this call.
            Da.Update(Ds, my_DataSetName)
            Return True

        Catch ex As Exception
            myMensagem = ex.Message.ToString
            Return False
        Finally
            Cn.Close()
        End Try
    End Function

    Public Function ExecutaSql(ByRef sSql As String) As Boolean

        Try
            Using cn As New SqlClient.SqlConnection(myCs.ToString) ' Cria a ligação.
                Using cmd As New SqlClient.SqlCommand(sSql) ' Cria o comando.
                    cmd.Connection = cn 'Liga o comando à ligação à BD
                    cn.Open() 'Abre a ligação com a BD.
                    cmd.ExecuteNonQuery() 'Executa o comando.
                    cn.Close() 'Fecha a ligação à BD.
                End Using
            End Using

            Return True

        Catch ex As Exception
            myMensagem = ex.Message.ToString
            Return False

        End Try


    End Function
    ''' <summary>
    ''' Single quotes become acute accents, so the text no longer contains a quote character and the
    ''' stored value differs from the input.
    ''' </summary>
    Private Function TrataSql(sTexto As String) As String
        Dim Result As String = String.Empty

        Result = sTexto
        Result = Result.Replace("'", "´")
        Return Result
    End Function

    ''' <summary>
    ''' The file is re-encoded by Imagem_To_Stream before it is stored; a file that is no image
    ''' returns False. Errors from the database are not caught here and reach the caller.
    ''' </summary>
    Public Function Logotipo_Add(ByVal sFileName As String, ByVal iAplication_Id As Integer) As Boolean
        Dim cn As New SqlConnection(myCs)
        If File.Exists(sFileName) = True Then
            Dim img As Integer = 1
            Dim myImage As Byte() = Imagem_To_Stream(sFileName)
            If myImage Is Nothing Then Return False

            cn.Open()
            Dim cmd As SqlCommand = New SqlCommand("UPDATE  isi_sistema SET Logotipo =@img WHERE (Numero =" & iAplication_Id & ")", cn)
            cmd.Parameters.AddWithValue("@img", myImage)
            cmd.ExecuteNonQuery()
            cn.Close()
            Return True
        Else
            myMensagem = "Ficheiro " & sFileName & " não existe"
            Return False
        End If
    End Function


    Private Function Imagem_To_Stream(ByVal sfileName As String) As Byte()
        Dim ms As New MemoryStream
        Dim bmpImagem As Bitmap

        Try
            bmpImagem = New Bitmap(sfileName)

            ' Only a name ending in PNG, in any case, keeps PNG encoding. Every other
            ' extension is saved as JPEG.
            Select Case UCase(Microsoft.VisualBasic.Right(sfileName, 3))
                Case "PNG"
                    bmpImagem.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                Case Else
                    bmpImagem.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Select
            bmpImagem.Dispose()

        Catch ex As Exception
            myMensagem = ex.Message.ToString
            Return Nothing
        End Try

        Return ms.ToArray
    End Function

    Public Function Imagem_get() As Boolean

        Return True

    End Function
    ''' <summary>
    ''' All statements run in one transaction, so the first failure rolls back the whole list. On
    ''' that failure the error and the failing statement are shown in a message box rather than
    ''' stored in UltimaMensagem.
    ''' </summary>
    Public Function ExecutaSqlEmTransacao(ByRef sSql As List(Of String)) As Boolean
        Dim sSqlDebug As String = String.Empty


        Try
            Using cn As New SqlConnection(myCs.ToString) ' Cria a ligação.
                cn.Open() 'Abre a ligação com a BD.

                Dim sqlTran As SqlTransaction = cn.BeginTransaction("Merda")
                Try
                    Dim command As SqlCommand = New SqlCommand
                    command.Connection = cn
                    command.Transaction = sqlTran
                    For Each s In sSql
                        ' Keeps the statement that is running so the message can name the one that
                        ' failed.
                        sSqlDebug = s
                        command.CommandText = s
                        command.ExecuteNonQuery()
                    Next
                    sqlTran.Commit()
                Catch ex As Exception
                    sqlTran.Rollback()
                    MsgBox(ex.Message.ToString & vbCrLf & sSqlDebug, MsgBoxStyle.Critical, "Executa Sql")
                    Return False
                Finally
                    ' A nonzero State means the connection is still open.
                    If cn.State Then cn.Close() ' Fecha a ligação 
                End Try
            End Using
            Return True
        Catch ex As Exception
            myMensagem = ex.Message.ToString & vbCrLf & sSqlDebug
            Return False

        End Try


    End Function
    Public Function ConstruirConnectionString(sServidor As String, sUser As String, sPassword As String, sEmpresa As String) As String
        Dim result As String = String.Empty
        ' Every part is trimmed. With Persist Security Info=True the password stays readable in
        ' the connection's ConnectionString after it opens.
        result = "Data Source=" + sServidor.Trim + ";Initial Catalog=" + sEmpresa.Trim + ";Persist Security Info=True;User ID=" + sUser.Trim + ";Password=" + sPassword.Trim
        Return result
    End Function
    Public Function ini_Ler(ByVal Seccao As String, ByVal Parametro As String) As String
        Dim ValorRetorno As String
        Dim TextoInicial As String
        Dim tamanho As Long

        ' The buffer is 1024 characters, so longer values come back cut short.
        TextoInicial = Space(1024)
        ' The file lives in a folder under the PUBLIC profile and is named after
        ' Application.ProductName. ini_Escrever builds the same path.
        ValorRetorno = System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO\" + Application.ProductName + ".isi"
        If Not Directory.Exists(System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO") Then
            Directory.CreateDirectory(System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO")
        End If
        Try

            ' The return value is the number of characters copied, not counting the terminator.
            ' Left uses it to drop the unused padding, and a missing key returns an empty string.
            tamanho = GetPrivateProfileString(Seccao, Parametro, "", TextoInicial, Len(TextoInicial), ValorRetorno)
            ini_Ler = Left(TextoInicial, CInt(tamanho))
        Catch ex As Exception
            ini_Ler = ""
        End Try


    End Function
    Public Function ini_Escrever(ByVal Seccao As String, ByVal Parametro As String, ByVal Valor As String) As Boolean
        Dim FicheiroNome As String


        FicheiroNome = System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO\" + Application.ProductName + ".isi"
        If Not Directory.Exists(System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO") Then
            Directory.CreateDirectory(System.Environment.GetEnvironmentVariable("PUBLIC") + "\LORVENO")

        End If


        Try

            WritePrivateProfileString(Seccao, Parametro, Valor, FicheiroNome)
            ini_Escrever = True

        Catch ex As Exception
            ini_Escrever = False
        End Try
    End Function

    Private Function Desencripta(ByVal Texto As String) As String
        Dim Valor As String = String.Empty
        Dim Temp As String = String.Empty
        Dim Saida As String = String.Empty
        Dim i As Integer

        Desencripta = ""
        Valor = Texto
        i = Len(Texto)

        Try
            ' Each character code drops by 5 and then by 8. For example, "z" (122) becomes "m"
            ' (109). A code that goes negative throws, and the method returns an empty string.
            For i = 1 To i

                Temp = Mid(Valor, i, 1)
                Temp = Asc(Temp)
                Temp = CDbl(Temp) - 10 + 5
                Temp = Chr(CInt(Temp))
                Temp = Asc(Temp)
                Temp = CDbl(Temp) - 10 + 2
                Temp = Chr(CInt(Temp))
                Saida = Saida & Temp
            Next
        Catch ex As Exception
            myMensagem = ex.Message.ToString & "Desencripta"
            Return ""
        End Try


        Return Saida
    End Function

    ''' <summary>
    ''' Columns are mapped by name, so every dt column must exist in the destination. If sNomeTabela
    ''' is blank, dt.TableName is used. The outcome goes to myResult, not UltimaMensagem.
    ''' </summary>
    Public Function DataTable_BulkSave(ByVal dt As DataTable, Optional sNomeTabela As String = "") As Boolean
        Using connection As SqlConnection = New SqlConnection(myCs.ToString)
            connection.Open()
            Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(connection)
                For Each c As DataColumn In dt.Columns
                    bulkCopy.ColumnMappings.Add(c.ColumnName, c.ColumnName)
                Next
                If sNomeTabela.Trim = "" Then
                    bulkCopy.DestinationTableName = dt.TableName
                Else
                    bulkCopy.DestinationTableName = sNomeTabela

                End If
                Try
                    bulkCopy.WriteToServer(dt)

                    With myResult
                        .resultado = True
                        .Mensagem = "Sucesso"
                        .Funcao = "DataTable_BulkSave"
                        .Sql = ""
                    End With
                    Return True
                Catch ex As Exception
                    myResult.resultado = False
                    myResult.Mensagem = ex.Message.ToString
                    myResult.Funcao = "DataTable_BulkSave"
                    myResult.Sql = ""
                    Return False
                End Try


            End Using
        End Using

    End Function
    ''' <summary>
    ''' Batches split only on a line that is exactly "GO", case-sensitive with no spaces. Lines are
    ''' joined with no separator, and text after the last GO is never run. Failures of individual
    ''' batches are ignored and the result is always True.
    ''' </summary>
    Public Function ConverteBD(ByVal sFicheiro As String) As Boolean
        Dim AppPath As String = sFicheiro
        Dim ArquivoLeitura As New StreamReader(AppPath, Encoding.Default)
        Dim Linha As String = String.Empty
        Dim sFrase As String = String.Empty
        Try
            Do
                Linha = ArquivoLeitura.ReadLine
                If Linha = "GO" Then
                    ExecutaSql(sFrase)
                    sFrase = ""
                Else
                    sFrase = sFrase & Linha
                End If

            Loop While Not Linha Is Nothing

        Catch ex As Exception

        End Try
        ArquivoLeitura.Close()

        Return True
    End Function

    ''' <summary>
    ''' Holds the outcome of the last DataTable_BulkSave call.
    ''' </summary>
    Public Class Result
        Public Property resultado As Boolean
        Public Property Mensagem As String
        Public Property Funcao As String
        Public Property Sql As String
    End Class
End Class
