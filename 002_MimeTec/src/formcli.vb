' Login form for one held print job. It fills in the user name and, in client mode, a destination
' list read from clientes.txt. It then checks the credentials with the panel and writes the job's
' control file before closing.
Imports System.IO
Public Class formcli

    Private Sub formcli_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
        TextBox1.Text = funcoes.usuario
        ComboBox1.Items.Clear()
        ' Blank lines are skipped, and the list is shown only when tipocliente is set.
        If funcoes.tipocliente = True And File.Exists(funcoes.diratual() & "clientes.txt") Then
            For Each cliente As String In File.ReadAllLines(funcoes.diratual() & "clientes.txt")
                If cliente <> "" Then ComboBox1.Items.Add(cliente)
            Next
        End If
        ComboBox1.Visible = funcoes.tipocliente
    End Sub

    ''' <summary>
    ''' Sends the user and password to the panel; an accepted user gets the control file
    ''' "fila-id.fah" with "id$usuario$para$obs" that the service reads to report and release the job.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Or TextBox2.Text = "" Then
            MsgBox("Faltou preencher o usuário e a senha!", MsgBoxStyle.Information, "Aviso:")
            Exit Sub
        End If
        Dim resposta As String = funcoes.GetPage(funcoes.ipglobal & "uspw.php?cli=" & funcoes.nomecliente & "&user=" & Uri.EscapeDataString(TextBox1.Text) & "&senha=" & Uri.EscapeDataString(TextBox2.Text))
        ' An empty answer, a failed fetch ("ERRO") and a refusal ("ND") all get the same message,
        ' and the form stays open for another try.
        If resposta = "" Or resposta = "ERRO" Or resposta = "ND" Then
            MsgBox("Usuário ou senha incorretos!", MsgBoxStyle.Information, "Aviso:")
            Exit Sub
        End If
        Dim para As String = "ND"
        If funcoes.tipocliente = True And ComboBox1.Text <> "" Then para = ComboBox1.Text
        ' The queue in Label9 and the job id in Label15 name the file, so HP1 and 7 give
        ' "HP1-7.fah"; because it opens for appending, another submission adds a line.
        Dim arquivo As New StreamWriter(funcoes.diratual() & Label9.Text & "-" & Label15.Text & ".fah", True)
        arquivo.WriteLine(Label15.Text & "$" & TextBox1.Text & "$" & para & "$" & "ND")
        arquivo.Close()
        Me.Close()
    End Sub
End Class
