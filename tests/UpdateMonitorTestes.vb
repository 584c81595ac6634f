' Starts and stops the update service through Servico003, which exposes its protected OnStart and
' OnStop. The tests check its timer, its log, the MimeTec download and the installer's settings.
' Dispose stops the timers after each test so that a started updtimer does not outlive it.
Imports System.ServiceProcess
Imports UpdateMonitor

' 003: the "OBMENOUpdateMonitor" service and its installer.
Public Class Servico003
    Inherits OBMENOUpdateMonitor
    Sub Inicia()
        OnStart(Nothing)
    End Sub
    Sub Para()
        OnStop()
    End Sub
End Class

Public Class UpdateMonitorTestes
    Inherits Ambiente
    Implements IDisposable
    ReadOnly servico As New Servico003

    Sub Dispose() Implements IDisposable.Dispose
        ParaTimers(servico)
    End Sub

    <Fact> Sub Inicio_cria_o_log_e_o_timer_de_4_horas_e_a_parada_registra()
        servico.Inicia()
        Assert.True(servico.updtimer.Enabled)
        ' The interval is in milliseconds: 4 × 60 × 60 × 1000 = 14400000, which is four hours.
        Assert.Equal(14400000.0, servico.updtimer.Interval)
        servico.Para()
        Assert.Contains("Serviço - Serviço parado!", Log("U"))
    End Sub

    <Fact> Sub Atualizacao_baixa_o_MimeTec_mais_novo_e_avisa_sem_versao_do_monitor()
        ' A backup is taken first so the Finally can restore the original executable.
        File.Copy(Pasta & "MimeTec.exe", Pasta & "MimeTec.bak", True)
        Try
            File.Delete(Pasta & "MimeTec.exe") ' the copy that the tests loaded stays whole
            Versao("MimeTec.exe", "10.0.0.0")
            Versao("painel/MimeTec.zip", "9.0.0.0")
            servico.verificagui()
            Assert.Equal("10.0.0.0", FileVersionInfo.GetVersionInfo(Pasta & "MimeTec.exe").FileVersion)
            File.Copy(Pasta & "MimeTec.bak", Pasta & "MimeTec.exe", True)
            File.Copy(Pasta & "Testes.dll", Pasta & "painel/MimeTec.zip", True)
            ' With the local file back at its own version, the panel zip is downloaded, and the
            ' log still reports that updates could not be checked.
            servico.verificaupdates()
            Assert.True(Baixado("MimeTec.exe", "MimeTec.zip"))
            Assert.Contains("Update - Não foi possível verificar atualizações!", Log("U"))
            Threading.Thread.Sleep(1000) ' iniciagui starts the file it downloaded
        Finally
            File.Copy(Pasta & "MimeTec.bak", Pasta & "MimeTec.exe", True)
        End Try
    End Sub

    <Fact> Sub Instalador_registra_o_servico_como_LocalSystem_automatico()
        Dim instalador As New ProjectInstaller
        ' The installer is only constructed, and its component settings are read without
        ' installing anything.
        Assert.Equal(ServiceAccount.LocalSystem, instalador.ServiceProcessInstaller1.Account)
        Assert.Equal(servico.ServiceName, instalador.ServiceInstaller1.ServiceName)
        Assert.Equal(ServiceStartMode.Automatic, instalador.ServiceInstaller1.StartType)
    End Sub
End Class
