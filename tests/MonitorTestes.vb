' Drives the monitor service through its own entry points (OnStart via Servico001, then fahzim,
' monitor, cotasemsenha, verificaupdates and pegaspool) and checks what each leaves behind:
' registry values, .fah control files, job states in the spool folder, log lines and the panel's
' impressoes.txt. xUnit builds a fresh MonitorTestes for every test. The constructor therefore
' resets the shared funcoes settings and the HP1 spool folder before any call, and Dispose stops
' the service's timers so that no tick runs into the next test.
Imports System.Net
Imports Monitor_OBMENO

' 001: the "MimeTec" service, through its own code on the spooler and panel stand-ins.
Public Class Servico001
    Inherits Inicio
    Sub Inicia()
        OnStart(Nothing)
    End Sub
End Class

Public Class MonitorTestes
    Inherits Ambiente
    Implements IDisposable
    ''' <summary>
    ''' Field initializers run before the constructor body, so the service exists before the funcoes
    ''' settings below are applied, but none of its methods has run yet.
    ''' </summary>
    ReadOnly servico As New Servico001

    Sub New()
        ' These settings live on funcoes, not on the service, so tests that change tiposenha or
        ' impressorasmonitor rely on this reset.
        funcoes.impressorasmonitor = "HP1"
        funcoes.nomecliente = "ESCOLA"
        funcoes.tiposenha = 1
        funcoes.tipocota = 0
        ' Imprime places job files such as spool/HP1/1.job here, so the folder must exist first.
        Directory.CreateDirectory(Pasta & "spool/HP1")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ParaTimers(servico)
    End Sub

    <Fact> Sub Inicio_registra_o_programa_limpa_controles_e_para_sem_chave()
        Dim run = Chave("SOFTWARE\Microsoft\Windows\CurrentVersion\Run") ' as registro names it
        ' Deleting the value first proves that start-up writes it; the False argument keeps
        ' DeleteValue from throwing when the value is absent.
        run.DeleteValue("MimeTec", False)
        ' A leftover control file, with fields split by $ and starting with the job number and
        ' user, which start-up must remove.
        Grava("HP1-1.fah", "1$maria$ND$ND")
        servico.Inicia()
        Assert.Equal(Pasta & "MimeTec.exe", run.GetValue("MimeTec"))
        Assert.False(File.Exists(Pasta & "HP1-1.fah"))
        Assert.Contains("Chave - Chave não configurada!", Log())
        ' The stop message is logged only after start-up returns, so the test waits for it through
        ' Espera instead of checking at once.
        Assert.True(Espera(Function() Log().Contains("Evento - Monitoramento foi parado!"), 8))
    End Sub

    <Fact> Sub Chave_vazia_e_apagada_e_chave_recusada_para_o_servico()
        Grava("fahsys.dll", "")
        ' An empty key file counts as unreadable, so fahzim logs the load error and deletes the
        ' file.
        servico.fahzim()
        Assert.Contains("Erro ao carregar a chave existente", Log())
        Assert.False(File.Exists(Pasta & "fahsys.dll"))
        Grava("fahsys.dll", "ABC-123")
        ' A non-empty key is sent to the server; with none reachable, fahzim logs the failure and
        ' leaves sisfecha enabled.
        servico.fahzim()
        Assert.Contains("Não foi possível se conectar ao servidor!", Log())
        Assert.True(servico.sisfecha.Enabled)
    End Sub

    <Fact> Sub Lista_de_filas_inicia_o_monitor_ou_a_cota_sem_senha_nas_impressoras_locais()
        servico.Inicia()
        ' Stopping the start-up timers means only the fahzim calls below act on the queue.
        ParaTimers(servico)
        Grava("fahmqn.xml", "HP1")
        Imprime("HP1", 1, "maria")
        servico.fahzim(True)
        Assert.True(Espera(Function() Estado("HP1", 1) = "pausado"))
        ParaTimers(servico)
        File.Delete(Pasta & "fahmqn.xml")
        ' With no queue list and tiposenha 0, fahzim takes the quota path, which prints the job
        ' instead of pausing it.
        funcoes.tiposenha = 0
        servico.fahzim(True)
        Assert.True(Espera(Function() Log("Imp-").Contains("Impresso: 2 Nome: Doc1 Por: maria")))
        Assert.Equal("HP1", funcoes.impressorasmonitor)
    End Sub

    <Fact> Sub Monitor_segura_sem_controle_reporta_e_libera_com_controle_e_limpa_com_filas_vazias()
        Imprime("HP1", 1, "maria")
        Imprime("HP1", 2, "joao", 3)
        Grava("HP1-2.fah", "2$joao$Biblioteca$ND")
        servico.monitor()
        ' Job 1 has no control file, so it is held. Job 2 has one, so it is released, its file is
        ' kept as FHP1-2.fah, and one tab-separated line goes to the panel: 3, ESCOLA, ND, Doc2,
        ' joao, HP1, 2, Biblioteca.
        Assert.Equal({"pausado", "imprimindo"}, {Estado("HP1", 1), Estado("HP1", 2)})
        Assert.True(File.Exists(Pasta & "FHP1-2.fah"))
        Assert.Equal(Join({"3", "ESCOLA", "ND", "Doc2", "joao", "HP1", "2", "Biblioteca"}, vbTab) & vbLf, Le("painel/impressoes.txt"))
        File.Delete(Pasta & "spool/HP1/1.job")
        servico.monitor()
        ' With the spool folder empty, the next cycle removes every .fah file, FHP1-2.fah
        ' included.
        Assert.Empty(Directory.GetFiles(Pasta, "*.fah"))
    End Sub

    <Fact> Sub Monitor_nao_comeca_outro_ciclo_enquanto_um_espera_o_painel()
        Dim painel As New Sockets.TcpListener(IPAddress.Loopback, 0)
        painel.Start()
        ' Every web request goes through this listener, so the panel report blocks until the test
        ' answers.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(painel.LocalEndpoint, IPEndPoint).Port)
        Imprime("HP1", 1, "maria")
        servico.monitor()
        Grava("HP1-1.fah", "1$maria$ND$ND")
        Dim ciclo = Task.Run(AddressOf servico.monitor) ' reports the job, and waits for the answer
        Assert.True(Espera(Function() painel.Pending()))
        Using conexao = painel.AcceptTcpClient(), fluxo = conexao.GetStream()
            servico.monitor() ' the timer's next tick
            ' While the first cycle waits on the panel, this tick must neither release nor report
            ' the job again.
            Assert.Equal("pausado", Estado("HP1", 1))
            Dim leitor As New StreamReader(fluxo)
            ' The headers are read up to the blank line before replying, so the answer follows a
            ' complete request.
            Do While leitor.ReadLine() <> ""
            Loop
            Dim resposta = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & vbCrLf & "OK")
            fluxo.Write(resposta, 0, resposta.Length)
        End Using
        Assert.True(ciclo.Wait(15000))
        Assert.Equal("imprimindo", Estado("HP1", 1))
        painel.Stop()
    End Sub

    ''' <summary>
    ''' HP9 has no spool folder, so monitor logs a reload and rebuilds the list from fahmqn.xml.
    ''' </summary>
    <Fact> Sub Monitor_com_fila_inexistente_recarrega_a_lista()
        Grava("fahmqn.xml", "HP1")
        funcoes.impressorasmonitor = "HP9"
        servico.monitor()
        Assert.Contains("- Recarregando", Log())
        Assert.Equal("HP1", funcoes.impressorasmonitor)
    End Sub

    <Fact> Sub Cota_sem_senha_libera_com_saldo_e_cancela_sem_usuario_ou_sem_saldo()
        funcoes.tipocota = 1
        Imprime("HP1", 1, "maria")
        Imprime("HP1", 2, "joao")
        Imprime("HP1", 3, "pedro")
        Imprime("HP1", 4, "ana", 1)
        Imprime("HP1", 5, "ana", 1)
        servico.cotasemsenha()
        Assert.Equal({"imprimindo", "imprimindo", "fora", "imprimindo", "fora"}, {1, 2, 3, 4, 5}.Select(Function(i) Estado("HP1", i)))
        Assert.Contains("usuário pedro ainda não está configurado", Log("Imp-"))
        Assert.Contains("excedido a cota", Log("Imp-"))
        ' Splitting on vbLf leaves one empty trailing piece, so Length - 1 counts the lines:
        ' three, one for each released job (1, 2 and 4).
        Assert.Equal(3, Le("painel/impressoes.txt").Split(CChar(vbLf)).Length - 1)
    End Sub

    <Fact> Sub Atualizacao_baixa_o_UpdateMonitor_que_falta()
        File.Copy(Pasta & "Testes.dll", Pasta & "painel/UpdateMonitor.zip")
        ' The executable is moved aside so verificaupdates finds it missing; the Finally restores
        ' it even if the assert fails.
        File.Copy(Pasta & "UpdateMonitor.exe", Pasta & "UpdateMonitor.bak", True)
        File.Delete(Pasta & "UpdateMonitor.exe")
        Try
            servico.verificaupdates()
            Assert.True(Baixado("UpdateMonitor.exe", "UpdateMonitor.zip"))
        Finally
            File.Copy(Pasta & "UpdateMonitor.bak", Pasta & "UpdateMonitor.exe", True)
        End Try
    End Sub

    <Fact> Sub Pegaspool_le_a_pasta_do_spooler_no_registro()
        Chave("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers").SetValue("DefaultSpoolDirectory", Pasta & "spool")
        ' pegaspool must copy the DefaultSpoolDirectory value into funcoes.spooler.
        servico.pegaspool()
        Assert.Equal(Pasta & "spool", funcoes.spooler)
    End Sub
End Class
