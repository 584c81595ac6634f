' Runs as a Windows service that holds print jobs on the local print server until they are
' authorised, then releases and reports them. OnStart grants wide rights on the program directory,
' writes a startup Run entry, clears stale .fah marker files and calls fahzim. fahzim checks the
' stored key against a remote server, reads the client name and the quota and password modes,
' loads the printer list and enables one of two 100 ms polling timers: monitor for password mode,
' cotasemsenha otherwise. Both handlers share the emciclo lock. On any error they clear the
' printer list and call fahzim(True) to reload. sisfecha stops the service 5 seconds after any
' fatal startup condition, and updtimer checks for updates every four hours.
Imports System.ServiceProcess
Imports System.Printing
Imports System.IO
Imports System.Threading
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Inicio
    Inherits System.ServiceProcess.ServiceBase
    Private components As System.ComponentModel.IContainer
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
    ''' <summary>
    ''' Event source name. It is created in the constructor if absent and registered under the log
    ''' named by EvtLogName.
    ''' </summary>
    Const EvtLogSource As String = "VELTAREN"
    ''' <summary>
    ''' Also used as the service name and as the Run value name written by registro.
    ''' </summary>
    Const EvtLogName As String = "MimeTec"
    ''' <summary>
    ''' Its Elapsed handler is Stop, so enabling it shuts the service down about 5 seconds later;
    ''' every fatal path sets Enabled = True instead of stopping directly.
    ''' </summary>
    Public sisfecha As New System.Timers.Timer
    Private sismonitor As New System.Timers.Timer
    Private updtimer As New System.Timers.Timer
    Private sismonsc As New System.Timers.Timer
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on pool threads even while an earlier handler is still
    ''' running, so the handlers use TryEnter on this object and skip a tick that arrives mid-cycle
    ''' instead of queuing it.
    ''' </summary>
    Private emciclo As New Object 'um ciclo de monitor ou cotasemsenha por vez


