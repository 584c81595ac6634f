' Runs as a Windows service that checks an update server for newer builds of two executables in
' its own folder and replaces them. A timer calls verificaupdates, which first runs verificagui
' for the desktop program and then handles the monitor executable. Each compares the local file
' version from GetFileVersionInfo with a version string fetched by GetPage. When the remote
' version is higher, the running copy is stopped (by service stop or by killing processes), the
' old file is deleted, and a new one is downloaded asynchronously, with the completion handler
' restarting it. Failures are appended to daily text logs in a log folder beside the executable,
' through logerro and diratual.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Linq
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports System.Diagnostics
Imports System.Net
Imports System.Security
Imports System.Text.Encoding
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Security.AccessControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class OBMENOUpdateMonitor
	Inherits System.ServiceProcess.ServiceBase

	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' The constructor registers this source under this log name if it is absent, and creating a
	''' source needs administrative rights.
	''' </summary>
	Public Const EvtLogSource As String = "MTSSH"
	Public Const EvtLogName As String = "UpdateMonitor"

	''' <summary>
	''' Fires verificaupdates; OnStart sets its interval to 14400000 ms, which is 4 hours.
	''' </summary>
	Public updtimer As New System.Timers.Timer()
	Public sisfecha As New System.Timers.Timer()
	''' <summary>
	''' These hold "ND" unless lerproxy finds three question-mark-separated values in proxy.ini.
	''' </summary>
	Public endproxy As String = "ND"
	Public userproxy As String = "ND"
	Public passproxy As String = "ND"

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

	' The main entry point for the process
	<MTAThread()> _
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Shared Sub Main()
		Dim ServicesToRun() As System.ServiceProcess.ServiceBase

		' More than one NT Service may run within the same process. To add
		' another service to this process, change the following line to
		' create a second service object. For example,
		'
		'   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
		'
		ServicesToRun = New System.ServiceProcess.ServiceBase() {New OBMENOUpdateMonitor()}

		System.ServiceProcess.ServiceBase.Run(ServicesToRun)
	End Sub

	'Required by the Component Designer
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.EventLog1 = New System.Diagnostics.EventLog()
		CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ServiceName = "OBMENOUpdateMonitor"
		CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

	Friend WithEvents EventLog1 As System.Diagnostics.EventLog
	Sub logerro(titulo As String, msg As String)
		Dim caminho As String
		' Day, month and year are joined without zero padding, so day 5 of month 3 gives
		' "5-3-<year>.txt", and each day gets its own file.
		Dim datanome As String = DateTime.Now.Day & "-" & DateTime.Now.Month & "-" & DateTime.Now.Year & ".txt"
		Dim dataevento As String = DateTime.Now.Date & " - " & DateTime.Now.Hour & ":" & DateTime.Now.Minute
		Dim arquivoerro As StreamWriter
		caminho = diratual() & "log\U" + datanome

		' Append mode adds each entry to that day's file; the log folder must already exist, and
		' OnStart creates it.
		arquivoerro = New System.IO.StreamWriter(caminho, True)
		arquivoerro.WriteLine(dataevento & " - " & titulo & " - " & msg)
		arquivoerro.Close()
	End Sub
	Function diratual() As String
		' Trims and then re-adds exactly one separator, so callers can append file names whether
		' or not the base directory already ends with one.
		Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
	End Function
	''' <summary>
	''' Returns True both after a stop that completes within 30 seconds and when the service was not
	''' running; any exception, including the WaitForStatus timeout, gives False, and
	''' verificaupdates then skips the replacement.
	''' </summary>
	Function paraservico() As Boolean
		Try
			Dim ServiceController As New ServiceProcess.ServiceController("MimeTec")
			If ServiceController.Status = ServiceProcess.ServiceControllerStatus.Running Then
				ServiceController.Stop()
				ServiceController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
				Return True
			End If
			Return True
		Catch ex As Exception
			Return False
		End Try

	End Function
	''' <summary>
	''' Also used as a DownloadFileCompleted handler through a relaxed delegate; a start failure
	''' only returns False and is not logged.
	''' </summary>
	Function iniciaservico() As Boolean
		Try
			Dim ServiceController As New ServiceProcess.ServiceController("MimeTec")
			ServiceController.Start()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	Public Sub New()
		MyBase.New()

		InitializeComponent()
		If Not System.Diagnostics.EventLog.SourceExists(EvtLogSource) Then
			System.Diagnostics.EventLog.CreateEventSource(EvtLogSource, EvtLogName)
		End If
		EventLog1.Source = EvtLogSource
	End Sub
	Sub permissao()
		Dim dir, grupo, grupoeng As String
		dir = diratual()
		grupo = "Todos"
		grupoeng = "Everyone"
		Dim DirInfo As New DirectoryInfo(dir)
		Dim dSecurity As New DirectorySecurity()
		Try
			dSecurity = DirInfo.GetAccessControl()
			dSecurity.AddAccessRule(New FileSystemAccessRule(grupo, FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
			DirInfo.SetAccessControl(dSecurity)
		Catch ex As Exception
			Try
				dSecurity.AddAccessRule(New FileSystemAccessRule(grupoeng, FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
				DirInfo.SetAccessControl(dSecurity)
			Catch exx As Exception
			End Try
		End Try

	End Sub
	Protected Overrides Sub OnStart(ByVal args() As String)
		System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
		' Runs before the log folder is created, so that folder inherits the new rule.
		permissao()
		If Not Directory.Exists(diratual() & "log") Then
			Directory.CreateDirectory(diratual() & "log")
		End If
		Try
			AddHandler sisfecha.Elapsed, AddressOf Me.Stop
			sisfecha.Interval = 5000

			AddHandler updtimer.Elapsed, AddressOf Me.verificaupdates
			' The first check happens only after one full interval, not at startup.
			updtimer.Interval = 14400000
			updtimer.Enabled = True
		Catch ex As Exception
			logerro("Erro", ex.Message)
		End Try

	End Sub
	''' <summary>
	''' Content that is "", "ERRO" or "ND?ND?ND" keeps the defaults; otherwise fields 0, 1 and 2 of
	''' the split on '?' become address, user and password, and with fewer fields the exception is
	''' swallowed after any earlier assignments.
	''' </summary>
	Sub lerproxy()
		Try
			Dim dirproxy, dados As String
			Dim objReader As StreamReader
			Dim vetor() As String
			dados = ""
			dirproxy = diratual() & "proxy.ini"
			If File.Exists(dirproxy) Then
				objReader = New StreamReader(dirproxy)
				dados = objReader.ReadToEnd()
				objReader.Close()
				If dados = "" Or dados = "ERRO" Then
					Exit Sub
				End If
				If dados <> "ND?ND?ND" Then
					vetor = dados.Split("?"c)
					endproxy = vetor(0)
					userproxy = vetor(1)
					passproxy = vetor(2)
				End If
			End If
		Catch ex As Exception
		End Try
	End Sub
	Function GetPage(pageUrl As String) As String

		Try
			' When a file named fah.txt exists in the service folder, each requested URL is
			' logged.
			If File.Exists(diratual() & "fah.txt") Then
				logerro("DEBUG", pageUrl)
			End If


			Dim content As String = ""
			Dim request As HttpWebRequest = CType(WebRequest.Create(pageUrl), HttpWebRequest)
			request.Timeout = 4000
			request.ProtocolVersion = Version.Parse("1.0")
			Dim response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)

			Using sr As New StreamReader(response.GetResponseStream())
				content = sr.ReadToEnd()
			End Using
			response.Close()

			' Decodes the space entity, then turns every remaining '&' into 'E', so the returned
			' text never contains '&'.
			content = Replace(content, "&#032;", " ")
			content = Replace(content, "&#32;", " ")
			content = Replace(content, "&", "E")
			Return content

		Catch ex As Exception
			logerro("HTTP", ex.Message)
			' Callers test for this sentinel, so a server reply of exactly "ERRO" is treated as a
			' failure too.
			Return "ERRO"
		End Try
	End Function
	Sub verificaupdates()
		verificagui()
		Dim versao, nversao As String
		If File.Exists(diratual() & "Monitor-OBMENO.exe") Then
			versao = GetFileVersionInfo(diratual() & "Monitor-OBMENO.exe").ToString
		Else
			versao = "0.0.0.0"
		End If

		nversao = GetPage("http://updates.example/mimetec/update.php?tipo=monbase")

		If nversao <> "ERRO" Then
			If New Version(nversao) > New Version(versao) Then
				If paraservico() = True Then
					If File.Exists(diratual() & "Monitor-OBMENO.exe") Then
						My.Computer.FileSystem.DeleteFile(diratual() & "Monitor-OBMENO.exe")
					End If
					Dim fileUrl As Uri = New Uri("http://updates.example/mimetec/Monitor-OBMENO.zip")
					Dim oClient As New WebClient()
					' The handler restarts the service when the download ends, whether the
					' download succeeded or failed.
					AddHandler oClient.DownloadFileCompleted, AddressOf Me.iniciaservico
					oClient.DownloadFileAsync(fileUrl, diratual() & "Monitor-OBMENO.exe")

				End If


			End If
		Else
			logerro("Update", "Não foi possível verificar atualizações!")
		End If
	End Sub
	Sub verificagui()
		Dim versao, nversao As String
		If File.Exists(diratual() & "MimeTec.exe") Then
			versao = GetFileVersionInfo(diratual() & "MimeTec.exe").ToString
		Else
			versao = "0.0.0.0"
		End If

		nversao = GetPage("http://updates.example/mimetec/update.php?tipo=mongui")
		If nversao <> "ERRO" Then
			If New Version(nversao) > New Version(versao) Then
				' Matches processes by name without the extension.
				Dim AllProcess() As Process = Process.GetProcessesByName("MimeTec")
				Try
					For Each MyProcess As Process In AllProcess

						MyProcess.Kill()

					Next
					' The pauses give the killed processes time to release the file before it is
					' deleted and before the new download starts.
					Thread.Sleep(1500)
					If File.Exists(diratual() & "MimeTec.exe") Then
						My.Computer.FileSystem.DeleteFile(diratual() & "MimeTec.exe")
					End If
					Thread.Sleep(1500)
					Dim fileUrl As Uri = New Uri("http://updates.example/mimetec/MimeTec.zip")
					Dim oClient As New WebClient()
					' The handler launches the program only if no process with that name is
					' running.
					AddHandler oClient.DownloadFileCompleted, AddressOf Me.iniciagui
					oClient.DownloadFileAsync(fileUrl, diratual() & "MimeTec.exe")
				Catch ex As Exception
					logerro("Update", ex.Message)

				End Try

			End If
		End If
	End Sub
	Sub iniciagui()
		Dim AllProcess() As Process = Process.GetProcessesByName("MimeTec")
		Dim existe As Boolean = False
		For Each MyProcess As Process In AllProcess
			existe = True
		Next
		If existe = False Then
			Dim caminho As String = diratual() & "MimeTec.exe"
			If File.Exists(caminho) Then
				Shell(caminho, AppWinStyle.MinimizedFocus)
			End If

		End If
	End Sub
	Private Function GetFileVersionInfo(filename As String) As Object
		If Not File.Exists(filename) Then
			Return "0.0.0.0"
		End If

		Try
			Return Version.Parse(FileVersionInfo.GetVersionInfo(filename).FileVersion)

		Catch ex As Exception
			Return "0.0.0.0"
		End Try
	End Function

	Protected Overrides Sub OnStop()
		' Only records the stop in the daily log.
		logerro("Serviço", "Serviço parado!")
	End Sub

End Class
