' Keeps shared login, proxy, client and printer state in module-level globals and fills it from
' local files and HTTP lookups. lerproxy loads proxy settings that GetPage applies to its requests
' when they are set. lerchave reads the stored key into chavecliente, and infochave sends that key
' to the server and sets nomecliente and the siscota, sissenha and tipocliente flags.
' carregaclientes then uses nomecliente to fetch a list into clientes.txt, so the key must be read
' and validated first. Printer names come from fahmqn.xml or from local printers, and logerro
' writes dated log files under the log folder.
Imports System.Diagnostics
Imports System.Threading
Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Net
Imports System.Printing
Imports System.ServiceProcess
Imports System.Drawing.Printing
Partial Module funcoes
    Public usuario As String = ""
    Public senha As String = ""
    Public nomeusuario As String = "ND"
    Public us As Boolean = False
    '' PROXY
    Public endproxy As String = "ND"
    Public userproxy As String = "ND"
    Public passproxy As String = "ND"
    '' UNIDADES
    Public tipocliente As Boolean = False
    ''' <summary>
    ''' Set by infochave from the server reply and sent by carregaclientes as the id, so it stays
    ''' "ND" until a key has been validated.
    ''' </summary>
    Public nomecliente As String = "ND"
    Public chavecliente As String = "ND"
    Public siscota As Boolean = False
    Public sissenha As Boolean = False
    ''' <summary>
    ''' Printer names joined with "§", filled from fahmqn.xml by lermaquinasconfig or from local
    ''' printers by carregaimpressoras; it is "ND" when only shared printers exist.
    ''' </summary>
    Public impressorasmonitor As String = "ND"
    Public autenticado As Boolean = False
    '' SERVIÇO DE REGISTRO
    Public ipglobal As String = "http://www.servico.example/painel/"
    Sub carregaclientes()
        Try
            ' An existing list is deleted and the code waits two seconds before downloading, so a
            ' failed download leaves no clientes.txt rather than a stale one.
            If File.Exists(diratual() & "clientes.txt") Then
                File.Delete(diratual() & "clientes.txt")
                System.Threading.Thread.Sleep(2000)
            ElseIf File.Exists(diratual() & "clientes.txt") Then
                Exit Sub
            End If
            Dim valor As String = GetPage("http://www.servico.example/painel/clientes.php?id=" & nomecliente)
            ' GetPage reports any failure as "ERRO"; an empty or "ND" reply is treated the same
            ' way, and in each case no file is written.
            If valor = "ERRO" Or valor = "" Or valor = "ND" Then Exit Sub
            logerro("Carrega CLI", "Informações carregadas com sucesso!")
            ' The server separates entries with <br> in either case, and turning them into line
            ' breaks gives the one-client-per-line layout that logclientes saves.
            valor = Replace(valor, "<br>", vbNewLine)
            valor = Replace(valor, "<BR>", vbNewLine)
            logclientes(valor)
        Catch ex As Exception
            logerro("CarregaCLI", "Erro ao carregar clientes: " & ex.Message)
        End Try
    End Sub
    Sub logclientes(ByVal valor As String) 'um cliente por linha, lido pelo formcli
        ' The second argument False overwrites any existing file instead of appending to it.
        Dim sw As StreamWriter = New StreamWriter(diratual() & "clientes.txt", False)
        sw.Write(valor)
        sw.Close()
    End Sub
    ''' <summary>
    ''' The base directory ends with a separator, so callers append file names to it directly.
    ''' </summary>
    Public Function diratual() As String
        Return AppDomain.CurrentDomain.BaseDirectory()
    End Function
    Public Sub logerro(ByVal titulo As String, ByVal msg As String)
        ' Log file names use day-month-year without zero padding, so all messages from one day
        ' share a file, and each line starts with the date and hour:minute.
        Dim filname As String = "" & Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year & ".txt"
        Dim [cdate] As String = "" & Date.Now.Date & " - " & Date.Now.Hour & ":" & Date.Now.Minute & ""
        ' Messages titled "Impressão" are always written to an Imp- file; any other title is
        ' logged to a Gui- file only when log\debug.txt exists, which acts as a debug switch.
        If titulo = "Impressão" Then
            Dim nomelog As String = diratual() & "log\Imp-" & filname
            Dim sw As StreamWriter = New StreamWriter(nomelog, True)
            sw.WriteLine([cdate] & " - " & titulo & " - " & msg)
            sw.Close()
            Exit Sub
        End If
        If Not File.Exists(diratual() & "log\debug.txt") Then Exit Sub
        Dim nomelo As String = diratual() & "log\Gui-" & filname
        Dim sww As StreamWriter = New StreamWriter(nomelo, True)
        sww.WriteLine([cdate] & " - " & titulo & " - " & msg)
        sww.Close()
    End Sub
    Function GetPage(ByVal pageUrl As String) As String
        Try
            ' fah.txt turns on logging of each requested URL, but because logerro also checks for
            ' debug.txt, the URL reaches the log only when both files exist.
            If File.Exists(diratual() & "fah.txt") Then logerro("DEBUG", pageUrl)
            Dim myProxy As New System.Net.WebProxy(endproxy, True)
            ' "ND" means not set: a proxy is attached only when endproxy differs from it, and
            ' default credentials are used if either the user or the password is still "ND".
            If Not endproxy = "ND" Then
                If userproxy = "ND" Or passproxy = "ND" Then
                    myProxy.Credentials = CredentialCache.DefaultCredentials
                Else
                    myProxy.Credentials = New NetworkCredential(userproxy, passproxy)
                End If
            End If
            Dim myPage As String = ""
            Dim wrGETURL As HttpWebRequest
            wrGETURL = WebRequest.Create(pageUrl)
            If Not endproxy = "ND" Then wrGETURL.Proxy = myProxy
            ' Requests give up after ten seconds and use HTTP/1.0; a timeout, like any other
            ' exception here, returns "ERRO".
            wrGETURL.Timeout = 10000
            wrGETURL.ProtocolVersion = Version.Parse("1.0")
            Dim objresp As HttpWebResponse = DirectCast(wrGETURL.GetResponse(), HttpWebResponse)
            Using sr As New StreamReader(objresp.GetResponseStream())
                myPage = sr.ReadToEnd()
            End Using
            objresp.Close()
            ' The numeric space entities are decoded before every remaining "&" becomes "E", or
            ' they would turn into "E#032;". For example, "A&#32;&B" becomes "A EB".
            myPage = Replace(myPage, "&#032;", " ")
            myPage = Replace(myPage, "&#32;", " ")
            myPage = Replace(myPage, "&", "E")
            Return myPage
        Catch ex As Exception
            Return "ERRO"
        End Try
    End Function
    Sub lerproxy()
        Try
            Dim dados As String = ""
            Dim dirproxy As String = diratual() & "proxy.ini"
            If File.Exists(dirproxy) Then
                Dim objReader As New System.IO.StreamReader(dirproxy)
                dados = objReader.ReadToEnd
                objReader.Close()
                If dados = "" Or dados = "ERRO" Then Exit Sub
                ' proxy.ini holds the address, user and password separated by "?", so
                ' "host:8080?user?pw" sets all three, while "ND?ND?ND" keeps the defaults.
                If Not dados = "ND?ND?ND" Then
                    ' Fewer than three fields makes the indexing throw; the empty Catch absorbs
                    ' it, and any fields assigned before that point keep their new values.
                    Dim vetor() As String = dados.Split("?")
                    endproxy = vetor(0)
                    userproxy = vetor(1)
                    passproxy = vetor(2)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Function lerchave() As Boolean
        Try
            Dim dados As String = ""
            Dim nomechavelocal As String = "fahsys.dll"
            Dim dirchave As String = diratual() & nomechavelocal
            ' The whole content of the key file becomes chavecliente. A missing file calls
            ' licenca.Show() and returns False, and empty or "ERRO" content is logged and
            ' rejected.
            If File.Exists(dirchave) Then
                Dim objReader As New System.IO.StreamReader(dirchave)
                dados = objReader.ReadToEnd
                objReader.Close()
                If dados = "" Or dados = "ERRO" Then
                    logerro("Chave:", "Erro na chave: " & dados)
                    Return False
                Else
                    chavecliente = dados
                    Return True
                End If
            Else
                licenca.Show()
                Return False
            End If
        Catch ex As Exception
            logerro("Chave EX:", ex.Message)
            Return False
        End Try
    End Function
    Sub backuplerglobal()
        Try
            Dim valor As String = ""
            Dim dirglobal As String = diratual() & "global.dll"
            If File.Exists(dirglobal) Then
                Dim objReader As New System.IO.StreamReader(dirglobal)
                valor = objReader.ReadToEnd
                objReader.Close()
                ' ipglobal falls back to the built-in address whenever global.dll is missing,
                ' empty or unreadable.
                If valor = "" Then ipglobal = "http://www.servico.example/painel/" Else ipglobal = valor
            Else
                ipglobal = "http://www.servico.example/painel/"
            End If
        Catch ex As Exception
            ipglobal = "http://www.servico.example/painel/"
        End Try
    End Sub
    Function infochave() As Boolean
        Dim validar As Integer = 0
        Dim valor As String
        ' Failed lookups are retried with two-second pauses. Because validar runs from 0 to 5, at
        ' most six requests are made before the function gives up and returns False.
        While True
            valor = GetPage("http://www.servico.example/painel/chave.php?id=" & chavecliente.ToUpper())
            If valor = "ERRO" Or valor = "" Or valor = "ND" Then
                If validar >= 5 Then
                    logerro("Chave", "Erro ao buscar informações!")
                    Return False
                End If
                validar = validar + 1
                System.Threading.Thread.Sleep(2000)
            Else
                Exit While
            End If
        End While
        ' The reply's fields are separated by "#@#", which is mapped to "§" so a single-character
        ' Split works. Field 1 "0" or field 3 0 rejects the key. Field 2 "1" enables siscota, and
        ' field 3 "1" or "2" enables sissenha, with "2" also setting tipocliente. For
        ' "Loja#@#1#@#0#@#2" the result is siscota False, sissenha True and tipocliente True.
        valor = Replace(valor, "#@#", "§")
        Dim vetor() As String = valor.Split("§")
        If vetor(1) = "0" Then Return False
        If vetor(3) = 0 Then Return False
        If vetor(2) = "1" Then siscota = True Else siscota = False
        If vetor(3) = "1" Or vetor(3) = "2" Then sissenha = True Else sissenha = False
        If vetor(3) = "2" Then tipocliente = True Else tipocliente = False
        ' Prefixing "-" and then removing "- " strips one leading space: " Loja" yields "Loja",
        ' while "Loja" stays "-Loja".
        nomecliente = "-" & vetor(0)
        nomecliente = Replace(nomecliente, "- ", "")
        Return True
    End Function
    Function lermaquinasconfig() As Boolean 'Leitura da configuração das maquinas!
        Try
            Dim dados As String = ""
            Dim dirmaquinas As String = diratual() & "fahmqn.xml"
            ' The file content is taken as the printer list without parsing. It is also logged
            ' under "Impressoras", which logerro writes only when debug.txt exists.
            If File.Exists(dirmaquinas) Then
                Dim objReader As New System.IO.StreamReader(dirmaquinas)
                dados = objReader.ReadToEnd
                objReader.Close()
                If dados = "" Or dados = "ERRO" Then
                    logerro("Config Maquinas", "Erro ao ler! " & dados)
                    Return False
                Else
                    impressorasmonitor = dados
                    logerro("Impressoras", dados)
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            logerro("Ex Monitor Config", ex.Message)
            Return False
        End Try
    End Function
    Function carregaimpressoras() As Boolean 'SALVA SOMENTE AS LOCAIS
        Try
            Dim ret As String = ""
            If PrinterSettings.InstalledPrinters.Count = 0 Then Return False
            Dim i As Integer
            For i = 0 To PrinterSettings.InstalledPrinters.Count - 1
                ' Names containing "\\" are network shares and are skipped. Local names are joined
                ' with "§", so "HP", "\\srv\X" and "Epson" give "HP§Epson".
                If Not (PrinterSettings.InstalledPrinters.Item(i).Contains("\\")) Then
                    If ret = "" Then
                        ret = PrinterSettings.InstalledPrinters.Item(i)
                    Else
                        ret = ret & "§" & PrinterSettings.InstalledPrinters.Item(i)
                    End If
                End If
            Next
            ' If every installed printer is shared, impressorasmonitor is reset to "ND" and False
            ' is returned.
            If ret = "" Then
                impressorasmonitor = "ND"
                logerro("Monitoramento", "Somente foram encontradas maquinas compartilhadas!")
                Return False
            Else
                impressorasmonitor = ret
                Return True
            End If
        Catch ex As Exception
            logerro("TodasImp", ex.Message)
            Return False
        End Try
    End Function
End Module
