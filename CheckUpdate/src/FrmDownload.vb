Imports System.ComponentModel
Imports System.Net

Public Class FrmDownload
    Public NomeArquivo As String
    Public LocalSave As String
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive this client's progress and
    ''' completion events.
    ''' </summary>
    Private WithEvents MyWebClient As New WebClient

    ' ShowDialog returns only when the download has ended, since Form1 disposes itself right after;
    ' True when the file was saved.
    Public Function Download() As Boolean
        Return Me.ShowDialog() = DialogResult.OK
    End Function

    Private Sub FrmDownload_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The download starts in Shown, not in the constructor, so it begins only once the modal
        ' dialog is on screen; WebClient raises its async events back on this UI thread.
        MyWebClient.DownloadFileAsync(New Uri(NomeArquivo), LocalSave)
    End Sub

    Private Sub MyWebClient_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles MyWebClient.DownloadProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub MyWebClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles MyWebClient.DownloadFileCompleted
        If e.Error IsNot Nothing Then
            MsgBox("Erro ao baixar a atualização!", MsgBoxStyle.Critical, "Atualização do QuanetroCAD")
        End If
        ' Setting DialogResult closes the modal dialog, so Download returns True only when there
        ' was no error; a failed download shows its message first and then returns Abort.
        Me.DialogResult = If(e.Error Is Nothing, DialogResult.OK, DialogResult.Abort)
    End Sub
End Class
