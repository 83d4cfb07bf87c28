''' <summary>
''' The settings dialogs of the library: eMail (frmMailConfig) and Api 100C (Sage100C).
''' </summary>
Public Class DefinicoesTests
    Inherits Teste

    <Fact>
    Public Sub Sage100c_GravaLeEConfirmarOuSair()
        Dim sFicheiro As String = Path.Combine(Ajuda.PastaTemporaria(), "s.isi")
        ' Every setting is filled, so the read-back compares all five.
        Dim oDef As New Geral.cl_Sage100c With {.FicheiroIni = sFicheiro, .PercursoSage = "/opt/sage", .PercursoLog = "/var/log/s", .Empresa = "DEMO", .User = "admin", .Password = "chave"}
        oDef.Escrever()
        ' The password must not appear in plain text in the file.
        Assert.DoesNotContain("chave", File.ReadAllText(sFicheiro))
        Dim oLida As New Geral.cl_Sage100c With {.FicheiroIni = sFicheiro}
        oLida.Ler()
        Assert.Equal({"/opt/sage", "/var/log/s", "DEMO", "admin", "chave"}, {oLida.PercursoSage, oLida.PercursoLog, oLida.Empresa, oLida.User, oLida.Password})

        ' Sair leaves the file as it was; Confirmar saves what the dialog shows.
        Dim sAntes As String = File.ReadAllText(sFicheiro)
        Dim sVisto As String = Nothing
        ' The handler is armed before ShowDialog, which blocks; the timer then runs it on the form
        ' once it shows.
        Ajuda.QuandoAbrir(Of Geral.Sage100C)(Sub(f)
                                                 ' When it shows, the form already holds the user and
                                                 ' password read from FicheiroIni.
                                                 sVisto = f.tb_Utilizador.Text & "|" & f.tb_Password.Text
                                                 f.tb_Empresa.Text = "OUTRA"
                                                 ' Sair after editing Empresa: the file must stay
                                                 ' exactly as it was.
                                                 f.bt_Sair.PerformClick()
                                             End Sub)
        Using oForm As New Geral.Sage100C With {.FicheiroIni = sFicheiro}
            oForm.ShowDialog()
        End Using
        Assert.Equal("admin|chave", sVisto)
        Assert.Equal(sAntes, File.ReadAllText(sFicheiro))

        ' The button beside Percurso Log picks the folder; Cancel keeps what is typed.
        Dim sPastaLog As String = Ajuda.PastaTemporaria()
        Dim sDepoisDeCancelar As String = Nothing
        Ajuda.QuandoAbrir(Of Geral.Sage100C)(Sub(f)
                                                 f.tb_Empresa.Text = "OUTRA"
                                                 f.EscolheDirectoria.SelectedPath = sPastaLog
                                                 ' The folder dialog is modal inside bt_Log's click,
                                                 ' so each answer is armed just before its click;
                                                 ' Cancel must leave tb_Log at /var/log/s.
                                                 Ajuda.QuandoAbrir(Of Form)(Sub(d) d.CancelButton.PerformClick(), "DialogForm")
                                                 f.bt_Log.PerformClick()
                                                 sDepoisDeCancelar = f.tb_Log.Text
                                                 ' OK takes the SelectedPath set above into tb_Log.
                                                 Ajuda.QuandoAbrir(Of Form)(Sub(d) d.AcceptButton.PerformClick(), "DialogForm")
                                                 f.bt_Log.PerformClick()
                                                 ' Confirmar saves Empresa OUTRA and the chosen
                                                 ' folder; the password, never edited, must read back
                                                 ' unchanged.
                                                 f.bt_Confirmar.PerformClick()
                                             End Sub)
        Using oForm As New Geral.Sage100C With {.FicheiroIni = sFicheiro}
            oForm.ShowDialog()
        End Using
        oLida.Ler()
        Assert.Equal("OUTRA", oLida.Empresa)
        Assert.Equal("/var/log/s", sDepoisDeCancelar)
        Assert.Equal(sPastaLog, oLida.PercursoLog)
        Assert.Equal("chave", oLida.Password)
    End Sub
End Class