#Region "comportamento basico"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    ''' <summary>
    ''' ServiceBase.Run blocks this thread until every service in the array has stopped.
    ''' </summary>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Inicio}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EventLog1 = New System.Diagnostics.EventLog
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Inicio
        '
        Me.ServiceName = EvtLogName
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' The constructor does not catch exceptions, so if the event source cannot be checked or
    ''' created here, the service object is never built.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        If Not EventLog.SourceExists(EvtLogSource) Then
            EventLog.CreateEventSource(EvtLogSource, EvtLogName)
        End If
        EventLog1.Source = EvtLogSource

    End Sub
#End Region

    ''' <summary>
    ''' Points the HKLM Run value at the executable in diratual(), rewriting it only when the stored
    ''' path differs. A missing Run key or denied write access raises an exception that is logged
    ''' rather than thrown.
    ''' </summary>
    Public Sub registro()
        Try
            Dim chave As RegistryKey
            Dim subchave As RegistryKey
            Dim verifica As String
            chave = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            subchave = chave.OpenSubKey("Microsoft\Windows\CurrentVersion\Run", True)
            verifica = subchave.GetValue(EvtLogName)

            If verifica <> diratual() & "MimeTec.exe" Then
                logerro("Registro", "Criando inicialização!", False)
                subchave.SetValue(EvtLogName, diratual() & "MimeTec.exe")
            End If

        Catch ex As Exception
            logerro("Registro", "ERRO: " + ex.Message, False)
        End Try
    End Sub
    Public Sub verificaupdates()
        Try
            Dim versao As String
            Dim baixa As Boolean = False

            If File.Exists(diratual() & "UpdateMonitor.exe") Then
                versao = GetFileVersionInfo(diratual() & "UpdateMonitor.exe").ToString
            Else
                versao = "0.0.0.0"
                baixa = True
            End If

            If Not baixa Then
                Dim nversao = GetPage("http://www.printsrv.example/mimetec/update.php?tipo=monupdate")
                ' GetPage results are compared against "ERRO" as the failure value throughout this
                ' class.
                If nversao <> "ERRO" Then
                    If New Version(nversao) > New Version(versao) Then

                        If paraservico() Then
                            baixa = True
                        End If
                    End If
                Else
                    logerro("Update", "Não foi possível verificar atualizações!", False)
                End If
            End If

            ' The sleeps space out the stop, the delete and the download; the download is
            ' asynchronous, and iniciaservico runs when it completes.
            If baixa Then
                System.Threading.Thread.Sleep(1000)

                If File.Exists(diratual() & "UpdateMonitor.exe") Then
                    My.Computer.FileSystem.DeleteFile(diratual() & "UpdateMonitor.exe")
                End If

                System.Threading.Thread.Sleep(1500)

                Dim uri As New System.Uri("http://www.printsrv.example/mimetec/UpdateMonitor.zip")
                Dim WC As New System.Net.WebClient

                AddHandler WC.DownloadFileCompleted, AddressOf iniciaservico
                WC.DownloadFileAsync(uri, diratual() & "UpdateMonitor.exe")
            End If
        Catch ex As Exception
            logerro("Update", ex.Message, False)
        End Try
    End Sub
    Public Sub permissao()
        Dim Permissoes As DirectorySecurity
        Dim pt, en As String

        pt = "Todos"
        en = "Everyone"
        Dim dir As New DirectoryInfo(diratual())
        Permissoes = New DirectorySecurity()

        Try
            Permissoes = dir.GetAccessControl

            Permissoes.AddAccessRule(New FileSystemAccessRule(pt, FileSystemRights.FullControl, InheritanceFlags.ContainerInherit _
            Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
            dir.SetAccessControl(Permissoes)
        Catch Ex As Exception
            Try
                Permissoes.AddAccessRule(New FileSystemAccessRule(en, FileSystemRights.FullControl, InheritanceFlags.ContainerInherit _
                Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
                dir.SetAccessControl(Permissoes)
            Catch EX2 As Exception

            End Try
        End Try



    End Sub
    ''' <summary>
    ''' Setting CheckForIllegalCrossThreadCalls to False switches off the WinForms check that UI
    ''' controls are only touched from their creating thread.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        ' Permissions come first so that the file deletions and the log folder creation below work
        ' in the program directory.
        permissao()
        registro()


        Try
            ' Marker files from a previous run are removed so that no job starts out looking
            ' already released. Only IOException is caught here.
            Dim filesToDelete As String() = Directory.GetFiles(diratual(), "*.fah")
            Dim d As Integer = 0
            Do While (d < filesToDelete.Length)
                File.Delete(filesToDelete(d))
                d = (d + 1)
            Loop
        Catch ex As IOException
            logerro("DINI", ex.Message, False)
        End Try


        ' The handlers take no arguments; VB's relaxed delegate conversion lets them bind to
        ' ElapsedEventHandler. Intervals: 5000 ms for sisfecha, 14,400,000 ms (four hours) for
        ' updtimer, and 100 ms for both monitors. No timer is enabled here; fahzim decides which
        ' ones start.
        AddHandler sisfecha.Elapsed, AddressOf [Stop]
        sisfecha.Interval = 5000
        AddHandler updtimer.Elapsed, AddressOf verificaupdates
        updtimer.Interval = 14400000
        AddHandler sismonitor.Elapsed, AddressOf Me.monitor
        sismonitor.Interval = 100
        AddHandler sismonsc.Elapsed, AddressOf cotasemsenha
        sismonsc.Interval = 100

        If Not Directory.Exists(diratual() & "log") Then
            Directory.CreateDirectory(diratual() & "log")
        End If

        ' Called synchronously, so the key check and its retries, up to six requests with 2 s
        ' pauses, happen inside OnStart.
        fahzim()

    End Sub
    ''' <summary>
    ''' Builds the default spool path from the system drive, then replaces it with the registry
    ''' DefaultSpoolDirectory value. For example, "C:\Windows\system32" plus a separator has root
    ''' "C:\", which gives "C:\Windows\system32\spool\PRINTERS". If the Printers key is missing, the
    ''' resulting exception is logged and the default is kept.
    ''' </summary>
    Public Sub pegaspool()
        spooler = IO.Path.GetPathRoot(Environment.SystemDirectory & IO.Path.DirectorySeparatorChar) & "Windows\system32\spool\PRINTERS"
        Try
            Dim chave As RegistryKey
            chave = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers", False)
            spooler = chave.GetValue("DefaultSpoolDirectory")
        Catch ex As Exception
            logerro("spooler", ex.Message, False)
        End Try

    End Sub
    ''' <summary>
    ''' With reboot False it first validates the key file and loads client settings; with reboot
    ''' True, as called from the monitor error handlers, it skips straight to clearing markers and
    ''' reloading printers.
    ''' </summary>
    Public Sub fahzim(Optional ByVal reboot As Boolean = False)

        Try
            If reboot = False Then

                Dim arq As String
                arq = diratual() + "fahsys.dll"

                If File.Exists(arq) Then
                    Dim Reader As StreamReader = New StreamReader(arq)
                    Dim Line As String = Reader.ReadToEnd
                    Reader.Close()


                    ' An empty or "ERRO" key file is deleted and the method returns without
                    ' enabling any timer, including sisfecha.
                    If (Line = "") Or Line = "ERRO" Then
                        logerro("Chave:", "Erro ao carregar a chave existente", False)
                        Try
                            File.Delete(arq)
                        Catch ex As Exception
                            logerro("Chave:", ex.Message, False)
                        End Try
                        Exit Sub
                    Else


                        Dim tenta = 0
                        Dim Pag As String
                        ' Retries while the server answers "ERRO", empty or "ND". Attempts with
                        ' tenta 0 to 4 sleep 2 s and retry; the sixth failed attempt finds tenta =
                        ' 5 and schedules shutdown. That makes six requests and about 10 s of
                        ' sleeping.
                        Do While True
                            Pag = GetPage("http://www.printsrv.example/mimetec/chave.php?id=" + Line)
                            If Pag = "ERRO" Or Pag = "" Or Pag = "ND" Then
                                If tenta >= 5 Then
                                    logerro("Chave", "Não foi possível se conectar ao servidor! Verifique se está conectado á internet!", True)
                                    sisfecha.Enabled = True
                                    Exit Sub
                                Else
                                    tenta = tenta + 1
                                End If
                            Else


                                Exit Do
                            End If
                            Thread.Sleep(2000)
                        Loop

                        tenta = 0
                        ' The answer uses "#@#" between fields. For example, "abc#@#1#@#1#@#0"
                        ' becomes {"abc","1","1","0"}: client abc, active, quota mode 1 and
                        ' password mode 0, which later selects cotasemsenha. A second field of "0"
                        ' disables the service. Fewer than four fields throws IndexOutOfRange,
                        ' which the outer catch turns into shutdown.
                        Pag = Replace(Pag, "#@#", "§")
                        Dim gl As String() = Pag.Split("§")
                        If gl(1) = "0" Then
                            logerro("Sistema", "Desativando sistema. Uso não autorizado!", True)
                            sisfecha.Enabled = True
                            Exit Sub
                        End If
                        nomecliente = gl(0)
                        tipocota = gl(2)
                        tiposenha = gl(3)
                    End If

                Else
                    logerro("Chave", "Chave não configurada!", True)
                    sisfecha.Enabled = True
                    Exit Sub
                End If

            End If


            ' Markers are cleared again because the reboot path reaches here too. Jobs still
            ' queued lose their release markers and are held again on the next tick.
            Try
                Dim filesToDelete As String() = Directory.GetFiles(diratual(), "*.fah")
                Dim d As Integer = 0
                Do While (d < filesToDelete.Length)
                    File.Delete(filesToDelete(d))
                    d = (d + 1)
                Loop
            Catch ex As IOException
                logerro("DINI", ex.Message, False)
            End Try


            ' lermaquinasconfig is tried first and carregaimpressoras is the fallback. When either
            ' returns True, tiposenha above zero starts monitor and anything else starts
            ' cotasemsenha; the update timer starts in both cases. If both return False, the
            ' service shuts down.
            If lermaquinasconfig() Then
                If tiposenha > 0 Then
                    sismonitor.Enabled = True
                Else
                    sismonsc.Enabled = True
                End If

                updtimer.Enabled = True
            Else

                If carregaimpressoras() = True Then
                    If tiposenha > 0 Then
                        sismonitor.Enabled = True
                    Else
                        sismonsc.Enabled = True
                    End If

                    updtimer.Enabled = True
                Else
                    logerro("Monitoramento", "Sem maquinas para monitorar!", True)
                    sisfecha.Enabled = True
                End If
            End If


        Catch ex As Exception
            logerro("Iniciando", ex.ToString, False)
            sisfecha.Enabled = True
        End Try

    End Sub
    ''' <summary>
    ''' Password-mode cycle, repeated every 100 ms. A job is released only when a per-job .fah file
    ''' with '$'-separated content exists in diratual(). It is reported once, recorded by an
    ''' "F"-prefixed marker, and resumed.
    ''' </summary>
    Public Sub monitor()
        If Not System.Threading.Monitor.TryEnter(emciclo) Then Exit Sub
        Try

            Dim impresoras_arr As String()
            Dim printServer As New LocalPrintServer()
            ' Exit Sub inside this Try still runs the Finally block, so the lock is released.
            If impressorasmonitor = "ND" Or impressorasmonitor = "" Then
                logerro("Monitor", "Sem impressoras a serem monitoradas!", True)
                sismonitor.Enabled = False
                sisfecha.Enabled = True
                Exit Sub
            End If
            impresoras_arr = impressorasmonitor.Split("§")
            Dim Quant_imp As Integer = impresoras_arr.Count
            Dim Fila As String
            Dim quantidade As String = ""

            ' Builds one "0" per printer; with three printers, quantidade is "000".
            For w As Integer = 1 To Quant_imp Step 1
                If quantidade = "" Then
                    quantidade = "0"
                Else
                    quantidade = quantidade & "0"
                End If
            Next w

            Fila = ""
            Dim queue As PrintQueue
            ' Concatenates the job counts. Counts 0, 2 and 0 give "020", which does not match
            ' "000". Any nonzero count adds a nonzero digit, so the strings match only when every
            ' queue is empty.
            For Each Impressora In impresoras_arr
                queue = printServer.GetPrintQueue(Impressora)
                Dim Jobs As PrintJobInfoCollection = queue.GetPrintJobInfoCollection()
                If Fila = "" Then
                    Fila = Jobs.Count
                Else
                    Fila = Fila & Jobs.Count
                End If
            Next

            If Fila = quantidade Then


                ' With every queue empty, no job can still need a marker, so the shared state is
                ' reset and all .fah files are deleted.
                liberado = False
                tmpnome = "ND"

                Try
                    Dim filesToDelete As String() = Directory.GetFiles(diratual(), "*.fah")
                    Dim d As Integer = 0
                    Do While (d < filesToDelete.Length)
                        File.Delete(filesToDelete(d))
                        d = (d + 1)
                    Loop
                Catch ex As IOException
                    logerro("D", ex.Message, False)
                End Try

            End If

            For Each Impressora In impresoras_arr
                queue = printServer.GetPrintQueue(Impressora)
                Dim qn As PrintJobInfoCollection = queue.GetPrintJobInfoCollection()
                If qn.Count <> 0 Then
                    For Each Impressao In qn

                        Dim arq As String
                        ' File name pattern: queue name, "-", job id, ".fah". A job without this
                        ' file is held paused until the file appears.
                        arq = diratual() & queue.Name & "-" & Impressao.JobIdentifier & ".fah"
                        If File.Exists(arq) Then
                            Dim Reader As StreamReader = New StreamReader(arq)
                            Dim Line As String = Reader.ReadToEnd
                            Reader.Close()

                            ' An empty or "ERRO" file pauses the job and deletes the file, so the
                            ' job waits for a fresh one.
                            If (Line = "") Or (Line = "ERRO") Then
                                Impressao.Pause()
                                Try
                                    File.Delete(arq)
                                Catch err As Exception

                                End Try
                            Else

                                ' Field 1 is used as the user and stored in tmpnome, field 2 is
                                ' sent as "para" and field 3 as "obs". A file with fewer than four
                                ' fields throws and triggers the reload in the catch.
                                Dim tmpimp As String() = Line.Split("$")
                                tmpnome = tmpimp(1)
                                If Not File.Exists(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah") Then
                                    ' The "F" marker is created before reporting, so a job is
                                    ' logged at most once even if the report keeps failing. Later
                                    ' ticks take the Else branch and just resume it.
                                    File.Create(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah").Close()
                                    Dim tenta As Integer = 0
                                    ' Retries while tenta is 5 or less. That gives up to seven
                                    ' requests with 1.2 s pauses, about 7.2 s, all while holding
                                    ' emciclo. The job is resumed whether or not the server
                                    ' answers "OK"; spaces are removed from the answer before the
                                    ' comparison.
                                    Do While True
                                        Dim url As String = ipglobal + "log.php?pag=" & Impressao.NumberOfPages & "&cli=" & nomecliente & "&obs=" & Uri.EscapeDataString(tmpimp(3)) & "&titulo=" & Uri.EscapeDataString(Impressao.Name) & "&usuario=" & Uri.EscapeDataString(tmpimp(1)) & "&maq=" & queue.FullName & "&id=" & Impressao.JobIdentifier & "&para=" & Uri.EscapeDataString(tmpimp(2))
                                        Dim resposta As String = GetPage(url)
                                        resposta = Replace(resposta, " ", "")
                                        If resposta = "OK" Then
                                            Impressao.Resume()
                                            Exit Do
                                        Else
                                            If tenta <= 5 Then
                                                tenta = tenta + 1
                                                Thread.Sleep(1200)
                                            Else
                                                Impressao.Resume()
                                                Exit Do
                                            End If

                                        End If

                                    Loop

                                Else
                                    Impressao.Resume()
                                End If

                            End If
                        Else
                            If Not Impressao.IsPaused Then
                                Impressao.Pause()
                            End If
                        End If
                    Next
                End If


            Next

        Catch ex As Exception
            ' The error path empties the printer list, which makes any tick that gets in report no
            ' printers. fahzim(True) then re-enables a timer while this thread still holds
            ' emciclo, so new ticks skip until the Finally block runs.
            logerro("Monitor:", ex.Message & " - Recarregando", False)
            sismonitor.Enabled = False
            impressorasmonitor = "ND"

            fahzim(True)
        Finally
            System.Threading.Monitor.Exit(emciclo)
        End Try

    End Sub
    ''' <summary>
    ''' Quota mode without passwords. Every job lacking an "F" marker is paused, and is decided only
    ''' once it is no longer spooling, deleting or printing. A spooling job therefore stays paused
    ''' and is decided on a later tick.
    ''' </summary>
    Public Sub cotasemsenha()
        If Not System.Threading.Monitor.TryEnter(emciclo) Then Exit Sub
        Try

            Dim impresoras_arr As String()
            Dim printServer As New LocalPrintServer()
            If impressorasmonitor = "ND" Or impressorasmonitor = "" Then
                logerro("Monitor", "Sem impressoras a serem monitoradas!", True)
                sismonsc.Enabled = False
                sisfecha.Enabled = True
                Exit Sub
            End If
            impresoras_arr = impressorasmonitor.Split("§")

            Dim queue As PrintQueue

            For Each Impressora In impresoras_arr
                queue = printServer.GetPrintQueue(Impressora)
                Dim qn As PrintJobInfoCollection = queue.GetPrintJobInfoCollection()
                If qn.Count <> 0 Then
                    For Each Impressao In qn
                        If Not File.Exists(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah") Then
                            Impressao.Pause()
                        End If
                        If Not Impressao.IsSpooling Then
                            If Not Impressao.IsDeleting Then
                                If Not File.Exists(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah") Then
                                    If Not Impressao.IsPrinting Then
                                        ' With quota mode 1, the server's remaining quota for the
                                        ' submitter decides the job. A failed or "ND" answer
                                        ' cancels it; a negative value cancels it; zero or
                                        ' positive creates the marker, resumes the job and logs
                                        ' it. Any other quota mode always releases.
                                        If tipocota = 1 Then
                                            Dim cotarestante As String
                                            cotarestante = GetPage(ipglobal + "uspw.php?cli=" + nomecliente + "&user=" + Uri.EscapeDataString(Impressao.Submitter))
                                            If (cotarestante = "") Or (cotarestante = "ERRO") Or (cotarestante = "ND") Or (cotarestante = " ND") Then
                                                logimpressao("Impressão", "Erro de comunicação, ou usuário " & Impressao.Submitter & " ainda não está configurado!")
                                                Impressao.Cancel()
                                            Else
                                                ' cotarestante is compared numerically through VB
                                                ' string-to-number conversion. A non-numeric answer
                                                ' throws InvalidCastException and triggers the
                                                ' reload. A remaining quota of exactly zero still
                                                ' prints.
                                                If cotarestante = 0 Then
                                                    File.Create(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah").Close()
                                                    Impressao.Resume()
                                                    logimpressao("Impressão", "Impresso: " & Impressao.NumberOfPages & " Nome: " & Impressao.Name & " Por: " & Impressao.Submitter)
                                                    ' The result of this report is ignored, so the job
                                                    ' is released even if logging fails. This differs
                                                    ' from monitor's retry loop.
                                                    GetPage(ipglobal & "log.php?pag=" & Impressao.NumberOfPages & "&cli=" & nomecliente & "&obs=" & Impressao.JobIdentifier & "&titulo=" & Uri.EscapeDataString(Impressao.Name) & "&usuario=" & Uri.EscapeDataString(Impressao.Submitter) & "&maq=" & queue.FullName & "&id=" & Impressao.JobIdentifier & "&para=ND")
                                                Else
                                                    If cotarestante < 0 Then
                                                        logimpressao("Impressão", "Impressão cancelada por ter excedido a cota!")
                                                        Impressao.Cancel()
                                                    Else

                                                        File.Create(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah").Close()
                                                        Impressao.Resume()
                                                        logimpressao("Impressão", "Impresso: " & Impressao.NumberOfPages & " Nome: " & Impressao.Name & " Por: " & Impressao.Submitter)
                                                        GetPage(ipglobal & "log.php?pag=" & Impressao.NumberOfPages & "&cli=" & nomecliente & "&obs=" & Impressao.JobIdentifier & "&titulo=" & Uri.EscapeDataString(Impressao.Name) & "&usuario=" & Uri.EscapeDataString(Impressao.Submitter) & "&maq=" & queue.FullName & "&id=" & Impressao.JobIdentifier & "&para=ND")
                                                    End If

                                                End If
                                            End If
                                        Else
                                            File.Create(diratual() & "F" & queue.Name & "-" & Impressao.JobIdentifier & ".fah").Close()
                                            Impressao.Resume()
                                            logimpressao("Impressão", "Impresso: " & Impressao.NumberOfPages & " Nome: " & Impressao.Name & " Por: " & Impressao.Submitter)
                                            GetPage(ipglobal & "log.php?pag=" & Impressao.NumberOfPages & "&cli=" & nomecliente & "&obs=" & Impressao.JobIdentifier & "&titulo=" & Uri.EscapeDataString(Impressao.Name) & "&usuario=" & Uri.EscapeDataString(Impressao.Submitter) & "&maq=" & queue.FullName & "&id=" & Impressao.JobIdentifier & "&para=ND")
                                        End If

                                    End If

                                End If
                            End If
                        End If

                    Next


                End If
            Next

        Catch ex As Exception
            ' Same recovery as monitor: clear the printer list, reload through fahzim(True), and
            ' release the lock in Finally.
            logerro("Monitor:", ex.Message & " - Recarregando", False)
            sismonsc.Enabled = False
            impressorasmonitor = "ND"
            fahzim(True)

        Finally
            System.Threading.Monitor.Exit(emciclo)
        End Try
    End Sub
    ''' <summary>
    ''' Reached both from a manual stop and from sisfecha's call to Stop; it only writes a log
    ''' entry.
    ''' </summary>
    Protected Overrides Sub OnStop()
        logerro("Evento", "Monitoramento foi parado!", False)
    End Sub

End Class
