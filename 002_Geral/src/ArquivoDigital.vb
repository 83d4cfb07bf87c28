Imports System.Data.SqlClient
Imports System.IO
Public Class ArquivoDigital

    ''' <summary>
    ''' Connection string shared by the table check, the insert and the read. It stays empty until
    ''' ConnectionString is set, so that property must be assigned before Arquivo_Add or Arquivo_Get
    ''' is called.
    ''' </summary>
    Dim myCs As String = String.Empty

    '                                  #######################################################################
    '                                  ##                                                                   ##
    '                                  ##                 Propriedades                                      ##
    '                                  ##                                                                   ##
    '                                  #######################################################################
    Public Property ConnectionString() As String
        Get
            Return myCs
        End Get
        Set(ByVal Value As String)
            myCs = Value
        End Set
    End Property

    '                                  #######################################################################
    '                                  ##                                                                   ##
    '                                  ##                 Funções Internas                                  ##
    '                                  ##                                                                   ##
    '                                  #######################################################################

    Private Function ExisteTabela() As Boolean
        ' Makes sure the isi_ArquivoDigital table exists and creates it when it is missing. Both
        ' paths return True, so the result says nothing, and both callers in this class discard
        ' it. A database error raised through AcessoDados goes on to the caller.
        Dim sSql As String
        Dim dt As DataTable
        Dim acesso As AcessoDados

        '################################################################
        '######      Verifico se a tabela de Assinaturas Existe   #######
        '################################################################

        sSql = "Select count(Table_Name) as Quantas FROM INFORMATION_SCHEMA.TABLES where (Table_Type='BASE TABLE') and (Table_Name='isi_ArquivoDigital') "

        acesso = New AcessoDados With {
            .ConectionString = myCs
        }

        ' The count query returns one row whose Quantas is 1 when a base table of that name exists
        ' and 0 otherwise.
        dt = acesso.DataTable_Get(sSql)

        ' An empty result, or a Quantas other than 1, does not return here and falls through to
        ' the CREATE TABLE below.
        If dt.Rows.Count = 0 Then
        Else
            If Rotinas.transformaEmInteiro(dt.Rows(0)("Quantas")) = 1 Then
                Return True
            End If
        End If


        '################################################################
        '######    Criar Tabela de Assinaturas se não Existir  ##########
        '################################################################
        sSql = "SET ANSI_NULLS ON "
        ' Each SET statement is sent as its own batch through the same AcessoDados object before
        ' the CREATE TABLE is run.
        acesso.ExecutaSql(sSql)
        sSql = "Set QUOTED_IDENTIFIER On"
        acesso.ExecutaSql(sSql)
        ' The rest of the class relies on this layout. Id is an identity that starts at 1, steps
        ' by 1 and is the clustered primary key. NomeFicheiro holds up to 250 characters, Imagem
        ' holds the raw file bytes, and Extensao holds up to 10 characters, such as ".pdf".
        sSql = " CREATE TABLE [dbo].[isi_ArquivoDigital]( " & vbNewLine
        sSql += " [Id] [int] IDENTITY(1,1) NOT NULL," & vbNewLine
        sSql += " [NomeFicheiro] [nvarchar](250) NULL," & vbNewLine
        sSql += " [Imagem] [image] NULL," & vbNewLine
        sSql += " [Extensao] [nvarchar](10) NULL," & vbNewLine
        sSql += " CONSTRAINT [PK_isi_ArquivoDigital] PRIMARY KEY CLUSTERED " & vbNewLine
        sSql += " (" & vbNewLine
        sSql += " [Id] ASC " & vbNewLine
        sSql += " )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" & vbNewLine
        sSql += " ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] " & vbNewLine
        acesso.ExecutaSql(sSql)
        acesso = Nothing

        Return True

    End Function

    '                                  #######################################################################
    '                                  ##                                                                   ##
    '                                  ##                 Funções Públicas                                  ##
    '                                  ##                                                                   ##
    '                                  #######################################################################

    Public Function Arquivo_Add(ByVal sFicheiro As String) As Long
        ' Stores the bytes of a local file as a new row and returns its Id. It returns 0 when the
        ' file does not exist or when reading or inserting fails; because Id starts at 1, 0 never
        ' names a real row.
        Dim sCS As String

        '########################################
        '######   Parametros Iniciais   #########
        '########################################
        sCS = myCs
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand

        ' The connection is created here but is opened only just before the insert. The table
        ' check below runs outside the Try, so a failure there is thrown to the caller instead of
        ' becoming 0.
        conn = New SqlConnection(sCS)
        cmd = New SqlClient.SqlCommand()

        '########################################
        '######   Verifico Existência    ########
        '######     da tabela isi_arquivo     ###
        '########################################

        ExisteTabela()

        '########################################
        '######   Verifica se o Ficheiro (Temp) ##
        '######        Local Existe    ##########
        '########################################
        If File.Exists(sFicheiro) Then

            '########################################
            '######   Carrega Ficheiro (Temp) #######
            '######   para uma valiável de bytes  ###
            '########################################

            Try
                Dim fInfo As FileInfo = New FileInfo(sFicheiro)
                Dim numBytes As Long = fInfo.Length
                Dim fStream As FileStream = New FileStream(sFicheiro, FileMode.Open, FileAccess.Read)
                Dim br As BinaryReader = New BinaryReader(fStream)
                ' The whole file is read into memory at once. CInt fails for a file longer than
                ' Integer.MaxValue bytes, and that exception lands in the Catch and gives 0.
                Dim imageData As Byte() = br.ReadBytes(CInt(numBytes))
                br.Close()
                fStream.Close()
                ' Name is the file name without its directory, and Extension keeps the dot. For
                ' example, C:\Temp\fatura.pdf gives fatura.pdf and .pdf, which go into
                ' NomeFicheiro and Extensao.
                Dim f As FileInfo = New FileInfo(sFicheiro)

                '########################################
                '######   Insert do Ficheiro    #########
                '########################################

                cmd.Connection = conn
                conn.Open()

                ' SCOPE_IDENTITY, in the same batch, returns the Id generated by this insert, and
                ' ExecuteScalar hands it back as the first column of the first row.
                cmd.CommandText = "INSERT INTO isi_ArquivoDigital (NomeFicheiro, Imagem, Extensao) " _
                                  & " VALUES(@filename,@content,@extension); SELECT SCOPE_IDENTITY()"

                ' The parameters are matched by name, so the order in which they are added need
                ' not follow the VALUES list.
                cmd.Parameters.Add(New SqlClient.SqlParameter("@filename", f.Name))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@extension", f.Extension))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@content", imageData))
                ' SCOPE_IDENTITY yields a decimal, which is converted here to Integer and then
                ' widened to Long by the return.
                Dim Id As Integer = CType(cmd.ExecuteScalar(), Integer)
                conn.Close()
                Return Id

            Catch ex As Exception

                '########################################
                '######   Erro na Rotina   ##############
                '########################################
                conn.Close()
                ' Every exception from the file read or the insert ends here. The connection is
                ' closed, and the caller sees only 0.
                Return 0

            End Try

        Else

            '#################################################
            '######   Erro: Não existe o ficheiro    #########
            '#################################################
            Return 0

        End If

    End Function

    ''' <summary>
    ''' Writes the stored bytes of row lId to a file in the user's temp folder, named after the
    ''' stored NomeFicheiro. It returns the full path of that file, or an empty string when no row
    ''' has that Id.
    ''' </summary>
    Public Function Arquivo_Get(ByVal lId As Long) As String

        Dim connection As New SqlClient.SqlConnection(myCs)
        Dim command As New SqlClient.SqlCommand("", connection)
        Dim line As String
        Dim fileWriter As FileStream
        Dim lineWriter As BinaryWriter

        ' This is the same table check as in Arquivo_Add, so reading from a database that lacks
        ' the table creates the table and then returns an empty string.
        ExisteTabela()

        command.CommandText = "SELECT NomeFicheiro, Imagem " _
                            & "from isi_ArquivoDigital where Id=@FileId"
        command.Parameters.AddWithValue("@FileId", lId)

        connection.Open()

        Dim dataReader As SqlClient.SqlDataReader = command.ExecuteReader
        If dataReader.Read Then

            ' GetTempPath ends with a separator, so the stored name is appended directly. For
            ' example, a temp folder of C:\Temp\ and the name fatura.pdf give C:\Temp\fatura.pdf.
            line = Path.GetTempPath & dataReader.Item("NomeFicheiro")

            ' FileMode.Create replaces any file of the same name in the temp folder, so two rows
            ' with the same NomeFicheiro overwrite each other's copy there.
            fileWriter = New FileStream(line, FileMode.Create)
            lineWriter = New BinaryWriter(fileWriter)
            lineWriter.Write(dataReader.Item("Imagem"))

            lineWriter.Close()
            fileWriter.Close()
            dataReader.Close()
            connection.Close()

            ' Only the path is returned, and the written file stays in the temp folder after this
            ' method ends.
            Return line

        Else
            dataReader.Close()
            connection.Close()
            Return ""
        End If

    End Function

End Class
