''' <summary>
''' Provides forgiving conversions that turn any value into a number, string or date and fall back
''' to a default instead of throwing. It also holds one routine that recomputes and saves
''' week-by-week category totals for a single sData value. AtualizaTotais works only through a
''' CL_Dados instance: it reads rows with CalculaTotal or LerUmValorTES, fills row 0's Semana1 to
''' Semana5 columns and saves them with AtualizaValor. Group subtotals are computed first. A carried
''' balance is then walked forward from week 1 to week 5, each week's closing figure seeding the
''' next week's opening line, so the order of the steps matters.
''' </summary>
Module RotinasComuns

    Public Function TransformaEmDouble(ByRef anything) As Double
        Dim ret As Double

        Try
            ret = Convert.ToDouble(anything)
        Catch ex As Exception
            ret = 0.0
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Convert.ToInt32 rounds fractional numbers to the nearest even integer (2.5 gives 2, 3.5
    ''' gives 4), but a string such as "2.5" fails to parse. That failure, an overflow beyond the
    ''' Integer range or any other exception leaves ret at its default of 0, since the Catch assigns
    ''' nothing.
    ''' </summary>
    Public Function TransformaEmInteiro(ByRef anything) As Integer
        Dim ret As Integer

        Try
            ret = Convert.ToInt32(anything)
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Same pattern as TransformaEmInteiro over the Long range: on any conversion exception ret
    ''' keeps its default of 0.
    ''' </summary>
    Public Function TransformaEmLong(ByRef anything) As Long
        Dim ret As Long
        Try
            ret = Convert.ToInt64(anything)
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Convert.ToString returns String.Empty for Nothing, and the initial String.Empty is also what
    ''' comes back if the conversion throws.
    ''' </summary>
    Public Function TransformaEmString(ByRef anything) As String
        Dim ret As String = String.Empty

        Try
            ret = Convert.ToString(anything)
        Catch ex As Exception

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Unlike the other helpers, dData is ByVal. A Date can never be Nothing, so assigning Nothing
    ''' stores Date.MinValue; a failed conversion is therefore detected by comparing the result with
    ''' Date.MinValue. Convert.ToDateTime also returns Date.MinValue for a Nothing input.
    ''' </summary>
    Public Function TransformaEmData(ByVal dData) As Date
        Dim ret As Date

        Try
            ret = Convert.ToDateTime(dData)
        Catch ex As Exception
            ret = Nothing
        End Try

        Return ret

    End Function


    ''' <summary>
    ''' Recomputes and saves the summary rows for sData in a fixed sequence. Each array has upper
    ''' bound 5, giving slots 0 to 5; slot 0 is unused so slot n lines up with column Semana n.
    ''' Every read goes straight to Rows(0), so each CalculaTotal or LerUmValorTES call must return
    ''' at least one row with non-null Semana values. Otherwise an exception leaves the Sub after
    ''' whatever AtualizaValor calls were already made.
    ''' </summary>
    Public Sub AtualizaTotais(ByVal sData As String)
        Dim MatrizTotalSemana(5) As Decimal
        Dim MatrizTESSemana(5) As Decimal
        Dim MatrizCartAnterior(5) As Decimal
        Dim MatrizProjecaoCartAtual(5) As Decimal
        Dim MatrizProjecaoCartReceber01(5) As Decimal
        Dim MatrizProjecaoCartReceber02(5) As Decimal
        Dim MatrizProjecaoCartReceber03(5) As Decimal
        Dim MatrizProjecaoCartReceber04(5) As Decimal

        Dim sCATS As String
        Dim sCATE As String
        Dim sCAT As String
        Dim MyTable As DataTable
        Dim dados As CL_Dados
        dados = New CL_Dados

        sCATS = "01"
        sCATE = "01_99"

        ' CalculaTotal is given the first and last category codes of group 01, and its row 0 is
        ' taken as that group's weekly totals.
        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)

        MatrizTotalSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTotalSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTotalSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTotalSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTotalSemana(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "01_99"
        MyTable.Rows(0).Item("Semana1") = MatrizTotalSemana(1)
        MyTable.Rows(0).Item("Semana2") = MatrizTotalSemana(2)
        MyTable.Rows(0).Item("Semana3") = MatrizTotalSemana(3)
        MyTable.Rows(0).Item("Semana4") = MatrizTotalSemana(4)
        MyTable.Rows(0).Item("Semana5") = MatrizTotalSemana(5)

        ' AtualizaValor saves row 0 of the given table for sData under the category code passed
        ' third; here the group 01 totals row is stored as 01_99.
        dados.AtualizaValor(MyTable, sData, sCAT)

        sCAT = "02_01_99"
        ' The per-week sum starts from the 02_01_99 row and adds the 02_02 row below. These sums
        ' are kept and reused unchanged in every later recalculation of 03_99.
        MyTable = dados.LerUmValorTES(sData, sCAT)
        MatrizTESSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTESSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTESSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTESSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTESSemana(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "02_02"
        MyTable = dados.LerUmValorTES(sData, sCAT)
        MatrizTESSemana(1) += MyTable.Rows(0).Item("Semana1")
        MatrizTESSemana(2) += MyTable.Rows(0).Item("Semana2")
        MatrizTESSemana(3) += MyTable.Rows(0).Item("Semana3")
        MatrizTESSemana(4) += MyTable.Rows(0).Item("Semana4")
        MatrizTESSemana(5) += MyTable.Rows(0).Item("Semana5")

        sCAT = "02_99"
        ' The 02_99 row itself is saved: the 02_02 row, saved under 02_99, would carry its own Ord
        ' into the key and the update would fail.
        MyTable = dados.LerUmValorTES(sData, sCAT)
        MyTable.Rows(0).Item("Semana1") = MatrizTESSemana(1)
        MyTable.Rows(0).Item("Semana2") = MatrizTESSemana(2)
        MyTable.Rows(0).Item("Semana3") = MatrizTESSemana(3)
        MyTable.Rows(0).Item("Semana4") = MatrizTESSemana(4)
        MyTable.Rows(0).Item("Semana5") = MatrizTESSemana(5)

        dados.AtualizaValor(MyTable, sData, sCAT)

        sCAT = "03_99"
        ' The 03_99 row is fetched first so that the row being overwritten and saved already
        ' carries that category's own key.
        MyTable = dados.LerUmValorTES(sData, sCAT)
        ' 03_99 for week n is the group 01 total plus the sum from 02_01_99 and 02_02 for week n;
        ' for example, 1200 and -150 give 1050.
        MatrizCartAnterior(1) = MatrizTotalSemana(1) + MatrizTESSemana(1)
        MatrizCartAnterior(2) = MatrizTotalSemana(2) + MatrizTESSemana(2)
        MatrizCartAnterior(3) = MatrizTotalSemana(3) + MatrizTESSemana(3)
        MatrizCartAnterior(4) = MatrizTotalSemana(4) + MatrizTESSemana(4)
        MatrizCartAnterior(5) = MatrizTotalSemana(5) + MatrizTESSemana(5)

        MyTable.Rows(0).Item("Semana1") = MatrizCartAnterior(1)
        MyTable.Rows(0).Item("Semana2") = MatrizCartAnterior(2)
        MyTable.Rows(0).Item("Semana3") = MatrizCartAnterior(3)
        MyTable.Rows(0).Item("Semana4") = MatrizCartAnterior(4)
        MyTable.Rows(0).Item("Semana5") = MatrizCartAnterior(5)

        sCAT = "03_99"
        dados.AtualizaValor(MyTable, sData, sCAT)

        ' Each of the four 04 subgroups is totalled over its own range and saved under its _99
        ' code. The four results are kept in their own arrays for the 04_99 sum.
        sCATS = "04_01"
        sCATE = "04_01_99"

        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)
        MatrizProjecaoCartReceber01(1) = MyTable.Rows(0).Item("Semana1")
        MatrizProjecaoCartReceber01(2) = MyTable.Rows(0).Item("Semana2")
        MatrizProjecaoCartReceber01(3) = MyTable.Rows(0).Item("Semana3")
        MatrizProjecaoCartReceber01(4) = MyTable.Rows(0).Item("Semana4")
        MatrizProjecaoCartReceber01(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "04_01_99"
        MyTable.Rows(0).Item("Semana1") = MatrizProjecaoCartReceber01(1)
        MyTable.Rows(0).Item("Semana2") = MatrizProjecaoCartReceber01(2)
        MyTable.Rows(0).Item("Semana3") = MatrizProjecaoCartReceber01(3)
        MyTable.Rows(0).Item("Semana4") = MatrizProjecaoCartReceber01(4)
        MyTable.Rows(0).Item("Semana5") = MatrizProjecaoCartReceber01(5)

        dados.AtualizaValor(MyTable, sData, sCAT)

        sCATS = "04_02"
        sCATE = "04_02_99"

        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)
        MatrizProjecaoCartReceber02(1) = MyTable.Rows(0).Item("Semana1")
        MatrizProjecaoCartReceber02(2) = MyTable.Rows(0).Item("Semana2")
        MatrizProjecaoCartReceber02(3) = MyTable.Rows(0).Item("Semana3")
        MatrizProjecaoCartReceber02(4) = MyTable.Rows(0).Item("Semana4")
        MatrizProjecaoCartReceber02(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "04_02_99"
        MyTable.Rows(0).Item("Semana1") = MatrizProjecaoCartReceber02(1)
        MyTable.Rows(0).Item("Semana2") = MatrizProjecaoCartReceber02(2)
        MyTable.Rows(0).Item("Semana3") = MatrizProjecaoCartReceber02(3)
        MyTable.Rows(0).Item("Semana4") = MatrizProjecaoCartReceber02(4)
        MyTable.Rows(0).Item("Semana5") = MatrizProjecaoCartReceber02(5)

        dados.AtualizaValor(MyTable, sData, sCAT)


        sCATS = "04_03"
        sCATE = "04_03_99"

        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)
        MatrizProjecaoCartReceber03(1) = MyTable.Rows(0).Item("Semana1")
        MatrizProjecaoCartReceber03(2) = MyTable.Rows(0).Item("Semana2")
        MatrizProjecaoCartReceber03(3) = MyTable.Rows(0).Item("Semana3")
        MatrizProjecaoCartReceber03(4) = MyTable.Rows(0).Item("Semana4")
        MatrizProjecaoCartReceber03(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "04_03_99"
        MyTable.Rows(0).Item("Semana1") = MatrizProjecaoCartReceber03(1)
        MyTable.Rows(0).Item("Semana2") = MatrizProjecaoCartReceber03(2)
        MyTable.Rows(0).Item("Semana3") = MatrizProjecaoCartReceber03(3)
        MyTable.Rows(0).Item("Semana4") = MatrizProjecaoCartReceber03(4)
        MyTable.Rows(0).Item("Semana5") = MatrizProjecaoCartReceber03(5)

        dados.AtualizaValor(MyTable, sData, sCAT)

        sCATS = "04_04"
        sCATE = "04_04_99"

        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)
        MatrizProjecaoCartReceber04(1) = MyTable.Rows(0).Item("Semana1")
        MatrizProjecaoCartReceber04(2) = MyTable.Rows(0).Item("Semana2")
        MatrizProjecaoCartReceber04(3) = MyTable.Rows(0).Item("Semana3")
        MatrizProjecaoCartReceber04(4) = MyTable.Rows(0).Item("Semana4")
        MatrizProjecaoCartReceber04(5) = MyTable.Rows(0).Item("Semana5")

        sCAT = "04_04_99"
        MyTable.Rows(0).Item("Semana1") = MatrizProjecaoCartReceber04(1)
        MyTable.Rows(0).Item("Semana2") = MatrizProjecaoCartReceber04(2)
        MyTable.Rows(0).Item("Semana3") = MatrizProjecaoCartReceber04(3)
        MyTable.Rows(0).Item("Semana4") = MatrizProjecaoCartReceber04(4)
        MyTable.Rows(0).Item("Semana5") = MatrizProjecaoCartReceber04(5)

        dados.AtualizaValor(MyTable, sData, sCAT)

        ' 04_99 per week is the sum of the four subgroup totals, e.g. 100 + 250 + 0 + 50 = 400 for
        ' week 1. These values are not recomputed later, so the rest of the routine uses them as
        ' they stand here.
        MatrizProjecaoCartAtual(1) = MatrizProjecaoCartReceber01(1) + MatrizProjecaoCartReceber02(1) + MatrizProjecaoCartReceber03(1) + MatrizProjecaoCartReceber04(1)
        MatrizProjecaoCartAtual(2) = MatrizProjecaoCartReceber01(2) + MatrizProjecaoCartReceber02(2) + MatrizProjecaoCartReceber03(2) + MatrizProjecaoCartReceber04(2)
        MatrizProjecaoCartAtual(3) = MatrizProjecaoCartReceber01(3) + MatrizProjecaoCartReceber02(3) + MatrizProjecaoCartReceber03(3) + MatrizProjecaoCartReceber04(3)
        MatrizProjecaoCartAtual(4) = MatrizProjecaoCartReceber01(4) + MatrizProjecaoCartReceber02(4) + MatrizProjecaoCartReceber03(4) + MatrizProjecaoCartReceber04(4)
        MatrizProjecaoCartAtual(5) = MatrizProjecaoCartReceber01(5) + MatrizProjecaoCartReceber02(5) + MatrizProjecaoCartReceber03(5) + MatrizProjecaoCartReceber04(5)

        sCAT = "04_99"

        MyTable = dados.LerUmValorTES(sData, sCAT)
        MyTable.Rows(0).Item("Semana1") = MatrizProjecaoCartAtual(1)
        MyTable.Rows(0).Item("Semana2") = MatrizProjecaoCartAtual(2)
        MyTable.Rows(0).Item("Semana3") = MatrizProjecaoCartAtual(3)
        MyTable.Rows(0).Item("Semana4") = MatrizProjecaoCartAtual(4)
        MyTable.Rows(0).Item("Semana5") = MatrizProjecaoCartAtual(5)

        dados.AtualizaValor(MyTable, sData, sCAT)

        sCAT = "05_99"

        MyTable = dados.LerUmValorTES(sData, sCAT)
        ' 05_99 is 03_99 minus 04_99 per week; with the figures above, week 1 gives 1050 - 400 =
        ' 650.
        MyTable.Rows(0).Item("Semana1") = MatrizCartAnterior(1) - MatrizProjecaoCartAtual(1)
        MyTable.Rows(0).Item("Semana2") = MatrizCartAnterior(2) - MatrizProjecaoCartAtual(2)
        MyTable.Rows(0).Item("Semana3") = MatrizCartAnterior(3) - MatrizProjecaoCartAtual(3)
        MyTable.Rows(0).Item("Semana4") = MatrizCartAnterior(4) - MatrizProjecaoCartAtual(4)
        MyTable.Rows(0).Item("Semana5") = MatrizCartAnterior(5) - MatrizProjecaoCartAtual(5)

        sCAT = "05_99"
        dados.AtualizaValor(MyTable, sData, sCAT)


        ' AtualizaSaldo

        Dim dSaldo As Decimal
        Dim sValor As String
        Dim TabelaCategoria As DataTable

        ' From here on, the week 1 closing figure is carried forward. The 650 from the example
        ' goes into Semana2 of 01_01, and only that column is changed before saving. Semana1 of
        ' 01_01 is never written by this routine.
        dSaldo = MatrizCartAnterior(1) - MatrizProjecaoCartAtual(1)
        sValor = "01_01"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana2") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)


        sCATS = "01"
        sCATE = "01_99"
        ' Group 01 is totalled again after the 01_01 update. Only the week 2 column of the result
        ' is written to 01_99 below.
        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)

        MatrizTotalSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTotalSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTotalSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTotalSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTotalSemana(5) = MyTable.Rows(0).Item("Semana5")

        dSaldo = MatrizTotalSemana(2)
        sValor = "01_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana2") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        ' All five weeks are recomputed, but this block saves only slot 2. The sums from the start
        ' of the routine are reused, and the 04 projection totals stay as computed above.
        MatrizCartAnterior(1) = MatrizTotalSemana(1) + MatrizTESSemana(1)
        MatrizCartAnterior(2) = MatrizTotalSemana(2) + MatrizTESSemana(2)
        MatrizCartAnterior(3) = MatrizTotalSemana(3) + MatrizTESSemana(3)
        MatrizCartAnterior(4) = MatrizTotalSemana(4) + MatrizTESSemana(4)
        MatrizCartAnterior(5) = MatrizTotalSemana(5) + MatrizTESSemana(5)


        dSaldo = MatrizCartAnterior(2)
        sValor = "03_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana2") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        ' If 03_99 week 2 comes back as 850 and 04_99 week 2 is 300, then 550 is saved here. The
        ' same value seeds week 3 in the next block.
        dSaldo = MatrizCartAnterior(2) - MatrizProjecaoCartAtual(2)
        sValor = "05_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana2") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        'AtualizaSemana03 
        dSaldo = MatrizCartAnterior(2) - MatrizProjecaoCartAtual(2)
        ' Week 3 repeats the week 2 steps one column later: the week 2 closing value goes into
        ' 01_01 Semana3. Group 01 is then reread, and 01_99, 03_99 and 05_99 receive their Semana3
        ' values.
        sValor = "01_01"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana3") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        sCATS = "01"
        sCATE = "01_99"
        ' The reread must follow the 01_01 save above, because the Semana3 values written next are
        ' taken from this result.
        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)

        MatrizTotalSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTotalSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTotalSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTotalSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTotalSemana(5) = MyTable.Rows(0).Item("Semana5")

        dSaldo = MatrizTotalSemana(3)
        sValor = "01_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana3") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        MatrizCartAnterior(1) = MatrizTotalSemana(1) + MatrizTESSemana(1)
        MatrizCartAnterior(2) = MatrizTotalSemana(2) + MatrizTESSemana(2)
        MatrizCartAnterior(3) = MatrizTotalSemana(3) + MatrizTESSemana(3)
        MatrizCartAnterior(4) = MatrizTotalSemana(4) + MatrizTESSemana(4)
        MatrizCartAnterior(5) = MatrizTotalSemana(5) + MatrizTESSemana(5)

        dSaldo = MatrizCartAnterior(3)
        sValor = "03_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana3") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        dSaldo = MatrizCartAnterior(3) - MatrizProjecaoCartAtual(3)
        sValor = "05_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana3") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        'AtualizaSemana04
        dSaldo = MatrizCartAnterior(3) - MatrizProjecaoCartAtual(3)
        ' Week 4 repeats the pattern with week 3's closing value. Weeks must run in ascending
        ' order so that each opening figure has already been saved.
        sValor = "01_01"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana4") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        sCATS = "01"
        sCATE = "01_99"
        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)

        MatrizTotalSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTotalSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTotalSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTotalSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTotalSemana(5) = MyTable.Rows(0).Item("Semana5")

        dSaldo = MatrizTotalSemana(4)
        sValor = "01_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana4") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        MatrizCartAnterior(1) = MatrizTotalSemana(1) + MatrizTESSemana(1)
        MatrizCartAnterior(2) = MatrizTotalSemana(2) + MatrizTESSemana(2)
        MatrizCartAnterior(3) = MatrizTotalSemana(3) + MatrizTESSemana(3)
        MatrizCartAnterior(4) = MatrizTotalSemana(4) + MatrizTESSemana(4)
        MatrizCartAnterior(5) = MatrizTotalSemana(5) + MatrizTESSemana(5)

        dSaldo = MatrizCartAnterior(4)
        sValor = "03_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana4") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        dSaldo = MatrizCartAnterior(4) - MatrizProjecaoCartAtual(4)
        sValor = "05_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana4") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        'AtualizaSemana05
        dSaldo = MatrizCartAnterior(4) - MatrizProjecaoCartAtual(4)
        ' Week 5 ends the chain. Its 05_99 value is saved but carried nowhere, since there is no
        ' Semana6 column.
        sValor = "01_01"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana5") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        sCATS = "01"
        sCATE = "01_99"
        MyTable = dados.CalculaTotal(sCATS, sCATE, sData)

        MatrizTotalSemana(1) = MyTable.Rows(0).Item("Semana1")
        MatrizTotalSemana(2) = MyTable.Rows(0).Item("Semana2")
        MatrizTotalSemana(3) = MyTable.Rows(0).Item("Semana3")
        MatrizTotalSemana(4) = MyTable.Rows(0).Item("Semana4")
        MatrizTotalSemana(5) = MyTable.Rows(0).Item("Semana5")

        dSaldo = MatrizTotalSemana(5)
        sValor = "01_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana5") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        MatrizCartAnterior(1) = MatrizTotalSemana(1) + MatrizTESSemana(1)
        MatrizCartAnterior(2) = MatrizTotalSemana(2) + MatrizTESSemana(2)
        MatrizCartAnterior(3) = MatrizTotalSemana(3) + MatrizTESSemana(3)
        MatrizCartAnterior(4) = MatrizTotalSemana(4) + MatrizTESSemana(4)
        MatrizCartAnterior(5) = MatrizTotalSemana(5) + MatrizTESSemana(5)

        dSaldo = MatrizCartAnterior(5)
        sValor = "03_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana5") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

        dSaldo = MatrizCartAnterior(5) - MatrizProjecaoCartAtual(5)
        sValor = "05_99"
        TabelaCategoria = dados.LerUmValorTES(sData, sValor)
        TabelaCategoria.Rows(0).Item("Semana5") = dSaldo
        dados.AtualizaValor(TabelaCategoria, sData, sValor)

    End Sub

End Module
