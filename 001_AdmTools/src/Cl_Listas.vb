Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Grouping
Imports System.Data.SqlClient

''' <summary>
''' Shows selection lists filled from CL_Dados queries and returns the key of the chosen row: either
''' a processed date from ListaDatas or a bank code from ListaBancos. Each method fills a
''' Geral.Lista with the table, sets window and column widths, shows the list, and reads one named
''' column from the returned record. Any exception along the way makes the result an empty string.
''' </summary>
Public Class Cl_Listas
    ''' <summary>
    ''' 	Listar Datas processadas
    ''' </summary>
    Function DatasProc() As String
        Dim aOp As New CL_Dados
        Dim ds As New DataTable
        Dim sResp As String = String.Empty
        Dim sNew As String = String.Empty
        Dim oRec As Record

        Dim lista As New Geral.Lista
        Try

            ds = aOp.ListaDatas()
            lista.Titulo = "Lista Datas Proc."
            lista.LarguraDaJanela = 355
            lista.Lista_Prepara(ds)
            lista.Grelha.TableDescriptor.Columns(0).Width = 300
            oRec = lista.Lista_Mostra()
            sResp = oRec.GetValue("Data").ToString
        Catch ex As Exception
            sResp = ""
        End Try

        lista = Nothing
        aOp = Nothing
        Return sResp
    End Function

    ''' <summary>
    ''' 	Listar Bancos
    ''' </summary>
    Function Bancos() As String
        Dim aOp As New CL_Dados
        Dim ds As New DataTable
        Dim sResp As String = String.Empty
        Dim sNew As String = String.Empty
        Dim oRec As Record

        Dim lista As New Geral.Lista
        Try

            ds = aOp.ListaBancos()
            lista.Titulo = "Lista Bancos"
            lista.LarguraDaJanela = 355
            lista.Lista_Prepara(ds)
            lista.Grelha.TableDescriptor.Columns(0).Width = 80
            lista.Grelha.TableDescriptor.Columns(1).Width = 220
            oRec = lista.Lista_Mostra()
            ' "Código" must match the alias in ListaBancos, just as "Data" matches the alias in
            ' ListaDatas; otherwise the read fails and an empty string is returned.
            sResp = oRec.GetValue("Código").ToString
        Catch ex As Exception
            sResp = ""
        End Try

        lista = Nothing
        aOp = Nothing
        Return sResp

    End Function
End Class
