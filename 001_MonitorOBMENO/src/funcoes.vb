' Shared helpers for the monitor service: building paths, writing daily text logs, fetching panel
' pages over HTTP, reading file versions, stopping and starting the update service, and loading
' the printers to watch. That printer list goes into impressorasmonitor as §-separated names.
' lermaquinasconfig fills it from fahmqn.xml, and carregaimpressoras fills it from the installed
' local printers. Every file path is built on diratual, and escrevelog never creates the log
' folder, so it must exist before any write.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.ServiceProcess
Imports System.Drawing.Printing
Module funcoes
    Public spooler As String = ""
    Public nomecliente As String = "ND"
    Public tipocota As Integer = 0
    Public tiposenha As Integer = 0
    ''' <summary>
    ''' Holds printer names joined by "§", such as "HP1§HP2", or "ND" once carregaimpressoras finds
    ''' only shared printers.
    ''' </summary>
    Public impressorasmonitor As String = "ND"
    Public liberado As Boolean = False
    Public tmpnome As String = "ND"
    '' SERVIÇO DE REGISTRO
    Public ipglobal As String = "http://www.servico.example/painel/"
    Public Function diratual() As String
        ' Trims any trailing separators and adds exactly one, so callers can append a file name
        ' directly, as in diratual() & "fahmqn.xml".
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
    End Function
    Public Sub logerro(ByVal titulo As String, ByVal msg As String, ByVal evento As Boolean)
        Directory.CreateDirectory(diratual() & "log") 'registro escreve antes de OnStart criar a pasta
        escrevelog("", titulo, msg)
        If evento Then EventLog.WriteEntry("VELTAREN", titulo & " - " & msg, EventLogEntryType.Error)
    End Sub
    ''' <summary>
    ''' Unlike logerro, this does not create the log folder first, so the folder must already exist.
    ''' </summary>
    Public Sub logimpressao(ByVal titulo As String, ByVal msg As String)
        escrevelog("Imp-", titulo, msg)
    End Sub
    Private Sub escrevelog(ByVal prefixo As String, ByVal titulo As String, ByVal msg As String)
        ' Day and month are not zero-padded, so day 5 of month 3 gives a name beginning "5-3-"; a
        ' new file starts each day and later writes append to it.
        Dim filname As String = "" & Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year & ".txt"
        Dim [cdate] As String = "" & Date.Now.Date & " - " & Date.Now.Hour & ":" & Date.Now.Minute & ""
        Dim sw As StreamWriter = New StreamWriter(diratual() & "log\" & prefixo & filname, True)
        sw.WriteLine([cdate] & " - " & titulo & " - " & msg)
        sw.Close()
    End Sub
    Function GetPage(ByVal pageUrl As String) As String
        Try
            Dim myPage As String = ""
            Dim wrGETURL As HttpWebRequest
            wrGETURL = WebRequest.Create(pageUrl)
            ' GetResponse throws on a timeout, a network failure or an error status, and the catch
            ' turns all of these into "ERRO".
            wrGETURL.Timeout = 10000
            wrGETURL.ProtocolVersion = Version.Parse("1.0")
            Dim objresp As HttpWebResponse = DirectCast(wrGETURL.GetResponse(), HttpWebResponse)
            Using sr As New StreamReader(objresp.GetResponseStream())
                myPage = sr.ReadToEnd()
            End Using
            objresp.Close()
            ' Both encoded spaces are decoded before every remaining "&" becomes "E", because the
            ' reverse order would turn "&#32;" into "E#32;"; for example "A&#32;B&C" gives "A
            ' BEC".
            myPage = Replace(myPage, "&#032;", " ")
            myPage = Replace(myPage, "&#32;", " ")
            myPage = Replace(myPage, "&", "E")
            Return myPage
        Catch ex As Exception
            Return "ERRO"
        End Try
    End Function
    Function GetFileVersionInfo(ByVal filename As String) As Object
        If Not File.Exists(filename) Then
            Return "0.0.0.0"
        End If
        Try
            Return Version.Parse(FileVersionInfo.GetVersionInfo(filename).FileVersion)
        Catch ex As Exception
            Return "0.0.0.0"
        End Try
    End Function
    Function paraservico() As Boolean
        Try
            Dim ServiceController As New ServiceController("OBMENOUpdateMonitor")
            ' A service that is not running counts as stopped and returns True; if the stop takes
            ' longer than 30 seconds, WaitForStatus throws and the catch returns False.
            If ServiceController.Status = ServiceControllerStatus.Running Then
                ServiceController.Stop()
                ServiceController.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                Return True
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Function iniciaservico() As Boolean
        Try
            Dim ServiceController As New ServiceController("OBMENOUpdateMonitor")
            ServiceController.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Function lermaquinasconfig() As Boolean 'Leitura da configuração das maquinas!
        Try
            Dim dados As String = ""
            Dim dirmaquinas As String = diratual() & "fahmqn.xml"
            ' A missing file returns False without logging. An empty file or one holding "ERRO" is
            ' logged and rejected. Otherwise the whole text becomes the list.
            If File.Exists(dirmaquinas) Then
                Dim objReader As New System.IO.StreamReader(dirmaquinas)
                dados = objReader.ReadToEnd
                objReader.Close()
                If dados = "" Or dados = "ERRO" Then
                    logerro("Config Maquinas", "Erro ao ler! " & dados, False)
                    Return False
                Else
                    impressorasmonitor = dados
                    logerro("Impressoras", dados, False)
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            logerro("Ex Monitor Config", ex.Message, False)
            Return False
        End Try
    End Function
    Function carregaimpressoras() As Boolean 'SALVA SOMENTE AS LOCAIS
        Try
            Dim ret As String = ""
            ' With no printers installed this returns before touching impressorasmonitor, whereas
            ' finding only shared printers resets it to "ND".
            If PrinterSettings.InstalledPrinters.Count = 0 Then Return False
            For Each impressora As String In PrinterSettings.InstalledPrinters
                ' Names containing "\\" are skipped; the printers "HP1", "\\srv\HP2" and "HP3"
                ' give "HP1§HP3".
                If Not impressora.Contains("\\") Then
                    If ret = "" Then ret = impressora Else ret = ret & "§" & impressora
                End If
            Next
            If ret = "" Then
                impressorasmonitor = "ND"
                logerro("Monitoramento", "Somente foram encontradas maquinas compartilhadas!", False)
                Return False
            End If
            impressorasmonitor = ret
            Return True
        Catch ex As Exception
            logerro("TodasImp", ex.Message, False)
            Return False
        End Try
    End Function
End Module
