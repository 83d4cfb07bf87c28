Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Public Class Cristal

    ''' <summary>
    ''' One ReportDocument serves all the steps: it is loaded, logged on, given parameter values and
    ''' printed in that order. It is then closed by Imprimir, or by ExtraiMapa when logon fails.
    ''' </summary>
    Private myMapa As New ReportDocument
    Private myNomeMapa As String
    Private ReadOnly myNomeExcel As String
    Private ReadOnly myNomePdf As String
    Private ReadOnly mySqlNomeBaseDados As String
    ''' <summary>
    ''' These credentials are applied in LigarMapa to every data source whose server name equals
    ''' mySqlServidor, so set SqlServidor, SqlUser and SqlPassword before calling ExtraiMapa.
    ''' </summary>
    Private mySqlPassword As String
    Private mySqlServidor As String
    Private mySqlUser As String


    Public WriteOnly Property NomeDoMapa() As String
        Set(ByVal Value As String)
            myNomeMapa = Value
        End Set
    End Property

    Public WriteOnly Property SqlNomeBaseDados() As String
        Set(ByVal Value As String)
        End Set
    End Property


    Public WriteOnly Property SqlPassword() As String
        Set(ByVal Value As String)
            mySqlPassword = Value
        End Set
    End Property

    Public WriteOnly Property SqlServidor() As String
        Set(ByVal Value As String)
            mySqlServidor = Value
        End Set
    End Property

    Public WriteOnly Property SqlUser() As String
        Set(ByVal Value As String)
            mySqlUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the report file set by NomeDoMapa, logs its data sources on, gives values to its
    ''' parameters and sends it to the printer. It stops at the first step that returns False, so
    ''' True means the print was issued.
    ''' </summary>
    Public Function ExtraiMapa() As Boolean

        If ExisteMapa() Then
            If LigarMapa() Then
                If AtribuirParametros() Then
                    If Imprimir() Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                myMapa.Close()
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Every parameter field receives the same single value. The function always returns True, so
    ''' ExtraiMapa never stops at this step.
    ''' </summary>
    Private Function AtribuirParametros() As Boolean

        For Each myParameters As ParameterField In myMapa.ParameterFields
            myParameters.CurrentValues.AddValue("123456789")
        Next

        Return True
    End Function

    ''' <summary>
    ''' Exports the loaded report to an Excel file on disk named by myNomeExcel and then closes the
    ''' report. Exceptions from Export are not caught here.
    ''' </summary>
    Private Function Excell() As Boolean

        Dim myExportOptions As New ExportOptions
        Dim myExcelFormatOptions As New ExcelFormatOptions
        Dim myDiskFileDestinationOptions As New DiskFileDestinationOptions

        myExportOptions.ExportFormatType = ExportFormatType.Excel
        myExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
        myDiskFileDestinationOptions.DiskFileName = myNomeExcel
        myExportOptions.DestinationOptions = myDiskFileDestinationOptions
        myMapa.Export(myExportOptions)
        myMapa.Close()

        Return True
    End Function

    ''' <summary>
    ''' Loads the report file named by NomeDoMapa. A missing or unreadable file gives False instead
    ''' of an exception.
    ''' </summary>
    Private Function ExisteMapa() As Boolean

        Try
            myMapa.Load(myNomeMapa)
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    Private Function Imprimir() As Boolean

        Try
            ' Prints one collated copy, and a start and end page of 0 prints all pages.
            myMapa.PrintToPrinter(1, True, 0, 0)
            myMapa.Close()
            Return True
        Catch ex As Exception
            myMapa.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the stored user and password to each data source of the main report and of every
    ''' subreport whose ServerName equals mySqlServidor. Connections to other servers keep the logon
    ''' saved in the report.
    ''' </summary>
    Private Function LigarMapa() As Boolean
        Dim myTabela As IConnectionInfo
        Dim myReprt As ReportDocument
        Dim sServidor As String

        Try
            ' Ligar a tabela principal do mapa
            ' loop para todas as tabellas que carregaram no mapa
            For Each myTabela In myMapa.DataSourceConnections
                sServidor = myTabela.ServerName
                ' The name must match the one saved in the report, so an alias of the same server,
                ' such as its IP address, is left unchanged.
                If sServidor = mySqlServidor Then
                    myTabela.SetLogon(mySqlUser, mySqlPassword)
                End If
            Next

            ' Ligar os sub-mapas
            For Each myReprt In myMapa.Subreports
                ' Loop para todas as tabelas 
                For Each myTabela In myReprt.DataSourceConnections
                    Dim sSqlServer As String = myTabela.ServerName
                    If sSqlServer = mySqlServidor Then
                        myTabela.SetLogon(mySqlUser, mySqlPassword)
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Exports only pages 1 to 5 of the loaded report to a PDF file on disk and then closes the
    ''' report. It returns False on an export error.
    ''' </summary>
    Private Function PDF() As Boolean


        Dim myExportOptions As New ExportOptions
        Dim myPdfFormatOptions As New PdfRtfWordFormatOptions
        Dim myDiskFileDestinationOptions As New DiskFileDestinationOptions

        Try
            myExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
            myPdfFormatOptions.FirstPageNumber = 1
            myPdfFormatOptions.LastPageNumber = 5
            myPdfFormatOptions.UsePageRange = True
            myExportOptions.ExportFormatOptions = myPdfFormatOptions
            myExportOptions.ExportDestinationType = ExportDestinationType.DiskFile

            myDiskFileDestinationOptions.DiskFileName = myNomePdf
            myExportOptions.DestinationOptions = myDiskFileDestinationOptions

            myMapa.Export(myExportOptions)
            myMapa.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
