Imports Geral
Imports System.Data.SqlClient
''' <summary>
''' Builds SQL Server statements as strings and runs each one through a new AcessoDados object that
''' takes its connection string from mySession. The read side totals bank-account movements from
''' MovCtb, signed open balances from Pendente, and foreign receipts, payments and accumulated
''' balances per ISO country and currency, and it also does company and bank lookups. The write side
''' manages velvovo_TES_Valores_New, which is keyed by Data and Ord. For that table it creates the
''' table, lists its dates, reads rows and totals, deletes one date, inserts rows as a batch and
''' updates a single row. Text values are wrapped in quotes after Aspas doubles their single quotes.
''' To rewrite a date that already has rows, ApagarValoresTES has to run before GravaValor_New
''' inserts the same keys.
''' </summary>
Public Class CL_Dados

    ''' <summary>
    ''' 	Devolve Valores das contas contabilísticas seleccionadas da Database.
    ''' </summary>
    Function LerValoresContas(sWhere As String, sData As String) As DataTable
        Dim sSql As String = String.Empty

        ' Sums MovCtb Valor into two columns in one pass: rows with dbcr 1 go to ValorDeb, rows
        ' with dbcr 2 go to ValorCred, and any other dbcr goes to neither. With no GROUP BY the
        ' result is always one row, and Coalesce turns a sum over no matching rows into 0 instead
        ' of NULL.
        sSql = " Select "
        sSql += " Coalesce(sum(case dbcr"
        sSql += " when 1 then"
        sSql += " Valor"
        sSql += " Else 0"
        sSql += " End ),0) As ValorDeb,"
        sSql += " Coalesce(sum(case dbcr"
        sSql += " when 2 then"
        sSql += " Valor"
        sSql += " Else 0"
        sSql += " End),0) As ValorCred"
        sSql += " From MovCtb"
        ' sWhere is pasted in as a complete predicate and the fixed conditions are joined after it
        ' with And, so it must not be empty; an empty filter produces "Where  And ..." and SQL
        ' Server rejects the statement.
        sSql += " Where " & sWhere
        sSql += " And (NAT = 2) And (STATAC <= 3)"  'Condições obrigatórias para contas de bancos.
        ' Style 102 makes SQL Server read the text as yyyy.mm.dd. The comparison is inclusive, so
        ' movements dated on that day are counted.
        sSql += " And  DataDoc <= Convert(DateTime, '" & Aspas(sData) & "', 102)"  'Até uma determinada data

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerValoresContas = ds
    End Function

    ''' <summary>
    ''' 	Pendentes de um determinado Cliente entre duas datas
    ''' </summary>
    Function LerPendentesClientes(iTpTerc As Short, sTerc As String, sDataIn As String, sDataFim As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select "
        ' Each open amount gets the sign (ABS(TPTERC - DebCred) * 2 - 1). With TPTERC 2, DebCred 1
        ' gives 1*2-1 = +1 and DebCred 2 gives 0*2-1 = -1, so for codes 1 and 2 an entry adds when
        ' the codes differ and subtracts when they match. Every Pendente query below uses the same
        ' expression.
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        sSql += " Where (TPTERC = " & iTpTerc & ") And (TPCNT = 1)"
        ' Both DataPgt bounds are inclusive and expect text in the style 102 form.
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"
        sSql += " And Terceiro='" & Aspas(sTerc) & "' "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesClientes = ds

    End Function

    ''' <summary>
    ''' 	Calculo Soma Pendentes para Clientes com ÁreaGeral igual a Datados
    ''' </summary>
    Function LerPendentesClientesDatados(iTpTerc As Short, sDataIn As String, sDataFim As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select "
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        ' Unlike LerPendentesClientes, this query has no Terceiro or TPCNT filter. The single
        ' total covers every third party of the given type whose AREAGES is 7.
        sSql += " Where (TPTERC = " & iTpTerc & ") AND (AREAGES = 7)"
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesClientesDatados = ds
    End Function

    ''' <summary>
    ''' 	Pendentes Fornecedor Resumo
    ''' </summary>
    Function LerPendentesFornResumo(iTpTerc As Short, sDataIn As String, sDataFim As String) As DataTable
        Dim sSql As String = String.Empty

        ' TOP 20 combined with the descending ORDER BY on the same signed sum keeps the 20 third
        ' parties with the largest balances; rows tied at the cut-off are picked arbitrarily.
        sSql = " Select  Top 20 Terceiro,Nome,"
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        ' The inner join drops Pendente rows whose Terceiro has no Fornec record, so those amounts
        ' never show up in the summary. Nome appears in GROUP BY because it is selected.
        sSql += " inner Join Fornec on Codigo=terceiro"
        sSql += " WHERE(TPTERC = " & iTpTerc & ") And (TPCNT = 1) "
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"
        sSql += " Group by TERCEIRO , Nome"
        sSql += " order by sum((ABS(TPTERC - DebCred) * 2 - 1)* VlPende) Desc"

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesFornResumo = ds
    End Function

    ''' <summary>
    ''' 	Pendentes Clientes Resumo
    ''' </summary>
    Function LerPendentesCliResumo(iTpTerc As Short, sDataIn As String, sDataFim As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select  Top 20 Terceiro,Nome,"
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        ' Same query as LerPendentesFornResumo, except that names come from Clientes, so only
        ' third parties present there are listed.
        sSql += " inner Join Clientes on Codigo=terceiro"
        sSql += " WHERE(TPTERC = " & iTpTerc & ") And (TPCNT = 1) "
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"
        sSql += " Group by TERCEIRO , Nome"
        sSql += " order by sum((ABS(TPTERC - DebCred) * 2 - 1)* VlPende) Desc"

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesCliResumo = ds
    End Function

    ''' <summary>
    ''' 	Pendentes de um determinado Fornecedor
    ''' </summary>
    Function LerPendentesFornecedor(iTpTerc As Short, sTerc As String, sDataIn As String, sDataFim As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select  "
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        ' Apart from the data returned, this matches LerPendentesClientes: what separates clients
        ' from suppliers here is only the iTpTerc value the caller passes.
        sSql += " WHERE(TPTERC = " & iTpTerc & ") And (TPCNT = 1) "
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"
        sSql += " And Terceiro='" & Aspas(sTerc) & "' "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesFornecedor = ds
    End Function

    ''' <summary>
    ''' 	Pendentes dos terceiros que não constam da lista indicada
    ''' </summary>
    Function LerPendentesOutros(iTpTerc As Short, sDataIn As String, sDataFim As String, sNotIn As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select  "
        sSql += " coalesce(sum((ABS(TPTERC - DebCred) * 2 - 1) * VlPende),0) As Valor"
        sSql += " From Pendente"
        sSql += " WHERE(TPTERC = " & iTpTerc & ") And (TPCNT = 1) "
        sSql += " And DataPgt >= Convert(DateTime, '" & Aspas(sDataIn) & "', 102) And DataPgt <= Convert(DateTime, '" & Aspas(sDataFim) & "', 102) "
        sSql += " And vltit=0"
        ' sNotIn is inserted verbatim after NOT IN, so it must be a complete parenthesised list of
        ' quoted codes, for example ('C1','C2'); an empty () is not valid SQL.
        sSql += " And Terceiro Not IN " & sNotIn & " "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerPendentesOutros = ds
    End Function

    ''' <summary>
    ''' 	Devolve os Valores TES para uma determinada data
    ''' </summary>
    Function LerValoresTES(sData As String) As DataTable
        Dim sSql As String = String.Empty

        ' Rows come back sorted by the Ord text, which is the second primary-key column, for the
        ' single date requested.
        sSql = " Select Data,Ord,Descr,Semana1,Semana2,Semana3,Semana4,Semana5,Tipo,Imp "
        sSql += " From velvovo_TES_Valores_New"
        sSql += " Where Data = Convert(DateTime, '" & Aspas(sData) & "', 102) Order by Ord "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerValoresTES = ds
    End Function

    ''' <summary>
    ''' 	Devolve uma linha dos Valores TES para uma data e ordem.
    ''' </summary>
    Function LerUmValorTES(sData As String, sOrd As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select * "
        sSql += " From velvovo_TES_Valores_New"
        ' Data and Ord together form the primary key created in CriaTabelas_Tes, so this returns
        ' zero or one row.
        sSql += " Where Data = Convert(DateTime, '" & Aspas(sData) & "', 102) and Ord='" & Aspas(sOrd) & "' "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerUmValorTES = ds
    End Function

    ''' <summary>
    ''' Turns each row of dtIn into its own INSERT for velvovo_TES_Valores_New, collects the
    ''' statements in a list, and hands the whole list to ExecutaSqlEmTransacao, returning its
    ''' Boolean. An empty dtIn sends an empty list.
    ''' </summary>
    Function GravaValor_New(dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim a As Boolean = False
        Dim lista As New List(Of String)

        For Each row As DataRow In dtIn.Rows
            sSql = " INSERT INTO velvovo_TES_Valores_New "
            sSql += " (Data,Ord,Descr,Semana1,Semana2,Semana3,Semana4,Semana5,Tipo,Imp)"
            sSql += " VALUES "
            ' Data is written as yyyy-MM-dd text, while Ord and Descr are quoted after Aspas.
            sSql += "('" & Format(row("Data"), "yyyy-MM-dd") & "', '" & Aspas(row("Ord").ToString) & "', '" & Aspas(row("Descr").ToString) & "' ,"
            ' Week values become quoted text with any comma replaced by a dot. Under a
            ' comma-decimal culture, 1234,56 is sent as '1234.56', which the server converts to
            ' the money column.
            sSql += " '" & Replace(row("Semana1"), ",", ".") & "','" & Replace(row("Semana2"), ",", ".") & "','" & Replace(row("Semana3"), ",", ".") & "','" & Replace(row("Semana4"), ",", ".") & "','" & Replace(row("Semana5"), ",", ".") & "',"
            ' Tipo and Imp are concatenated without quotes to match their smallint columns, so
            ' they have to hold numbers.
            sSql += "" & row("Tipo") & "," & row("Imp") & ") "

            lista.Add(sSql)
        Next


        Dim aop As New AcessoDados
        aop.ConectionString = mySession.ConnectionString.ToString
        a = aop.ExecutaSqlEmTransacao(lista)
        aop = Nothing
        Return a

    End Function

    ''' <summary>
    ''' Follows the same pattern as GravaValor_New, but targets velvovo_TES_Valores, which stores
    ''' one Valor per Data and Ord instead of five weekly columns.
    ''' </summary>
    Function GravaValor(dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim a As Boolean = False
        Dim lista As New List(Of String)

        For Each row As DataRow In dtIn.Rows
            sSql = " INSERT INTO velvovo_TES_Valores "
            sSql += " (Data,Ord,Descr,Valor,Tipo)"
            sSql += " VALUES "
            sSql += "('" & Format(row("Data"), "yyyy-MM-dd") & "', '" & Aspas(row("Ord").ToString) & "', '" & Aspas(row("Descr").ToString) & "' ,"
            sSql += " '" & Replace(row("Valor"), ",", ".") & "',"
            sSql += "" & row("Tipo") & ") "

            lista.Add(sSql)
        Next


        Dim aop As New AcessoDados
        aop.ConectionString = mySession.ConnectionString.ToString
        a = aop.ExecutaSqlEmTransacao(lista)
        aop = Nothing
        Return a

    End Function

    ''' <summary>
    ''' Adds up the five week columns over one date's rows whose Ord lies strictly between the two
    ''' limits. Because Ord is nvarchar, the bounds compare as text: with limits '100' and '200',
    ''' '150' and '1000' fall inside, while '100', '200' and '99' do not. Coalesce gives 0 per
    ''' column when nothing matches.
    ''' </summary>
    Function CalculaTotal(sLimIn As String, sLimFin As String, sData As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = "Select  coalesce(sum(Semana1),0) As Semana1,coalesce(sum(Semana2),0) As Semana2,coalesce(sum(Semana3),0) As Semana3,coalesce(sum(Semana4),0) As Semana4,coalesce(sum(Semana5),0) As Semana5"
        sSql += " From velvovo_Tes_Valores_New"
        sSql += " Where Ord >'" & Aspas(sLimIn) & "' and Ord<'" & Aspas(sLimFin) & "' and Data = Convert(DateTime, '" & Aspas(sData) & "', 102)"

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        CalculaTotal = ds
    End Function

    ''' <summary>
    ''' Builds a SELECT for the single row keyed by sData and sOrd and passes it with dtIn to
    ''' DataTable_Set, returning its Boolean. How dtIn's contents reach that row is decided inside
    ''' DataTable_Set.
    ''' </summary>
    Function AtualizaValor(dtIn As DataTable, sData As String, sOrd As String) As Boolean
        Dim sSql As String = String.Empty
        Dim a As Boolean = False


        sSql = "SELECT * "
        sSql += "From velvovo_Tes_Valores_New "
        sSql += " Where Data = Convert(DateTime, '" & Aspas(sData) & "', 102) and Ord='" & Aspas(sOrd) & "' "

        Dim ops As New AcessoDados
        ops.ConectionString = mySession.ConnectionString.ToString
        a = ops.DataTable_Set(dtIn, sSql)
        Return a


    End Function

    ''' <summary>
    ''' 	Devolve o total das contas contabilísticas seleccionadas para um ano, mês e sinal.
    ''' </summary>
    Function LerValoresContasSinal(sWhere As String, iAno As Short, iMes As Short, iSinal As Short) As DataTable
        Dim sSql As String = String.Empty

        ' Returns one row holding the sum of Valor for one ledger year and month, limited to a
        ' single dbcr value (1 or 2, as split in LerValoresContas). Coalesce gives 0 when nothing
        ' matches, and sWhere follows the same non-empty rule as in LerValoresContas.
        sSql = " Select "
        sSql += " Coalesce(sum("
        sSql += " Valor),0)"
        sSql += "  As Valor"
        sSql += " From MovCtb"
        sSql += " Where " & sWhere
        sSql += " And (NAT = 2) And (STATAC <= 3)" 'Condições obrigatórias para contas de bancos.
        sSql += " and Ano=" & iAno & " and Mes='" & iMes & "' and dbcr=" & iSinal & " "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerValoresContasSinal = ds
    End Function

    ''' <summary>
    ''' Deletes every row of one date from velvovo_TES_Valores_New and returns ExecutaSql's result.
    ''' Clearing the date this way lets GravaValor_New insert the same (Data, Ord) keys again
    ''' without breaking the primary key.
    ''' </summary>
    Function ApagarValoresTES(sData As String) As Boolean
        Dim sSql As String = String.Empty
        Dim a As Boolean = False

        sSql = "DELETE FROM velvovo_TES_Valores_New WHERE Data = Convert(DateTime, '" & Aspas(sData) & "', 102) "

        Dim ops As New AcessoDados
        ops.ConectionString = mySession.ConnectionString.ToString
        a = ops.ExecutaSql(sSql)
        ops = Nothing

        Return a


    End Function

    ''' <summary>
    ''' 	Devolve Dados da Empresa.
    ''' </summary>
    Function LerEmpresa() As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT * "
        sSql += " From Empresa"
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        LerEmpresa = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
    End Function

    ''' <summary>
    ''' 	Lista de Datas Possíveis
    ''' </summary>
    Function ListaDatas() As DataTable
        Dim sSql As String = String.Empty

        ' FORMAT returns the date as dd-MM-yyyy text, and GROUP BY Data leaves one row per stored
        ' date. Cl_Listas.DatasProc reads this column by the alias 'Data'.
        sSql = "SELECT format(Data,'dd-MM-yyyy') as 'Data' "
        sSql += " FROM velvovo_TES_Valores_New "
        sSql += " group by Data Order by Data Desc "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        ListaDatas = ds

    End Function

    ''' <summary>
    ''' Creates velvovo_TES_Valores_New with a clustered primary key on (Data, Ord), which the TES
    ''' reads and writes in this class rely on. CREATE TABLE raises an error if the table already
    ''' exists, and ExisteTabela runs the matching INFORMATION_SCHEMA count.
    ''' </summary>
    Sub CriaTabelas_Tes()

        Dim sSql As String = String.Empty
        Dim oAcessos As New AcessoDados
        oAcessos.ConectionString = mySession.ConnectionString.ToString
        sSql = "CREATE TABLE [dbo].[velvovo_TES_Valores_New]("
        sSql += " [Data] [DateTime] Not NULL,    [Ord] [nvarchar](15) Not NULL,    [Descr] [nvarchar](30) NULL,    [Semana1] [money] NULL,    [Semana2] [money] NULL,"
        sSql += " [Semana3] [money] NULL,    [Semana4] [money] NULL,    [Semana5] [money] NULL,    [Tipo] [smallint] NULL,"
        sSql += " [Imp] [smallint] NULL,"
        sSql += " Constraint [PK_velvovo_TES_Valores_New] PRIMARY KEY CLUSTERED "
        sSql += " ("
        sSql += " [Data] Asc,"
        sSql += " [Ord] ASC"
        sSql += " )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
        sSql += " ) ON [PRIMARY]"

        oAcessos.ExecutaSql(sSql)

    End Sub

    ''' <summary>
    ''' Creates the table mapping a four-character bank code (BancoSage) to CodBanco. LerRecPag
    ''' left-joins this table, so a bank missing here yields a NULL CodBanco but the row is kept.
    ''' </summary>
    Sub CriaTabelas_Cope_Bancos()

        Dim sSql As String = String.Empty
        Dim oAcessos As New AcessoDados
        oAcessos.ConectionString = mySession.ConnectionString.ToString
        sSql = "CREATE TABLE [dbo].[velvovo_COPE_Bancos]("
        sSql += " [BancoSage] [nvarchar](4) Not NULL,"
        sSql += " [CodBanco] [nvarchar](4) NULL,"
        sSql += " Constraint [PK_velvovo_COPE_Bancos] PRIMARY KEY CLUSTERED "
        sSql += " ("
        sSql += " [BancoSage] Asc"
        sSql += " )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
        sSql += " ) ON [PRIMARY]"

        oAcessos.ExecutaSql(sSql)

    End Sub
    ''' <summary>
    ''' Creates the country table keyed by a three-character Pais with a two-character CodSage. The
    ''' foreign-account queries map Paises.CodIntra to CodSage through an inner join, so countries
    ''' missing from this table drop out of their results.
    ''' </summary>
    Sub CriaTabelas_Cope_iso3166()

        Dim sSql As String = String.Empty
        Dim oAcessos As New AcessoDados
        oAcessos.ConectionString = mySession.ConnectionString.ToString
        sSql = "CREATE TABLE [dbo].[velvovo_COPE_Pais_iso3166]("
        sSql += " [Pais] [nvarchar](3) Not NULL,"
        sSql += " [Nome] [nvarchar](50) NULL,"
        sSql += " [CodSage] [nvarchar](2) NULL,"
        sSql += "  Constraint [PK_velvovo_COPE_Pais_iso3166] PRIMARY KEY CLUSTERED "
        sSql += " ("
        sSql += " [Pais] Asc"
        sSql += " )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON, OPTIMIZE_FOR_SEQUENTIAL_KEY = OFF) ON [PRIMARY]"
        sSql += " ) ON [PRIMARY]"

        oAcessos.ExecutaSql(sSql)

    End Sub

    ''' <summary>
    ''' Counts base tables with the given name in INFORMATION_SCHEMA.TABLES of the current database.
    ''' Traced through the branches: a missing count row or a count of 0 returns True, a non-zero
    ''' count returns False, and any exception returns False. The GoTo sair jumps only skip to the
    ''' end of the Try block.
    ''' </summary>
    Function ExisteTabela(sTab As String) As Boolean
        Dim dt As DataTable
        Dim sSql As String = String.Empty

        Try
            sSql = "SELECT COUNT(TABLE_CATALOG) AS Contador "
            sSql += " FROM            INFORMATION_SCHEMA.TABLES "
            sSql += " WHERE        (TABLE_TYPE = 'BASE TABLE') AND (TABLE_NAME = '" & Aspas(sTab) & "')"

            Dim op As New AcessoDados
            op.ConectionString = mySession.ConnectionString.ToString
            dt = op.DataTable_Get(sSql)

            If dt.Rows.Count = 0 Then
                ExisteTabela = True
                GoTo sair

            ElseIf dt.Rows(0).Item("Contador") = 0 Then
                ExisteTabela = True
                GoTo sair
            Else
                ExisteTabela = False

            End If


sair:
        Catch ex As Exception

            dt = Nothing
            ExisteTabela = False

        End Try


    End Function

    ''' <summary>
    ''' 	Lista de Bancos
    ''' </summary>
    Function ListaBancos() As DataTable
        Dim sSql As String = String.Empty

        ' The aliases 'Código' and 'Nome Banco' become the column headers, and Cl_Listas.Bancos
        ' reads the chosen row through the 'Código' name, so renaming that alias breaks the
        ' lookup.
        sSql = "SELECT Codigo as 'Código', Nome as 'Nome Banco' "
        sSql += " FROM Bancos "
        sSql += " Order by Codigo "

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        ListaBancos = ds

    End Function

    ''' <summary>
    ''' Reads every column of the Bancos row whose Codigo equals sCod; an unknown code gives an
    ''' empty table.
    ''' </summary>
    Function LerBanco(sCod As String) As DataTable
        Dim sSql As String = String.Empty

        sSql = " Select * "
        sSql += " From Bancos"
        sSql += " Where Codigo = '" & Aspas(sCod) & "' "


        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerBanco = ds

    End Function

    ''' <summary>
    ''' 	Recebimentos e pagamentos de clientes e fornecedores estrangeiros num mês
    ''' </summary>
    Function LerRecPag(sBnc As String, iAno As Short, iMes As Short, sPaisPrt As String) As DataTable
        Dim sSql As String = String.Empty

        ' UNION ALL stacks two result sets from DocccCab for one year and calendar month. Client
        ' documents (TpTerc 2) are tagged 'C' and supplier documents (TpTerc 1) are tagged 'F'.
        ' Both keep only areag 6 with a positive VlRegul, skip NVIAS -1, and exclude third parties
        ' whose country equals sPaisPrt. VlRegul is reported net of VlDesc, and both select lists
        ' must keep the same columns in the same order.
        sSql = " Select  c.Tpterc,c.TpDoc,c.NumDoc,c.Terceiro,c.Data,c.VlRegul-c.VlDesc as VlRegul,'C' as Tipo,c.BncEmp,c.SeriePgt,cl.NContrib,cl.Pais as 'PaisSage',c.Moeda,p.Pais,c.BNCEMP ,b.CodBanco"
        sSql += " From DocccCab As c"
        sSql += " inner Join Clientes as cl on cl.Codigo=c.Terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=cl.Pais"
        ' Paises.CodIntra is matched to the ISO table's CodSage to get p.Pais, and because the
        ' join is inner, documents from countries not mapped there are left out.
        sSql += " inner  Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " left outer join velvovo_COPE_Bancos as b ON b.BancoSage=c.BNCEMP "
        sSql += " where c.TpTerc = 2"
        sSql += " And (c.ANO = " & iAno & " ) And (MONTH(c.Data) = " & iMes & ") And (c.NVIAS <> -1) And (cl.PAIS <> '" & Aspas(sPaisPrt) & "')"
        sSql += " And c.VLRegul>0 And c.areag = 6"
        ' Only the client branch adds the natconta>0 condition.
        sSql += " And c.natconta>0"
        sSql += " union all"
        sSql += " Select c.Tpterc,c.TpDoc,c.NumDoc,c.Terceiro,c.Data,c.VlRegul-c.VlDesc as VlRegul,'F' as Tipo,c.BncEmp,c.SeriePgt,f.NContrib,f.Pais as 'PaisSage',c.Moeda,p.Pais,c.BNCEMP ,b.CodBanco"
        sSql += " From DocccCab As c"
        sSql += " inner Join Fornec as f on f.Codigo=c.Terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=f.Pais"
        sSql += " inner Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " left outer join velvovo_COPE_Bancos as b ON b.BancoSage=c.BNCEMP "
        sSql += " where c.TpTerc =1"
        sSql += " And (c.ANO = " & iAno & ") And (MONTH(c.Data) = " & iMes & ") And (c.NVIAS <>-1) And (f.PAIS <> '" & Aspas(sPaisPrt) & "')"
        sSql += " And c.VLRegul>0 And c.areag = 6"
        ' This ORDER BY sorts the combined result of both branches, using the column names of the
        ' first branch.
        sSql += "  Order by c.Data, c.TpDoc,c.SeriePgt,c.NumDoc"

        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerRecPag = ds

    End Function

    Function LerClientesAc(sBnc As String, sDataLimite As String, sPaisPrt As String) As DataTable
        Dim sSql As String = String.Empty

        ' Builds client balances per ISO country and currency strictly before sDataLimite, from
        ' two sources. The first is docgccab documents of areag 4 or 5 with positive sinalct and
        ' natconta at most 1, using TotDocMB. The second is DocccCab settlements of areag 6, using
        ' Vlregul less VlDesc. Amounts get the sign (ABS(TPTERC - SINALCT) * 2 - 1): with TPTERC
        ' 2, SINALCT 1 gives +1 and SINALCT 2 gives -1.
        sSql = " Select p.Pais,sum((ABS(c.TPTERC - c.SINALCT) * 2 - 1) *c.TotDocMB )  As Total,c.Moeda"
        sSql += " From docgccab As c"
        sSql += " inner Join Clientes cl ON cl.codigo=c.Terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=cl.Pais"
        sSql += " inner  Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " where  c.nvias <> -1 And c.tpterc = 2 And cl.Pais <>'" & Aspas(sPaisPrt) & "'"
        sSql += " And Data < Convert(DateTime, '" & Aspas(sDataLimite) & "', 102)"
        sSql += " And (c.areag = 4 Or c.areag = 5) And c.sinalct > 0 and c.natconta<=1"
        ' Grouping happens separately in each branch, so the same Pais and Moeda can appear in two
        ' rows that the caller has to add together.
        sSql += " group by p.Pais, c.Moeda"
        sSql += " union all"
        ' In this branch the sign applies only to Vlregul, and sum(c.VlDesc) is subtracted without
        ' a sign.
        sSql += " Select p.Pais,sum((ABS(c.TPTERC -c.SINALCT) * 2 - 1) * c.Vlregul)-sum(c.VlDesc)  As Total,c.Moeda"
        sSql += " From DocccCab As c"
        sSql += " inner Join Clientes as cl on cl.Codigo=c.terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=cl.Pais"
        sSql += " inner  Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " where c.tpterc = 2 And (c.NVIAS <> -1) And cl.Pais <>'" & Aspas(sPaisPrt) & "'"
        sSql += " And Data < Convert(DateTime, '" & Aspas(sDataLimite) & "', 102)"
        sSql += " And c.VLRegul > 0 And c.natconta >= 0 And c.areag = 6"
        sSql += " group by p.Pais, c.Moeda"
        sSql += " order by p.Pais, c.Moeda"



        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerClientesAc = ds

    End Function

    Function LerFornecedoresAc(sBnc As String, sDataLimite As String, sPaisPrt As String) As DataTable
        Dim sSql As String = String.Empty

        ' Mirrors LerClientesAc for suppliers (tpterc 1, joined to Fornec). With TPTERC 1 the sign
        ' reverses: SINALCT 1 gives ABS(0)*2-1 = -1 and SINALCT 2 gives +1.
        sSql = " Select p.Pais As Pais,sum((ABS(c.TPTERC - c.SINALCT) * 2 - 1) *c.TotDocMB )  As Total,c.Moeda"
        sSql += " From docgccab As c"
        sSql += " inner Join Fornec f ON f.codigo=c.Terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=f.Pais"
        sSql += " inner  Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " where Data < Convert(DateTime, '" & Aspas(sDataLimite) & "', 102) And c.nvias <> -1 And c.tpterc = 1 And f.Pais <>'" & Aspas(sPaisPrt) & "'"
        sSql += " And (c.areag = 4 Or c.areag = 5) And c.sinalct > 0 and c.natconta<=1"
        sSql += " group by p.Pais, c.Moeda"
        sSql += " union all"
        sSql += " Select p.Pais As Pais,sum((ABS(c.TPTERC -c.SINALCT) * 2 - 1) * c.Vlregul)-sum(c.VlDesc)  As Total,c.Moeda"
        sSql += " From DocccCab As c"
        sSql += " inner Join Fornec as f on f.Codigo=c.terceiro"
        sSql += " inner join Paises as pa ON pa.Cod=f.Pais"
        sSql += " inner  Join velvovo_COPE_Pais_iso3166 as p ON p.CodSage=pa.CodIntra"
        sSql += " where c.tpterc = 1 And Data < Convert(DateTime, '" & Aspas(sDataLimite) & "', 102) And (c.NVIAS <>-1) And f.Pais <>'" & Aspas(sPaisPrt) & "'"
        sSql += " And c.VLRegul > 0 And c.natconta >= 0 And areag = 6"
        sSql += " group by p.Pais, c.Moeda"
        sSql += " order by p.Pais, c.Moeda"


        Dim ds As DataTable
        Dim oOpx As New AcessoDados
        oOpx.ConectionString = mySession.ConnectionString.ToString
        ds = oOpx.DataTable_Get(sSql)
        oOpx = Nothing
        LerFornecedoresAc = ds

    End Function

    ''' <summary>
    ''' 	Duplica as plicas de um texto para o usar dentro de um literal SQL.
    ''' </summary>
    Private Function Aspas(sTexto As String) As String
        ' Doubles each single quote so the text stays inside a T-SQL string literal, so d'Ouro
        ' becomes d''Ouro. Most quoted text and dates in this class go through it, while sWhere,
        ' sNotIn and numeric values are concatenated as they are.
        Return Replace(sTexto, "'", "''")
    End Function

End Class
