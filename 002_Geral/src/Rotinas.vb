Module Rotinas
    ''' <summary>
    ''' Both the point and the comma are allowed, so either decimal separator can be typed.
    ''' </summary>
    Private Const SoNumeros As String = "0123456789.,"

    ''' <summary>
    ''' Converte o valor para uma string - Em caso de erro retorna uma string vazia
    ''' </summary>
    ''' <param name="Valor">Valor a converter</param>
    Public Function transformaEmString(ByVal Valor) As String


        Dim Valor_Saida As String = String.Empty

        Try
            Valor_Saida = Valor.ToString
        Catch ex As Exception
            Valor_Saida = ""
        End Try

        Return Valor_Saida



    End Function
    ''' <summary>
    ''' Comverte o valor para um Inteiro - Em caso de erro retorna zero
    ''' </summary>
    ''' <param name="Valor">Valor a converter</param>
    Public Function transformaEmInteiro(ByVal Valor) As Integer

        Dim Valor_Saida As Integer

        Try
            ' CInt rounds half to even with the current culture, so where '.' is the decimal
            ' separator "2.5" gives 2 and "3.5" gives 4.
            Valor_Saida = CInt(Valor.ToString)
        Catch ex As Exception
            Valor_Saida = 0
        End Try

        Return Valor_Saida

    End Function

    ''' <summary>
    ''' Devolve Verdadeiro se o caractere que lhe for enviado for um numero. No caso dos doubles, tanto a virgula como o ponto sera aceites como separadores
    ''' </summary>
    ''' <param name="cCaracter">caractere a verificar</param>
    ''' <returns>True se o caractere for um numero</returns>
    Public Function SoAceitaNumeros(ByVal cCaracter As Char) As Boolean

        ' Control characters such as Backspace are let through so that editing keys still work in
        ' a KeyPress filter.
        If Asc(cCaracter) < 32 Then
            Return True
        End If

        If Asc(cCaracter) = 127 Then
            'Alt+Del
            Return True
        End If

        ' Each character is checked on its own, so "1.2.3" passes and a full value still needs its
        ' own check.
        If InStr(SoNumeros, cCaracter) > 0 Then
            Return True
        Else

            Return False
        End If
    End Function
End Module
