' STAND-IN for the web panel (www.servico.example/painel/, www.printsrv.example/mimetec/),
' the licence server (chave.php, on every host) and the update server (updates.example/mimetec/),
' none of which can be reached here. It is a small HTTP proxy on 127.0.0.1: the programs are
' pointed at it by http_proxy (and proxy.ini for MimeTec) and it answers by page name, whatever
' the host, from the data file and the calls it gets. chave.php always refuses ("ND").
' Start: mono Painel.exe [porta] [dados] [pasta]
'   porta  8080 by default
'   dados  the data file (painel.txt beside the program by default), read at start
'   pasta  the folder of the files it serves (<nome>.zip) and of impressoes.txt, where log.php
'          appends each print; the program's folder by default
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Servidor
    Private ReadOnly pasta As String
    Private ReadOnly impressoes As String ' the prints that log.php records, one a line
    Private ReadOnly clientes As New Dictionary(Of String, String)
    Private ReadOnly usuarios As New Dictionary(Of String, String()) ' "cliente;usuario": senha, limite
    Private ReadOnly trava As New Object
    Private escuta As TcpListener

    Public Sub New(ByVal dados As String, ByVal pasta As String)
        Me.pasta = pasta
        impressoes = Path.Combine(pasta, "impressoes.txt")
        For Each linha In File.ReadAllLines(dados)
            Dim c = linha.Split(";"c)
            If c(0) = "cliente" Then clientes(c(1)) = c(2).Replace(",", "<br>")
            If c(0) = "usuario" Then usuarios(c(1) & ";" & c(2)) = New String() {c(3), c(4)}
        Next
    End Sub

    ''' <summary>Listens on 127.0.0.1 (0 takes a free port) and returns the port.</summary>
    Public Function Iniciar(ByVal porta As Integer) As Integer
        escuta = New TcpListener(IPAddress.Loopback, porta)
        escuta.Start()
        Dim t As New Thread(AddressOf Atender) With {.IsBackground = True}
        t.Start()
        Return CType(escuta.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Atender()
        Try
            Do
                ThreadPool.QueueUserWorkItem(AddressOf Responder, escuta.AcceptTcpClient())
            Loop
        Catch ex As ObjectDisposedException ' the listener was closed, as at the program's end
        End Try
    End Sub

    ' One request a connection: "GET http://host/pasta/pagina?x=y HTTP/1.0", headers, blank line.
    Private Sub Responder(ByVal conexao As Object)
        Using cliente = CType(conexao, TcpClient), fluxo = cliente.GetStream()
            Dim leitor As New StreamReader(fluxo, Encoding.ASCII)
            Dim pedido = leitor.ReadLine()
            Console.WriteLine(pedido)
            Do While leitor.ReadLine() <> ""
            Loop
            Dim corpo As Byte() = Nothing
            Try
                corpo = Pagina(pedido.Split(" "c)(1))
            Catch ex As Exception
                Console.WriteLine(pedido & ": " & ex.Message)
            End Try
            Dim estado = If(corpo Is Nothing, "404 Not Found", "200 OK")
            If corpo Is Nothing Then corpo = Encoding.ASCII.GetBytes("ERRO")
            Dim cabecalho = Encoding.ASCII.GetBytes("HTTP/1.0 " & estado & vbCrLf & "Content-Length: " & corpo.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            fluxo.Write(cabecalho, 0, cabecalho.Length)
            fluxo.Write(corpo, 0, corpo.Length)
        End Using
    End Sub

    Private Function Pagina(ByVal endereco As String) As Byte()
        Dim uri As New Uri(endereco)
        Dim q As New Dictionary(Of String, String)
        For Each par In uri.Query.TrimStart("?"c).Split("&"c)
            Dim i = par.IndexOf("="c)
            If i > 0 Then q(par.Substring(0, i)) = Uri.UnescapeDataString(par.Substring(i + 1).Replace("+", " "))
        Next
        Dim nome = uri.Segments(uri.Segments.Length - 1)
        Select Case nome
            Case "chave.php"
                Return Texto("ND")
            Case "clientes.php"
                Return Texto(If(clientes.ContainsKey(q("id")), clientes(q("id")), "ND"))
            Case "uspw.php"
                Return Texto(Cota(q))
            Case "log.php"
                Dim campos = {"pag", "cli", "obs", "titulo", "usuario", "maq", "id", "para"}
                SyncLock trava
                    File.AppendAllText(impressoes, String.Join(vbTab, campos.Select(Function(c) If(q.ContainsKey(c), q(c).Replace(vbTab, " ").Replace(vbCr, "").Replace(vbLf, ""), ""))) & vbLf)
                End SyncLock
                Return Texto("OK")
            Case "update.php"
                Dim arquivos As New Dictionary(Of String, String) From {{"monupdate", "UpdateMonitor.zip"}, {"monbase", "Monitor-OBMENO.zip"}, {"mongui", "MimeTec.zip"}}
                Dim arquivo = Path.Combine(pasta, arquivos(q("tipo")))
                If Not File.Exists(arquivo) Then Return Texto("ERRO")
                Dim versao = FileVersionInfo.GetVersionInfo(arquivo).FileVersion
                Return Texto(If(String.IsNullOrEmpty(versao), "ERRO", versao))
        End Select
        If nome.EndsWith(".zip") AndAlso File.Exists(Path.Combine(pasta, nome)) Then Return File.ReadAllBytes(Path.Combine(pasta, nome))
        Return Nothing
    End Function

    ' The user's remaining pages: "0" without a limit, below zero once the limit is spent
    ' (0 would read as "no limit"), "ND" for an unknown user or a wrong password.
    Private Function Cota(ByVal q As Dictionary(Of String, String)) As String
        Dim usuario As String() = Nothing
        If Not usuarios.TryGetValue(q("cli") & ";" & q("user"), usuario) Then Return "ND"
        If q.ContainsKey("senha") AndAlso q("senha") <> usuario(0) Then Return "ND"
        Dim limite = CInt(usuario(1))
        If limite = 0 Then Return "0"
        Dim usadas = 0
        SyncLock trava
            If File.Exists(impressoes) Then
                For Each linha In File.ReadAllLines(impressoes)
                    Dim c = linha.Split(CChar(vbTab))
                    If c(1) = q("cli") And c(4) = q("user") Then usadas += CInt(c(0))
                Next
            End If
        End SyncLock
        Dim restante = limite - usadas
        If restante <= 0 Then restante -= 1
        Return CStr(restante)
    End Function

    Private Shared Function Texto(ByVal valor As String) As Byte()
        Return Encoding.UTF8.GetBytes(valor)
    End Function
End Class

Module Programa
    Sub Main(ByVal args As String())
        Dim porta = If(args.Length > 0, CInt(args(0)), 8080)
        Dim dados = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "painel.txt"))
        Dim pasta = If(args.Length > 2, args(2), AppDomain.CurrentDomain.BaseDirectory)
        porta = New Servidor(dados, pasta).Iniciar(porta)
        Console.WriteLine("Painel: http_proxy=http://127.0.0.1:" & porta & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
