Imports System.IO
Imports System.Net

Public Class FrmAce
    ''' <summary>
    ''' The library holds one subfolder per category, each with its .skp models, under the program's
    ''' own folder.
    ''' </summary>
    Protected pastaAcessorios As String = My.Application.Info.DirectoryPath & "\Acessorios"
    Protected pastaSketchUp As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\SketchUp"
    ''' <summary>
    ''' Ends with a slash because list file names and list lines are appended to it directly. It is
    ''' Protected so a subclass can point the cloud elsewhere.
    ''' </summary>
    Protected servidorNuvem As String = "http://www.updates.example/arquivos/acessorios/"

    ' Each group lists the SketchUp models of one folder; every item keeps its file's path.
    Private Sub AddGrupo(nome As String, pasta As String)
        Dim grupo As New ListViewGroup(nome)
        ListView1.Groups.Add(grupo)
        ' Only the folder's top-level .skp files are listed. GetFiles throws if the folder is
        ' missing, so callers check that it exists first.
        For Each arquivo As String In Directory.GetFiles(pasta, "*.skp")
            ListView1.Items.Add(New ListViewItem(Path.GetFileNameWithoutExtension(arquivo), grupo) With {.Tag = arquivo})
        Next
    End Sub

    Public Sub AddListaEscolhida(categoria As String)
        ' The category is a subfolder name, e.g. "Cozinha" gives <program
        ' folder>\Acessorios\Cozinha.
        Dim pasta As String = pastaAcessorios & "\" & categoria
        If Directory.Exists(pasta) = False Then
            MsgBox("A categoria " & categoria & " não possui acessórios instalados!", MsgBoxStyle.Exclamation)
            ' Leaves without adding a group, so the list shows nothing for that category.
            Exit Sub
        End If
        AddGrupo(categoria, pasta)
    End Sub

    Public Sub AddListaLocal()
        If Directory.Exists(pastaAcessorios) Then
            For Each pasta As String In Directory.GetDirectories(pastaAcessorios)
                ' Each category folder gives one group, headed by the folder's own name.
                AddGrupo(Path.GetFileName(pasta), pasta)
            Next
        End If
    End Sub

    Public Sub AddListaSkp()
        If Directory.Exists(pastaSketchUp) Then AddGrupo("SketchUp", pastaSketchUp)
    End Sub

    ' lista.txt names one model a line as categoria/arquivo.skp; the item keeps its address.
    Public Sub AddListaNuvem()
        Try
            ' UTF-8 is set so accented names in the list decode correctly. Any download failure
            ' jumps to the Catch before the Nuvem group is added.
            Dim lista As String = New WebClient With {.Encoding = System.Text.Encoding.UTF8}.DownloadString(servidorNuvem & "lista.txt")
            Dim grupo As New ListViewGroup("Nuvem")
            ListView1.Groups.Add(grupo)
            ' Splitting on LF alone leaves a CR on CRLF lines; the Trim removes it, and blank
            ' lines are skipped.
            For Each linha As String In lista.Split(vbLf)
                linha = linha.Trim
                ' Models already in the local library are left out. For example, "Cozinha/Pia.skp"
                ' is skipped when Acessorios\Cozinha\Pia.skp exists.
                If linha <> "" AndAlso File.Exists(pastaAcessorios & "\" & linha.Replace("/", "\")) = False Then
                    ' The Tag holds the full URL; ItemActivate tells cloud items from local paths
                    ' by this prefix.
                    ListView1.Items.Add(New ListViewItem(Path.GetFileNameWithoutExtension(linha), grupo) With {.Tag = servidorNuvem & linha})
                End If
            Next
        Catch ex As Exception
            MsgBox("Não foi possível acessar os acessórios da nuvem!", MsgBoxStyle.Critical)
        End Try
    End Sub

    ' A double-click, or Enter on the selected item, chooses the model.
    Private Sub ListView1_ItemActivate(sender As Object, e As EventArgs) Handles ListView1.ItemActivate
        Dim arquivo As String = ListView1.SelectedItems(0).Tag
        If arquivo.StartsWith(servidorNuvem) Then
            ' The part after the server address mirrors the library layout. For example,
            ' "Iluminação/Pendente.skp" is saved as Acessorios\Iluminação\Pendente.skp, and its
            ' category folder is created first.
            Dim linha As String = arquivo.Substring(servidorNuvem.Length)
            Dim local As String = pastaAcessorios & "\" & linha.Replace("/", "\")
            Directory.CreateDirectory(pastaAcessorios & "\" & linha.Split("/")(0))
            ' A synchronous download, so the model is on disk before it is inserted. A failure
            ' throws out of this handler before the form hides.
            My.Computer.Network.DownloadFile(arquivo, local)
            arquivo = local
        End If
        ' Hidden before InsertSkp so the drawing is free for picking a point, and closed only once
        ' the insert has been set up.
        Me.Hide()
        AcessoriosCommands.InsertSkp(arquivo)
        Me.Close()
    End Sub
End Class
