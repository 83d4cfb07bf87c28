''' <summary>
''' Lets the user review and change the SQL settings kept in an ini file. The server, database, user
''' and password are read from its SQL section, the password is decoded with Base.Desencripta, and
''' the values are preloaded into frmSql, which is shown modally. Only when the dialog ends with a
''' Saida other than -1 are the edited values written back, with the password encoded again by
''' Base.Encripta, and the method returns True. Otherwise the file is left untouched and the method
''' returns False.
''' </summary>
Public Class cl_SqlConnection

    Public Function Connection_Show(ByVal sFicheiroIni As String) As Boolean

        Dim sServer As String = String.Empty
        Dim sDatabase As String = String.Empty
        Dim sUser As String = String.Empty
        Dim sPassword As String = String.Empty
        Dim spassWordEncripted As String = String.Empty
        Dim myini As New Geral.ini
        myini.FicheiroIni = sFicheiroIni

        Dim [myBase] As New Geral.Base

        sServer = myini.Ler("SQL", "Servidor", False)
        sDatabase = myini.Ler("SQL", "Empresa", False)
        sUser = myini.Ler("SQL", "Username", False)
        spassWordEncripted = myini.Ler("SQL", "Password", False)
        sPassword = [myBase].Desencripta(spassWordEncripted)

        Dim myfrmSql As New frmSql With {
            .sServidor = sServer,
            .sUser = sUser,
            .sPassword = sPassword,
            .sBaseDados = sDatabase
        }
        myfrmSql.ShowDialog()
        ' True when the user confirmed, False when the dialog was left with Sair.
        Connection_Show = myfrmSql.Saida <> -1
        If myfrmSql.Saida <> -1 Then
            myini.Escrever("SQL", "Servidor", myfrmSql.cb_Servidor.Text.ToString, False)
            myini.Escrever("SQL", "Empresa", myfrmSql.cb_BaseDeDados.Text.ToString, False)
            myini.Escrever("SQL", "Username", myfrmSql.campo_username.Text.ToString, False)
            myini.Escrever("SQL", "Password", [myBase].Encripta(myfrmSql.campo_password.Text.ToString), False)
        End If

        myini = Nothing
        myfrmSql = Nothing
        [myBase] = Nothing

        Return Connection_Show

    End Function


End Class
