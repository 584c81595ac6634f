' STAND-IN for the Windows print spooler (System.Printing, which Mono does not have).
' It keeps only the members that 001 and 002 call, and does their work on a spool folder:
' the folder named by the environment variable PRINTSPOOL, else "spool" beside the programs.
' One folder a queue (named as the printer), one text file "<id>.job" a job, with the lines
'   id=7
'   titulo=Relatorio
'   usuario=maria
'   paginas=2
'   estado=            (empty: new; pausado, imprimindo, spooling or excluindo)
' A job is printed to a queue by writing such a file. Pause and Resume write the state;
' a resumed job prints and leaves the queue at the next reading of it; Cancel removes it.
Imports System.Collections.Generic
Imports System.IO

Namespace Global.System.Printing

    Public Class LocalPrintServer
        Private ReadOnly pasta As String

        Public Sub New()
            pasta = Environment.GetEnvironmentVariable("PRINTSPOOL")
            If String.IsNullOrEmpty(pasta) Then pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "spool")
        End Sub

        Public Function GetPrintQueue(ByVal printQueueName As String) As PrintQueue
            Dim fila As String = Path.Combine(pasta, printQueueName)
            If Not Directory.Exists(fila) Then
                Throw New InvalidOperationException("An exception occurred while creating the PrintQueue object. Printer name is invalid: " & printQueueName)
            End If
            Return New PrintQueue(printQueueName, fila)
        End Function
    End Class

    Public Class PrintQueue
        Private ReadOnly pasta As String

        Friend Sub New(ByVal nome As String, ByVal pasta As String)
            Name = nome
            Me.pasta = pasta
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property FullName As String
            Get
                Return Name
            End Get
        End Property

        ' Reads the queue as it is now. Jobs that were resumed have printed: they leave it here.
        Public Function GetPrintJobInfoCollection() As PrintJobInfoCollection
            Dim jobs As New List(Of PrintSystemJobInfo)
            For Each arquivo In Directory.GetFiles(pasta, "*.job")
                Dim job As New PrintSystemJobInfo(arquivo)
                If job.IsPrinting Then
                    File.Delete(arquivo)
                Else
                    jobs.Add(job)
                End If
            Next
            jobs.Sort(Function(a, b) a.JobIdentifier.CompareTo(b.JobIdentifier))
            Return New PrintJobInfoCollection(jobs)
        End Function
    End Class

    Public Class PrintJobInfoCollection
        Implements IEnumerable(Of PrintSystemJobInfo)
        Private ReadOnly jobs As List(Of PrintSystemJobInfo)

        Friend Sub New(ByVal jobs As List(Of PrintSystemJobInfo))
            Me.jobs = jobs
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return jobs.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of PrintSystemJobInfo) Implements IEnumerable(Of PrintSystemJobInfo).GetEnumerator
            Return jobs.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return jobs.GetEnumerator()
        End Function
    End Class

    Public Class PrintSystemJobInfo
        Private ReadOnly arquivo As String
        Private ReadOnly campos As New Dictionary(Of String, String)

        Friend Sub New(ByVal arquivo As String)
            Me.arquivo = arquivo
            For Each linha In File.ReadAllLines(arquivo)
                Dim i As Integer = linha.IndexOf("="c)
                If i > 0 Then campos(linha.Substring(0, i).Trim()) = linha.Substring(i + 1).Trim()
            Next
        End Sub

        Private Function Campo(ByVal nome As String) As String
            Dim valor As String = Nothing
            If campos.TryGetValue(nome, valor) Then Return valor
            Return ""
        End Function

        Public ReadOnly Property JobIdentifier As Integer
            Get
                Return Integer.Parse(Campo("id"))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Campo("titulo")
            End Get
        End Property

        Public ReadOnly Property Submitter As String
            Get
                Return Campo("usuario")
            End Get
        End Property

        Public ReadOnly Property NumberOfPages As Integer
            Get
                Dim paginas As Integer
                Integer.TryParse(Campo("paginas"), paginas)
                Return paginas
            End Get
        End Property

        Public ReadOnly Property IsPaused As Boolean
            Get
                Return Campo("estado") = "pausado"
            End Get
        End Property

        Public ReadOnly Property IsPrinting As Boolean
            Get
                Return Campo("estado") = "imprimindo"
            End Get
        End Property

        Public ReadOnly Property IsSpooling As Boolean
            Get
                Return Campo("estado") = "spooling"
            End Get
        End Property

        Public ReadOnly Property IsDeleting As Boolean
            Get
                Return Campo("estado") = "excluindo"
            End Get
        End Property

        Public Sub Pause()
            MudaEstado("pausado")
        End Sub

        Public Sub [Resume]()
            MudaEstado("imprimindo")
        End Sub

        Public Sub Cancel()
            File.Delete(arquivo)
        End Sub

        ' Writes the state into the job's file; a job that has left the queue throws, as on Windows.
        Private Sub MudaEstado(ByVal estado As String)
            If Not File.Exists(arquivo) Then Throw New InvalidOperationException("The job is no longer in the queue.")
            campos("estado") = estado
            Dim linhas As New List(Of String)
            For Each par In campos
                linhas.Add(par.Key & "=" & par.Value)
            Next
            File.WriteAllLines(arquivo, linhas)
        End Sub
    End Class

End Namespace
