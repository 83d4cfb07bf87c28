' A settings form that shows five connection values and edits them: the program path, the log
' path, the company, the user and the password. On load, a cl_Sage100c instance is pointed at the
' file named by FicheiroIni, reads that file, and its values fill the text boxes. On confirm, a
' second instance takes the box values and writes them back, and then the form closes. Both folder
' buttons share one directory dialog.
Imports System.IO

Public Class Sage100C

#Region "Variáveis"

    ''' <summary>
    ''' Path of the settings file. It stays empty unless the caller assigns FicheiroIni before the
    ''' form loads, because loading reads it straight away.
    ''' </summary>
    Private myFicheiroIni As String = String.Empty
#End Region
#Region "Propriedades"

    WriteOnly Property FicheiroIni() As String
        Set(ByVal value As String)
            myFicheiroIni = value
        End Set
    End Property
#End Region
#Region "Rotinas"

    Private Sub PreparaEcran()
        Dim MinhaClasse As New Geral.cl_Sage100c
        With MinhaClasse
            .FicheiroIni = myFicheiroIni
            .Ler()
            tb_Percurso.Text = .PercursoSage
            tb_Log.Text = .PercursoLog
            tb_Empresa.Text = .Empresa
            tb_Utilizador.Text = .User
            tb_Password.Text = .Password
        End With
    End Sub
    ''' <summary>
    ''' Builds a new cl_Sage100c instead of reusing the one from loading, so FicheiroIni is set
    ''' again before the values and Escrever. The save then targets the same file that was read.
    ''' </summary>
    Private Sub Gravar()
        Dim MinhaClasse As New Geral.cl_Sage100c
        With MinhaClasse
            .FicheiroIni = myFicheiroIni
            .PercursoSage = tb_Percurso.Text
            .PercursoLog = tb_Log.Text
            .Empresa = tb_Empresa.Text
            .User = tb_Utilizador.Text
            .Password = tb_Password.Text
            .Escrever()
        End With
    End Sub

#End Region
#Region "Formulário"

    Private Sub Sage100C_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PreparaEcran()
    End Sub
#End Region
#Region "Controlos"

    Private Sub bt_Sage_Click(sender As Object, e As EventArgs) Handles bt_Sage.Click
        ' Each time, the picker opens at a fixed folder with the new-folder button hidden. The
        ' dialog instance is shared, so these settings carry over to the log picker if it is
        ' opened afterwards.
        EscolheDirectoria.SelectedPath = "C:\Users\All Users\Sage\2070\100c"
        EscolheDirectoria.ShowNewFolderButton = False
        If EscolheDirectoria.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tb_Percurso.Text = EscolheDirectoria.SelectedPath
        End If
    End Sub
    Private Sub bt_Log_Click(sender As Object, e As EventArgs) Handles bt_Log.Click
        ' The log folder, picked in the same dialog. Cancelling leaves the current path unchanged.
        If EscolheDirectoria.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tb_Log.Text = EscolheDirectoria.SelectedPath
        End If
    End Sub
    ''' <summary>
    ''' Closes without calling Gravar, so edits in the boxes are dropped.
    ''' </summary>
    Private Sub bt_Sair_Click(sender As Object, e As EventArgs) Handles bt_Sair.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the settings before closing. If Gravar throws, Close is never reached and the form
    ''' stays open.
    ''' </summary>
    Private Sub bt_Confirmar_Click(sender As Object, e As EventArgs) Handles bt_Confirmar.Click
        Gravar()
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
        Dim directoria As String = "C:\"
        ' FirstOrDefault gives Nothing when no file with that name is found under the folder.
        Dim ficheiro As String = Directory.GetFiles(directoria, "100C.win", SearchOption.AllDirectories).FirstOrDefault
        MsgBox(ficheiro)
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(
            ":\Users\All Users\Sage\", Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "100C.win")
            MsgBox(foundFile)
        Next
    End Sub


#End Region

End Class
