''' <summary>
''' Holds the shared session object, application name and number constants, and alert box colours.
''' </summary>
Module Variaveis
    Public Const sNomeAplicacao As String = "Adm Tools"
    Public mySession As cl_sessao
    Public Const iNumeroAplicacao As Integer = 63

    Public myboxAlertBackColor As Color = Color.FromArgb(0, 115, 198)
    Public myboxAlertForeColor As Color = Color.White
End Module
