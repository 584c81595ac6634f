Imports System.Net
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The programs' folder is the tests' bin: each test starts it without keys, lists, control files
' or jobs, with an empty log\ (as the services' start leaves it), an empty spool, and the panel
' stand-in as the proxy with a fresh print log.
Public MustInherit Class Ambiente
    Public Shared ReadOnly Pasta As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Public Shared ReadOnly Porta As Integer = New Painel.Servidor(Pasta & "painel.txt", Pasta & "painel").Iniciar(0)

    Sub New()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Porta)
        For Each nome In {"log", "spool", "painel"}
            If Directory.Exists(Pasta & nome) Then Directory.Delete(Pasta & nome, True)
        Next
        Directory.CreateDirectory(Pasta & "painel")
        Directory.CreateDirectory(Pasta & "log")
        For Each arquivo In Directory.GetFiles(Pasta).Where(Function(a) a.EndsWith(".fah") Or {"fahsys.dll", "fahmqn.xml", "clientes.txt", "proxy.ini"}.Contains(Path.GetFileName(a)))
            File.Delete(arquivo)
        Next
    End Sub

    Shared Sub Grava(nome As String, texto As String)
        File.WriteAllText(Pasta & nome, texto)
    End Sub

    Shared Function Le(nome As String) As String
        Return If(File.Exists(Pasta & nome), File.ReadAllText(Pasta & nome), "")
    End Function

    ' The day's log of 001 (prefix ""), its prints ("Imp-") or 003's ("U").
    Shared Function Log(Optional prefixo As String = "") As String
        Return Le("log/" & prefixo & Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year & ".txt")
    End Function

    ' Prints a job to a queue of the spooler stand-in.
    Shared Sub Imprime(fila As String, id As Integer, usuario As String, Optional paginas As Integer = 2)
        Directory.CreateDirectory(Pasta & "spool/" & fila)
        Grava("spool/" & fila & "/" & id & ".job", "id=" & id & vbLf & "titulo=Doc" & id & vbLf & "usuario=" & usuario & vbLf & "paginas=" & paginas)
    End Sub

    ' The job's state: "" new, pausado, imprimindo; "fora" once it has left the queue.
    Shared Function Estado(fila As String, id As Integer) As String
        Dim job = Le("spool/" & fila & "/" & id & ".job")
        If job = "" Then Return "fora"
        Return job.Split(CChar(vbLf)).Where(Function(l) l.StartsWith("estado=")).Select(Function(l) l.Substring(7)).DefaultIfEmpty("").First()
    End Function

    ' Runs acao while every message box it shows is answered with resposta; returns their texts.
    Shared Function Caixas(resposta As DialogResult, acao As Action) As String
        Dim textos = ""
        Dim relogio As New Timer With {.Interval = 100}
        AddHandler relogio.Tick, Sub()
                                     For Each caixa In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                         textos &= caixa.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(caixa).ToString() & "|"
                                         caixa.DialogResult = resposta
                                     Next
                                 End Sub
        relogio.Start()
        acao()
        relogio.Dispose()
        Return textos
    End Function

    ' Stops a service's timers, which would go on running beside the next tests.
    Shared Sub ParaTimers(servico As Object)
        For Each campo In servico.GetType().BaseType.GetFields(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Where(Function(c) c.FieldType Is GetType(Timers.Timer))
            CType(campo.GetValue(servico), Timers.Timer).Enabled = False
        Next
    End Sub

    Shared Function Espera(condicao As Func(Of Boolean), Optional segundos As Integer = 15) As Boolean
        Dim fim = Date.Now.AddSeconds(segundos)
        Do Until condicao() Or Date.Now > fim
            Threading.Thread.Sleep(100)
        Loop
        Return condicao()
    End Function

    ' Waits until an update has downloaded the panel's zip as nome and closed the file.
    Shared Function Baixado(nome As String, zip As String) As Boolean
        Return Espera(Function()
                          Try
                              File.Open(Pasta & nome, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
                              Return File.ReadAllBytes(Pasta & nome).SequenceEqual(File.ReadAllBytes(Pasta & "painel/" & zip))
                          Catch ex As IOException
                              Return False
                          End Try
                      End Function)
    End Function

    ' Writes nome (in the programs' folder) as an assembly whose file version is versao.
    Shared Sub Versao(nome As String, versao As String)
        Dim montagem = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("V" & versao) With {.Version = New Version(versao)}, Emit.AssemblyBuilderAccess.Save, Path.GetDirectoryName(Pasta & nome))
        montagem.DefineDynamicModule("V" & versao, Path.GetFileName(nome))
        montagem.DefineVersionInfoResource()
        montagem.Save(Path.GetFileName(nome))
    End Sub

    ' Windows keys that Mono's registry lacks on a new machine.
    Shared Function Chave(nome As String) As RegistryKey
        Return Registry.LocalMachine.CreateSubKey(nome)
    End Function
End Class
