' Lets the user pick a SQL Server instance, sign in with a SQL login and choose a user database,
' then hides itself so the caller can read the choice. On load the form is centred, servers found
' on the network fill the server list, and any values the caller placed in the public fields are
' shown again. The database list is filled by querying the server's master catalogue, either when
' the password box is left or when saved values are restored. Saida records whether the form was
' confirmed (1) or cancelled (-1).
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class frmSql

    ''' <summary>
    ''' Starts at -1, so reading it before either button is pressed gives the same result as
    ''' cancelling.
    ''' </summary>
    Public Saida As Integer = -1
    ''' <summary>
    ''' The caller sets these four before showing the form to prefill it; the form itself only reads
    ''' them.
    ''' </summary>
    Public sServidor As String = String.Empty
    Public sUser As String = String.Empty
    Public sPassword As String = String.Empty
    Public sBaseDados As String = String.Empty

    Private Sub btConfirmar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                  Handles btConfirmar.Click
        ' Hide rather than Close keeps the instance and its controls alive, so the caller can
        ' still read Saida and the entered values.
        Saida = 1
        Me.Hide()
    End Sub

    Private Sub btSair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSair.Click
        Saida = -1
        Me.Hide()
    End Sub

    Private Sub campo_password_KeyDown(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.KeyEventArgs) _
                                       Handles campo_password.KeyDown

        ' Enter acts like Tab and moves focus to the next control in tab order.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub campo_password_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles campo_password.TextChanged

    End Sub

    Private Sub campo_password_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles campo_password.Validated

        ' Leaving the password box is when server, user and password are all present, so the
        ' database list is reloaded here.
        GetDatabaseNames()

    End Sub

    Private Sub campo_username_KeyDown(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.KeyEventArgs) _
                                       Handles campo_username.KeyDown
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub campo_username_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles campo_username.TextChanged

    End Sub

    ''' <summary>
    ''' Returns False only if restoring the saved values fails; a failed network browse still
    ''' returns True.
    ''' </summary>
    Private Function CarregaComboServidor() As Boolean
        Dim dt As DataTable

        Try
            Me.cb_Servidor.Items.Clear()
            dt = SqlDataSourceEnumerator.Instance.GetDataSources

            For Each r In dt.Rows

                ' A default instance is listed by server name alone, and a named one as
                ' server\instance, e.g. SRV01 with SQLEXPRESS gives SRV01\SQLEXPRESS.
                If (r("InstanceName").ToString = "") Then
                    cb_Servidor.Items.Add(r("ServerName"))
                Else
                    cb_Servidor.Items.Add(r("ServerName").ToString & "\" & _
                                          r("InstanceName").ToString)
                End If

            Next

            dt = Nothing
            If cb_Servidor.Items.Count > 0 Then cb_Servidor.SelectedIndex = 0
        Catch Exp As System.Exception
            ' A failed server browse must not hide the saved values below.
            dt = Nothing
        End Try

        Try
            ' Saved values are restored only when a non-blank server name was supplied.
            If sServidor.Trim() > "" Then

                cb_Servidor.Text = sServidor
                campo_username.Text = sUser
                campo_password.Text = sPassword
                ' The list is loaded before the saved database name is set, so that name is
                ' written over the freshly loaded items.
                GetDatabaseNames()
                cb_BaseDeDados.Text = sBaseDados

            End If

            CarregaComboServidor = True

        Catch Exp As System.Exception
            dt = Nothing
            CarregaComboServidor = False
        End Try
    End Function

    Private Sub cb_Servidor_KeyDown(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.KeyEventArgs) _
                                    Handles cb_Servidor.KeyDown
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub cb_Servidor_SelectedIndexChanged(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles cb_Servidor.SelectedIndexChanged

    End Sub

    Private Sub frmSQL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Integer division centres the form, e.g. a working area 1040 high and a form 300 high
        ' give Top = 520 - 150 = 370.
        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - Me.Height \ 2
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width \ 2

        CarregaComboServidor()

    End Sub

    Private Function GetDatabaseNames()
        'Building the connectionstream With String builder
        Dim cn_builder As New System.Text.StringBuilder()

        cn_builder.Append("data source=").Append(cb_Servidor.Text)
        ' Connecting to master lets the list be read before any user database is chosen.
        cn_builder.Append("; initial catalog=").Append("MASTER")
        cn_builder.Append("; persist security info=True; Application Name=" + My.Application.Info.ProductName + ";")

        cn_builder.Append("user id=").Append(campo_username.Text)
        cn_builder.Append("; password=").Append(campo_password.Text)

        Dim ConexionString As String = cn_builder.ToString()
        If Not String.IsNullOrWhiteSpace(ConexionString) Then

            ' A wrong login or an unreachable server is shown, and the list stays as it was.
            Try
                Using conexao As New SqlConnection(ConexionString)
                    conexao.Open()

                    Dim StrComando As String
                    ' The four system databases are left out and the rest come back sorted by
                    ' name.
                    StrComando = "Select  Name From master.sys.databases Where Name Not In('master','tempdb','model','msdb') order by name;  "

                    Using comando As New SqlCommand

                        comando.Connection = conexao
                        comando.CommandType = Data.CommandType.Text
                        comando.CommandText = StrComando

                        Using dr = comando.ExecuteReader
                            ' The list is cleared only after the query has returned a reader, so a
                            ' failed connection leaves the previous items.
                            cb_BaseDeDados.Items.Clear()
                            Do While dr.Read()

                                cb_BaseDeDados.Items.Add(dr.GetString(0))

                            Loop
                        End Using
                    End Using

                    conexao.Close()

                End Using
            Catch ex As Exception
                MsgBox(ex.Message.ToString, MsgBoxStyle.Critical, "Ligação ao servidor SQL")
                ' On failure the message is shown and False is returned.
                Return False
            End Try
        End If

        Return True

    End Function

    Private Sub Titulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Titulo_Servidor.Click

    End Sub

End Class
