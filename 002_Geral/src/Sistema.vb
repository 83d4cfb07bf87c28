' Keeps one row per application number in the isi_sistema table, holding the newest executable
' version seen, and warns the user when the running version is older than the stored one. sistema
' first calls bExisteTabela so the table exists, then reads the row for the given number. It
' compares versions as text after FormataVersao pads each part to a fixed width. GetPublicFolder
' is separate and only resolves a folder path.
Imports System.IO

Public Class Sistema
    ''' <summary>
    ''' Função que testa se existe a tabela dos logotipos e a cria se não existir
    ''' </summary>
    ''' <returns>devolve true se a verificação/criação da tabela correu bem, false em caso de erro.</returns>
    Private Function bExisteTabela(ByVal sConnection As String) As Boolean
        Dim sSQL As String = String.Empty
        Dim rsGe As DataTable
        Dim bCria As Boolean = False
        Try
            ' The count over INFORMATION_SCHEMA.TABLES is zero when no base table has this name,
            ' so the table is created only once.
            sSQL = "SELECT COUNT(TABLE_CATALOG) AS Contador "
            sSQL &= " FROM            INFORMATION_SCHEMA.TABLES "
            sSQL &= " WHERE        (TABLE_TYPE = 'BASE TABLE') AND (TABLE_NAME = 'isi_sistema')"

            Dim consulta As New AcessoDados With {.ConectionString = sConnection}
            rsGe = consulta.DataTable_Get(sSQL)
            ' An empty result is handled the same as a count of zero.
            If rsGe.Rows.Count = 0 Then
                bCria = True
            Else
                If rsGe.Rows(0).Item("Contador") = 0 Then
                    bCria = True
                End If
            End If
            rsGe = Nothing

            If bCria Then
                sSQL = " CREATE TABLE [dbo].[isi_sistema]( "
                sSQL &= "[Numero] [smallint] NOT NULL, "
                sSQL &= "[VersaoCatalogo] [int] NULL, "
                sSQL &= "[Logotipo] [image] NULL, "
                sSQL &= "[versaoEXE] [nvarchar](25) NULL, "
                ' Numero is the clustered primary key, so each application number can have only
                ' one row.
                sSQL &= "CONSTRAINT [PK_isi_sistema] PRIMARY KEY CLUSTERED "
                sSQL &= "( "
                sSQL &= "[Numero] ASC "
                sSQL &= ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
                sSQL &= " ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY] "
                consulta.ExecutaSql(sSQL)
            End If
            consulta = Nothing
            ' Returns True whether or not the table had to be created. Any exception is shown in a
            ' message box and gives False.
            Return True
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Actualiza/cria o registo da aplicaçao existe
    ''' </summary>
    ''' <param name="iNumeroAplicacao">numero do sistema Ex: 1.000</param>
    ''' <param name="sVersao">versao do sistema</param>
    ''' <returns>true ou false consoante o resultado</returns>
    Public Function sistema(ByVal iNumeroAplicacao As Integer, ByVal sVersao As String, sLigacaobd As String) As Boolean

        Dim sSQL As String = String.Empty
        Dim TabelaDados As DataTable
        Dim consulta As AcessoDados

        ' Runs before the select below so the table is in place the first time an application
        ' registers.
        bExisteTabela(sLigacaobd) '' Verifica e cria a tabela dos sistemas

        sVersao = FormataVersao(sVersao)

        sSQL = "SELECT Numero, VersaoCatalogo, versaoEXE FROM isi_sistema WHERE "
        sSQL = sSQL & " (Numero = " & iNumeroAplicacao & ")"

        consulta = New AcessoDados With {.ConectionString = sLigacaobd}
        TabelaDados = consulta.DataTable_Get(sSQL)

        ' With no row for this number yet, a new row is added with VersaoCatalogo 0 and the
        ' current version. It is passed to DataTable_Set together with the query that loaded it.
        If TabelaDados.Rows.Count = 0 Then
            Dim registo = TabelaDados.NewRow
            registo("Numero") = iNumeroAplicacao
            registo("VersaoCatalogo") = 0
            registo("versaoEXE") = sVersao
            TabelaDados.Rows.Add(registo)
            consulta.DataTable_Set(TabelaDados, sSQL)
        Else
            '' E maior a versao a actualizar ??
            If sVersao > FormataVersao(Rotinas.transformaEmString(TabelaDados.Rows(0).Item("versaoEXE"))) Then
                TabelaDados.Rows(0).Item("versaoEXE") = sVersao
                TabelaDados.AcceptChanges()
                consulta.DataTable_Set(TabelaDados, sSQL)
            ElseIf FormataVersao(Rotinas.transformaEmString(TabelaDados.Rows(0).Item("versaoEXE"))) > sVersao Then
                MsgBox("A sua versão está desactualizada." & vbNewLine & "Deve fazer o upgrade para a versão " & FormataVersao(Rotinas.transformaEmString(TabelaDados.Rows(0).Item("versaoEXE"))), MsgBoxStyle.Exclamation, "Atenção")
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The input must have at least four dot-separated parts, or the indexing throws. Val turns
    ''' non-numeric parts into 0. The first part is not padded.
    ''' </summary>
    Private Function FormataVersao(ByVal sVersao As String) As String
        Dim sVersao_aux() As String
        Dim sNewVersao As String

        If Trim(sVersao) = "" Then Return ""
        sVersao_aux = Split(sVersao, ".")

        sNewVersao = sVersao_aux(0) & "." & Format(Val(sVersao_aux(1)), "00") & "." & _
            Format(Val(sVersao_aux(2)), "000") & "." & Format(Val(sVersao_aux(3)), "0000")

        Return sNewVersao
    End Function

    ''' <summary>
    ''' Devolve a Public Folder
    ''' </summary>
    ''' <returns>string com a localização da PublicFolder</returns>
    ''' <remarks>Devolve a Public Folder</remarks>
    Public Function GetPublicFolder() As String
        Try
            Dim sLocationFolder As String = String.Empty
            '' Obtem a localização 
            ''C:\Users\Public\Desktop
            sLocationFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)
            ' The parent of the common desktop is returned, for example C:\Users\Public. On any
            ' exception, an empty string is returned.
            Return Path.GetDirectoryName(sLocationFolder)
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
