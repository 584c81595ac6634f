' Activates a product key. The typed key is sent to a remote lookup and the reply is split into
' fields. Flags and the client name are copied into shared funcoes state, the key is saved to a
' file in the program's folder, and Inicio is restarted. Closing the form without a saved key asks
' for confirmation and, if confirmed, also closes Inicio.
Imports System.ComponentModel
Public Class licenca

    ''' <summary>
    ''' Set only after the key file is written; the Closing handler reads it to skip its
    ''' confirmation prompt.
    ''' </summary>
    Private chaveins As Boolean = False

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MsgBox("Faltou preencher com sua chave!", MsgBoxStyle.Information, "Aviso:")
        Else
            Dim infochave As String = funcoes.GetPage("http://licencas.example/monitor/chave.php?id=" & TextBox1.Text)
            ' An empty reply or the markers "ND" and "ERRO" count as an unknown key.
            If infochave = "ND" Or infochave = "" Or infochave = "ERRO" Then
                MsgBox("Não foi possível encontrar informações sobre a sua chave!", MsgBoxStyle.Information, "Aviso:")
            Else
                Try
                    ' Fields arrive separated by "#@#" and are turned into one character so Split
                    ' can use it. A reply with fewer than four fields throws on indexing and ends
                    ' in the outer Catch's "check your key" message.
                    infochave = Replace(infochave, "#@#", "§")
                    Dim infochave2 As String = infochave
                    Dim infos = infochave2.Split("§"c)
                    ' Field 1 equal to "0" marks the key as disabled, and nothing is stored.
                    If infos(1) = "0" Then
                        MsgBox("A sua chave encontra-se desativada! Se tiver dúvidas entre em contato com OBMENO SH - (00) 5555-0100", MsgBoxStyle.Information, "Aviso:")
                    Else

                        If infos(2) = "1" Then
                            funcoes.siscota = True
                        Else
                            funcoes.siscota = False
                        End If

                        ' Field 3 drives two flags: "1" sets only sissenha, "2" sets both sissenha
                        ' and tipocliente, and any other value clears both.
                        If infos(3) = "1" Or infos(3) = "2" Then
                            funcoes.sissenha = True
                        Else
                            funcoes.sissenha = False
                        End If

                        If infos(3) = "2" Then
                            funcoes.tipocliente = True
                        Else
                            funcoes.tipocliente = False
                        End If

                        ' Prefixing "-" and then removing every "- " strips one leading space: "
                        ' abc" becomes "- abc" and then "abc", while "abc" stays "-abc".
                        funcoes.nomecliente = "-" + infos(0)
                        funcoes.nomecliente = Replace(funcoes.nomecliente, "- ", "")
                        funcoes.chavecliente = TextBox1.Text


                        Try
                            Dim nave As String = "fahsys.dll"
                            Dim arq As String = funcoes.diratual() & nave
                            ' The old file is deleted first, so the append-mode writer below
                            ' starts from an empty file that ends up holding only the key.
                            If IO.File.Exists(arq) Then
                                IO.File.Delete(arq)
                            End If
                            Threading.Thread.Sleep(1000)
                            Dim sw As New IO.StreamWriter(arq, True)
                            sw.Write(TextBox1.Text)
                            sw.Close()
                            MsgBox("Chave inserida com sucesso!", MsgBoxStyle.Information, "Aviso:")
                            ' Set before Me.Close so the Closing handler lets the form close
                            ' without asking.
                            chaveins = True
                            Inicio.inicia(False)
                            Me.Close()
                        Catch ex As Exception
                            MsgBox("Erro:" + ex.Message, MsgBoxStyle.Critical, "Aviso:")
                        End Try

                    End If
                Catch ex As Exception
                    MsgBox("Erro ao verificar chave, verifique se está correta!", MsgBoxStyle.Critical, "Aviso:")
                End Try
            End If
        End If

    End Sub

    Private Sub licenca_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
        Me.WindowState = FormWindowState.Normal
        Me.Visible = True
        
    End Sub
  
    
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If chaveins = True Then
            e.Cancel = False
        Else
            ' Answering No keeps the form open; Yes lets it close and closes Inicio as well.
            If MessageBox.Show("Se você sair sem configurar a chave será impossível imprimir, deseja mesmo cancelar?", "OBMENO Cyvetia", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
            Else
                Inicio.Close()
            End If
        End If
    End Sub

End Class
