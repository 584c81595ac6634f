' xUnit tests that drive the tray app's forms through their default instances, while Ambiente
' resets files, spool and proxy before each test. The constructor puts the shared funcoes values
' back to a known baseline. Dispose drops the default forms, so each test starts with fresh
' instances. Message boxes are answered through Caixas, whose returned texts the tests compare,
' and print jobs are .job files under spool/HP1.
Imports System.Reflection
Imports Microsoft.Win32
Imports MimeTec

' 002: the tray app's forms, through their default instances as the program uses them (under Xvfb).
Public Class MimeTecTestes
    Inherits Ambiente
    Implements IDisposable
    ''' <summary>
    ''' Reading a form property creates its default instance on demand, and setting it to Nothing,
    ''' as Dispose does, disposes that instance.
    ''' </summary>
    ReadOnly Forms As MimeTec.My.MyProject.MyForms = MimeTec.My.MyProject.Forms

    Sub New()
        funcoes.sissenha = False
        funcoes.siscota = False
        funcoes.tipocliente = False
        funcoes.usuario = ""
        funcoes.endproxy = "ND"
        funcoes.nomecliente = "ESCOLA"
        funcoes.impressorasmonitor = "HP1"
        ' The queue folder must exist or GetPrintQueue throws, even in tests that print nothing.
        Directory.CreateDirectory(Pasta & "spool/HP1")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Forms.Inicio = Nothing
        Forms.formcli = Nothing
        Forms.licenca = Nothing
    End Sub

    <Fact> Sub Inicio_sem_chave_abre_a_licenca_que_avisa_e_ao_sair_fecha_o_programa()
        Dim inicio = Forms.Inicio
        inicio.Show()
        Dim licenca = Forms.licenca
        Assert.True(licenca.Visible)
        Assert.StartsWith("Versão Atual: ", inicio.ContextMenuStrip1.Items(4).Text)
        Assert.Equal("Faltou preencher com sua chave!|", Caixas(DialogResult.OK, AddressOf licenca.Button1.PerformClick))
        licenca.TextBox1.Text = "ABC-123"
        ' The panel answers chave.php with "ND", so any key is refused and fahsys.dll is never
        ' written.
        Assert.Equal("Não foi possível encontrar informações sobre a sua chave!|", Caixas(DialogResult.OK, AddressOf licenca.Button1.PerformClick))
        Assert.False(File.Exists(Pasta & "fahsys.dll"))
        ' Answering No to the exit prompt keeps the licence form open; only Yes closes it and
        ' disposes Inicio.
        Caixas(DialogResult.No, AddressOf licenca.Close)
        Assert.True(licenca.Visible)
        Assert.StartsWith("Se você sair sem configurar a chave", Caixas(DialogResult.Yes, AddressOf licenca.Close))
        Assert.True(inicio.IsDisposed)
    End Sub

    <Fact> Sub Inicio_com_chave_le_o_proxy_e_fecha_quando_a_chave_e_recusada()
        Grava("fahsys.dll", "ABC-123")
        ' Everything before the first "?" is the proxy address, which the assertion below expects
        ' in endproxy.
        Grava("proxy.ini", "http://127.0.0.1:" & Porta & "?ND?ND")
        Dim inicio = Forms.Inicio
        Try
            inicio.Show()
        Catch ex As ObjectDisposedException ' Mono still shows a form that closed in its Load
        End Try
        Assert.Equal("http://127.0.0.1:" & Porta, funcoes.endproxy)
        Assert.True(inicio.IsDisposed)
    End Sub

    <Fact> Sub Inicia_recarrega_da_lista_ou_das_impressoras_locais_e_carrega_os_clientes()
        Grava("fahmqn.xml", "HP1§HP2")
        Forms.Inicio.inicia(True)
        Assert.Equal("HP1§HP2", funcoes.impressorasmonitor)
        Assert.True(Forms.Inicio.Timer1.Enabled)
        File.Delete(Pasta & "fahmqn.xml")
        ' Turning the timer off first lets the next assertion show that inicia turned it back on.
        Forms.Inicio.Timer1.Enabled = False
        Forms.Inicio.inicia(True)
        Assert.Equal("HP1", funcoes.impressorasmonitor)
        Assert.True(Forms.Inicio.Timer1.Enabled)
        funcoes.carregaclientes()
        Assert.Equal("Secretaria" & vbNewLine & "Biblioteca", Le("clientes.txt"))
    End Sub

    <Fact> Sub Monitor_em_modo_senha_abre_o_formcli_com_o_trabalho()
        funcoes.sissenha = True
        Imprime("HP1", 7, "maria", 3)
        Forms.Inicio.monitor()
        Dim cli = Forms.formcli
        Assert.True(cli.Visible)
        Assert.Equal({"Doc7", "3", "HP1", "7", "maria"}, {cli.Label4.Text, cli.Label7.Text, cli.Label9.Text, cli.Label15.Text, cli.TextBox1.Text})
    End Sub

    <Fact> Sub Monitor_em_modo_cota_grava_o_controle_ou_cancela_e_sem_cota_grava()
        funcoes.siscota = True
        ' The fields follow log.php's order pag, cli, obs, titulo, usuario, so this line credits
        ' ana with one page used at ESCOLA, which Cota subtracts from her limit.
        Grava("painel/impressoes.txt", Join({"1", "ESCOLA", "", "", "ana"}, vbTab) & vbLf)
        Imprime("HP1", 1, "maria")
        Imprime("HP1", 2, "joao")
        Imprime("HP1", 3, "pedro")
        Imprime("HP1", 4, "ana")
        Forms.Inicio.monitor()
        ' Allowed jobs get a control file "id$user$ND$ND" and stay queued with an empty state;
        ' refused jobs get no file and leave the queue.
        Assert.Equal({"1$maria$ND$ND", "2$joao$ND$ND", "", ""}, {1, 2, 3, 4}.Select(Function(i) Le("HP1-" & i & ".fah").Trim()))
        Assert.Equal({"", "", "fora", "fora"}, {1, 2, 3, 4}.Select(Function(i) Estado("HP1", i)))
        ' With quota checking off, ana's next job gets its control file despite the earlier
        ' refusal.
        funcoes.siscota = False
        Imprime("HP1", 5, "ana")
        Forms.Inicio.monitor()
        Assert.Equal("5$ana$ND$ND", Le("HP1-5.fah").Trim())
    End Sub

    <Fact> Sub Formcli_avisa_campo_vazio_e_senha_errada_e_grava_o_controle()
        funcoes.tipocliente = True
        Grava("clientes.txt", "Secretaria" & vbNewLine & "Biblioteca")
        Dim cli = Forms.formcli
        cli.Label9.Text = "HP1"
        cli.Label15.Text = "7"
        cli.Show()
        cli.TextBox1.Text = "maria"
        Assert.Equal("Faltou preencher o usuário e a senha!|", Caixas(DialogResult.OK, AddressOf cli.Button1.PerformClick))
        cli.TextBox2.Text = "errada"
        Assert.Equal("Usuário ou senha incorretos!|", Caixas(DialogResult.OK, AddressOf cli.Button1.PerformClick))
        Assert.True(cli.Visible)
        cli.TextBox2.Text = "123"
        ' Index 1 is the second line of clientes.txt, which becomes the para field of the control
        ' file.
        cli.ComboBox1.SelectedIndex = 1
        Assert.Equal("", Caixas(DialogResult.OK, AddressOf cli.Button1.PerformClick))
        Assert.Equal("7$maria$Biblioteca$ND", Le("HP1-7.fah").Trim())
        Assert.True(cli.IsDisposed)
    End Sub

    <Fact> Sub Menu_avisa_sem_Config_e_senha007_fecha_o_programa()
        Dim inicio = Forms.Inicio
        inicio.Show()
        Assert.Equal("Não foi possível encontrar o executavel para configuração!|", Caixas(DialogResult.OK, AddressOf inicio.ConfiguraçõesToolStripMenuItem.PerformClick))
        inicio.ToolStripTextBox1.Text = "senha007"
        Assert.True(inicio.IsDisposed)
    End Sub

    <Fact> Sub Sessao_bloqueada_para_o_monitor_e_clique_esconde_a_janela()
        Dim inicio = Forms.Inicio
        For Each motivo In {SessionSwitchReason.SessionLock, SessionSwitchReason.SessionUnlock, SessionSwitchReason.ConsoleDisconnect, SessionSwitchReason.ConsoleConnect}
            inicio.SessionSwitch(Nothing, New SessionSwitchEventArgs(motivo))
            ' Lock and console disconnect stop Timer1, while unlock and console connect start it
            ' again.
            Assert.Equal(motivo = SessionSwitchReason.SessionUnlock Or motivo = SessionSwitchReason.ConsoleConnect, inicio.Timer1.Enabled)
        Next
        inicio.Timer1.Enabled = False
        inicio.Show()
        ' OnClick is protected, so reflection raises the form's Click as a real click would.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(inicio, {EventArgs.Empty})
        Assert.False(inicio.Visible)
    End Sub
End Class
