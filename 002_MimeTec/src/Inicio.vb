' Watches local print queues from a transparent tray-style form and decides, job by job, whether
' to ask for a login, check the submitter's quota on a web service, or simply let the job through.
' On load the form makes sure the log folder exists, hooks session events and calls inicia, which
' checks the key, loads clients, starts the service and builds the printer list before enabling
' Timer1. Each Timer1 tick runs monitor, which keeps a ".fah" control file per handled job in
' funcoes.diratual so that a job is processed once. If monitor throws, it stops the timer, clears
' the printer list and calls inicia(True) to rebuild only the configuration.
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Threading
Imports System.Drawing.Printing
Imports System.IO
Imports System.Printing
Public Class Inicio

    Private Sub Inicio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure while creating the log folder is swallowed, so startup carries on even
        ' without a place to write logs.
        Try
            If Not System.IO.Directory.Exists(funcoes.diratual & "log") Then
                System.IO.Directory.CreateDirectory((funcoes.diratual & "Log"))

            End If
        Catch ex As Exception

        End Try
        ' Locking or disconnecting the session pauses monitoring through SessionSwitch, and
        ' unlocking or reconnecting resumes it.
        AddHandler SystemEvents.SessionSwitch, AddressOf SessionSwitch
        ' Using the same color for TransparencyKey and BackColor makes the form background
        ' see-through.
        TransparencyKey = Color.Gray
        BackColor = Color.Gray
        ContextMenuStrip1.Items.Add("Versão Atual: " & My.Application.Info.Version.ToString)
        ' The proxy is read before inicia, so its settings are in place before any key check or
        ' server request.
        lerproxy()
        inicia()
    End Sub
    Public Sub SessionSwitch(sender As Object, e As SessionSwitchEventArgs) 'define o que fazer quando o computador fica ocioso

        Select Case e.Reason
            Case SessionSwitchReason.SessionLock
                Timer1.Enabled = False
            Case SessionSwitchReason.SessionUnlock
                Timer1.Enabled = True
            Case SessionSwitchReason.ConsoleDisconnect
                Timer1.Enabled = False
            Case SessionSwitchReason.ConsoleConnect
                Timer1.Enabled = True


        End Select
    End Sub
    ''' <summary>
    ''' Starts the Windows service named MimeTec only if it is stopped; it returns True even when
    ''' the service is in another state, and False when any exception occurs, such as the service
    ''' not existing.
    ''' </summary>
    Public Function iniciaservico() As Boolean
        Try
            Dim Sc As New ServiceController("MimeTec")
            If Sc.Status = ServiceProcess.ServiceControllerStatus.Stopped Then

                Sc.Start()
            End If
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' With recarrega True the key checks, client loading and service start are skipped and only
    ''' the printer configuration is rebuilt; monitor's error handler uses that path.
    ''' </summary>
    Public Sub inicia(Optional ByVal recarrega As Boolean = False)
        If recarrega = True Then
        Else
            ' If the key cannot be read, the monitor hides itself and shows the licence form
            ' instead of monitoring.
            If Not funcoes.lerchave Then
                logerro("Chave", "Não foi possivel carregar chave!")
                Me.Hide()
                licenca.Show()
                Exit Sub
            Else

                ' If the key information cannot be confirmed, the application closes before any
                ' client or printer data is loaded.
                If Not funcoes.infochave Then
                    logerro("Chave", "Sem sucesso após 5")
                    Me.Close()
                    Exit Sub
                Else
                    carregaclientes() 'le os dados dos clientes salvos no arquivo
                    iniciaservico() 'inicia o servico do sistema
                End If
            End If

        End If

        ' The saved configuration is tried first; scanning for printers through carregaimpressoras
        ' is only the fallback, and the form closes if both fail, leaving Timer1 off.
        If funcoes.lermaquinasconfig() Then '--le o arquivo de configuração do sistema e popula a lista de maquinas 
            logerro("Monitor", "Carregado configurações!")
            Timer1.Enabled = True
        Else
            logerro("Monitor", "Ativação de monitoramento completo, falta de configuração!")
            If funcoes.carregaimpressoras Then  'procura placas de rede com a mesma vm e le as impressoras atachadas a ela
                Timer1.Enabled = True
            Else
                logerro("Monitoramento", "Sem maquinas para monitorar!")
                Me.Close()
            End If
        End If
    End Sub

    Private Sub Inicio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        WindowState = FormWindowState.Minimized
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Reloads client data and calls infochave again, ignoring its result.
    ''' </summary>
    Private Sub atualizadados_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        carregaclientes()
        funcoes.infochave()
    End Sub

    ''' <summary>
    ''' Runs once per Timer1 tick; jobs already being deleted and jobs that already have a control
    ''' file are skipped, so each job is handled once across ticks.
    ''' </summary>
    Public Sub monitor()
        Try


            Dim servidor As LocalPrintServer = New LocalPrintServer() 'atribui o objeto servidor

            '----- verifica se existe impressoras na lista caso não coloca no log e sai 

            If funcoes.impressorasmonitor = "ND" Or funcoes.impressorasmonitor = "" Then
                Timer1.Enabled = False

                logerro("ERRO", "Nenhuma impressora a ser monitorada")
                Exit Sub
            End If
            '------------------------------------------------------

            Dim impressoras() = funcoes.impressorasmonitor.Split("§"c)


            For Each impressora As String In impressoras 'inicia um ciclo com cada uma das maquinas de impressao.

                '-------- Atribui o objeto fila à impressora da lista dos servidores 
                Dim fila As PrintQueue = servidor.GetPrintQueue(impressora)

                Dim jobs As PrintJobInfoCollection = fila.GetPrintJobInfoCollection() 'objeto com a lista de trabalhos na impressora atual da fila


                If jobs.Count <> 0 Then 'caso seja maior que zero, a fila tem trabalhos
                    For Each job As PrintSystemJobInfo In jobs 'inicia um ciclo com cada um dos trabalhos na fila de impresao
                        If job.IsDeleting = True Then Continue For
                        ' The control file name combines the queue name and the job id, for
                        ' example queue P1 and job 12 give P1-12.fah in diratual.
                        Dim path = funcoes.diratual & fila.Name & "-" & job.JobIdentifier & ".fah"
                        If Not File.Exists(path) Then 'caso o arquivo de controle não exista...
                            'aqui ele vai abrir o form de envio de usario e senha direto para o sistema.
                            If Not formcli.Visible Then
                                If funcoes.sissenha = True Then
                                    formcli.Label4.Text = job.Name
                                    formcli.Label7.Text = CStr(job.NumberOfPages)
                                    formcli.Label9.Text = fila.Name
                                    formcli.Label15.Text = CStr(job.JobIdentifier)
                                    ' The submitter only fills funcoes.usuario when it is still
                                    ' empty, so the first user seen stays until something clears
                                    ' it.
                                    If funcoes.usuario = "" Then
                                        funcoes.usuario = job.Submitter
                                    End If
                                    formcli.Show()
                                Else
                                    Dim patherro As String = funcoes.diratual() & "F" & fila.Name & "-" & job.JobIdentifier & ".fah"
                                    If funcoes.siscota = True Then


                                        ' The reply is the submitter's remaining quota as text,
                                        ' looked up by client name and URL-escaped submitter.
                                        Dim tot As String = funcoes.GetPage(funcoes.ipglobal & "uspw.php?cli=" & funcoes.nomecliente & "&user=" & Uri.EscapeDataString(job.Submitter))
                                        ' Empty, "ERRO" and both "ND" forms are treated as no
                                        ' quota set or no connection, and the job is cancelled
                                        ' without writing a control file.
                                        If tot = "" Or tot = "ERRO" Or tot = "ND" Or tot = " ND" Then
                                            NotifyIcon1.BalloonTipTitle = "OBMENO SH Monitor"
                                            NotifyIcon1.BalloonTipText = "Erro de comunicação, ou usuário " & job.Submitter & " ainda não está configurado com cota!"
                                            funcoes.logerro("Impressão", "Erro de comunicação, ou usuário " & job.Submitter & " ainda não está configurado!")
                                            NotifyIcon1.ShowBalloonTip(3000)
                                            job.Cancel()
                                            Try
                                                If File.Exists(patherro) Then
                                                    File.Delete(patherro)
                                                End If
                                            Catch ex As Exception

                                            End Try

                                        Else
                                            ' tot is a string compared with numbers, so "0" lands
                                            ' here and "-3" in the next branch; any other
                                            ' non-numeric reply makes the comparison throw, which
                                            ' reaches the outer handler and reloads the
                                            ' configuration.
                                            If tot = 0 Then

                                                NotifyIcon1.BalloonTipTitle = "OBMENO SH Monitor"
                                                NotifyIcon1.BalloonTipText = "Impressão enviada com sucesso! ID:" & job.JobIdentifier & vbNewLine & "Nome: " & job.Name & vbNewLine & "Por: " & job.Submitter

                                                NotifyIcon1.ShowBalloonTip(3000)
                                                Dim arquivo As New StreamWriter(path, True)
                                                ' The control line holds job id, submitter and two
                                                ' "ND" fields separated by "$", appended to the
                                                ' file.
                                                arquivo.WriteLine(job.JobIdentifier & "$" & job.Submitter & "$" & "ND" & "$" & "ND")
                                                arquivo.Close()

                                            ElseIf tot < 0 Then
                                                NotifyIcon1.BalloonTipTitle = "OBMENO SH Monitor"
                                                NotifyIcon1.BalloonTipText = "Você chegou ao seu limite de impressões (Cota), o trabalho será cancelado!"
                                                NotifyIcon1.ShowBalloonTip(3000)
                                                funcoes.logerro("Impressão", "Impressão cancelada por ter excedido a cota!")
                                                Try
                                                    If File.Exists(patherro) Then
                                                        File.Delete(patherro)
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                                job.Cancel()
                                            Else

                                                NotifyIcon1.BalloonTipTitle = "OBMENO SH Monitor"
                                                NotifyIcon1.BalloonTipText = "Impressão enviada com sucesso! ID:" & job.JobIdentifier & vbNewLine & "Nome: " & job.Name & vbNewLine & "Por: " & job.Submitter & vbNewLine & "Cota Restante: " & tot
                                                funcoes.logerro("Impressão", "Impressão enviada com sucesso! ID:" & job.JobIdentifier & vbNewLine & "Nome: " & job.Name & vbNewLine & "Por: " & job.Submitter)
                                                NotifyIcon1.ShowBalloonTip(3000)

                                                Dim arquivo As New StreamWriter(path, True)
                                                arquivo.WriteLine(job.JobIdentifier & "$" & job.Submitter & "$" & "ND" & "$" & "ND")
                                                arquivo.Close()
                                            End If
                                        End If

                                    Else ' caso não tenha cota
                                        Dim arquivo As New StreamWriter(path, True)
                                        arquivo.WriteLine(job.JobIdentifier & "$" & job.Submitter & "$" & "ND" & "$" & "ND")
                                        arquivo.Close()
                                        NotifyIcon1.BalloonTipTitle = "OBMENO SH Monitor"
                                        NotifyIcon1.BalloonTipText = "Impressão enviada com sucesso! ID:" & job.JobIdentifier & vbNewLine & "Nome: " & job.Name & vbNewLine & "Por: " & job.Submitter
                                        NotifyIcon1.ShowBalloonTip(3000)
                                    End If
                                End If
                            End If

                        End If

                    Next

                End If
            Next
        Catch ex As Exception
            ' Any error in the loop, such as a queue name that no longer exists, stops the timer
            ' and empties the printer list so that inicia(True) can rebuild it; if that rebuild
            ' finds no printers, the form closes.
            funcoes.logerro("Monitor:", ex.Message & vbNewLine & "Recarregando informações!")

            Timer1.Enabled = False
            funcoes.impressorasmonitor = "ND"
            inicia(True)
        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        monitor()
    End Sub



    ''' <summary>
    ''' Closes the form when the exit menu item fires this handler.
    ''' </summary>
    Private Sub SairToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Config.exe is looked for in the application's own folder; a missing file gives a critical
    ''' message, and a failed start shows the exception text.
    ''' </summary>
    Private Sub ConfiguraçõesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfiguraçõesToolStripMenuItem.Click
        Dim caminho As String = funcoes.diratual & "\Config.exe"
        Try
            If File.Exists(caminho) Then
                Process.Start(caminho)
            Else
                MsgBox("Não foi possível encontrar o executavel para configuração!", MsgBoxStyle.Critical, "Aviso:")
            End If
        Catch ex As Exception
            MsgBox("Nao foi possível iniciar as configurações!" & vbNewLine & ex.Message, MsgBoxStyle.Information, "Aviso:")
        End Try
    End Sub

    ''' <summary>
    ''' Typing a fixed text into the menu text box closes the form.
    ''' </summary>
    Private Sub ToolStripTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBox1.TextChanged
        If ToolStripTextBox1.Text = "senha007" Then
            Me.Close()
        End If
    End Sub
End Class
