''' <summary>
''' Looks up a bank by code through the DataTable returned by CL_Dados.LerBanco, and returns a list
''' holding "1" and the first row's Nome, or only "0" when no row comes back.
''' </summary>
Public Class Cl_Validacoes
    Public Function Bancos(sCod As String) As List(Of String)
        Dim dtBanco As DataTable
        Dim Lista As New List(Of String)
        Dim dadosBanco As New CL_Dados

        dtBanco = dadosBanco.LerBanco(sCod)

        If dtBanco.Rows.Count > 0 Then
            Lista.Add("1")
            Lista.Add(CStr(dtBanco.Rows(0).Item("Nome")))
        Else
            Lista.Add("0")
        End If

        dadosBanco = Nothing

        Bancos = Lista

    End Function

End Class
