Imports System.IO
Imports System.Net

Public Class Form1
    ''' <summary>
    ''' HTTP base address. CheckUpdate appends the edition's relative path, so the file downloaded
    ''' over HTTP is the same one whose date was checked over FTP.
    ''' </summary>
    Protected updateServer As String = "http://www.updates.example/"
    ''' <summary>
    ''' FTP base address. CheckUpdate appends the edition's file path and asks the server for that
    ''' file's modification time.
    ''' </summary>
    Protected updateFileName As String = "ftp://ftp.updates.example/public_html/arquivos/"
    Protected updateUserName As String = "<ftp-user>"
    Protected updatePassword As String = "<ftp-password>"
    Protected msgboxTitle As String = "Atualização do QuanetroCAD"
    Protected connTimeout As Integer = 8000
    Dim MyWebClient As New WebClient
    Dim MyRequest As WebRequest
    Private appFullName As String
    Private appDirectory As String
    Private appName As String
    ''' <summary>
    ''' Holds the server timestamp from the last successful download, stored beside the executable.
    ''' </summary>
    Dim SavedDateFile As String = My.Application.Info.DirectoryPath & "\CheckUpdate.txt"
    ''' <summary>
    ''' Server modification time from the MDTM reply. It is kept here so it can be written to
    ''' SavedDateFile only after the download succeeds.
    ''' </summary>
    Private DateFile As Date

    ''' <summary>
    ''' Returns True when no saved date exists or when the given server date is later than the saved
    ''' one. The file text is converted to Date implicitly. Any read or conversion error shows a
    ''' message and returns False, so no update is offered.
    ''' </summary>
    Private Function GetVersionDate(Version As Date) As Boolean
        Dim checkDate As Boolean = False
        Try
            If File.Exists(SavedDateFile) = True Then
                Dim objReader = New StreamReader(SavedDateFile)
                Dim FileDateRd As Date
                FileDateRd = objReader.ReadToEnd
                objReader.Close()
                If Version > FileDateRd Then
                    checkDate = True
                End If
            Else
                checkDate = True
            End If
        Catch ex As Exception
            MsgBox("Erro ao ler data do arquivo!", MsgBoxStyle.Critical)
        End Try
        GetVersionDate = checkDate
    End Function

    ''' <summary>
    ''' Picks the edition from the install folder name and returns "none" when nothing matches. A
    ''' trailing backslash is added so the last 12 characters are a 10-character prefix, one edition
    ''' letter and the backslash. Dropping the last two leaves the prefix, which chooses the year.
    ''' The final folder name, with its leading backslash, then chooses the letter. A path shorter
    ''' than 12 characters makes Substring throw, and CheckUpdate's handler catches it.
    ''' </summary>
    Private Function GetVersion() As String
        Dim strVersion As String = "none"
        Dim versao As String = My.Application.Info.DirectoryPath & "\"
        Dim strVecdir As String = LCase(versao.Substring(versao.Length - 12))
        Dim nameDir As String = versao.Substring(0, versao.LastIndexOf("\"))
        If strVecdir.Substring(0, strVecdir.Length - 2) = "domuscad16" Then
            If LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad16m" Then
                strVersion = "marceneiro16"
            ElseIf LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad16d" Then
                strVersion = "design16"
            ElseIf LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad16l" Then
                strVersion = "light16"
            End If
        ElseIf strVecdir.Substring(0, strVecdir.Length - 2) = "domuscad18" Then
            If LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad18m" Then
                strVersion = "marceneiro18"
            ElseIf LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad18d" Then
                strVersion = "design18"
            ElseIf LCase(nameDir.Substring(nameDir.LastIndexOf("\"))) = "\domuscad18l" Then
                strVersion = "light18"
            End If
        End If

        GetVersion = strVersion

    End Function

    ''' <summary>
    ''' Runs only when a network is available. Both base addresses are extended by appending, so
    ''' after one call they hold full file addresses. Any exception, including an FTP failure, is
    ''' swallowed and no update is offered.
    ''' </summary>
    Sub CheckUpdate()
        Try
            If My.Computer.Network.IsAvailable Then
                Dim strVersion As String = GetVersion()
                Dim Request As FtpWebRequest
                If strVersion = "marceneiro16" Then
                    updateFileName += "domuscad2016/marceneiro/atualizadomuscadm.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2016/marceneiro/atualizadomuscadm.exe"
                    appName = "atualizadomuscadm.exe"
                ElseIf strVersion = "design16" Then
                    updateFileName += "domuscad2016/design/atualizadomuscadd.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2016/design/atualizadomuscadd.exe"
                    appName = "atualizadomuscadd.exe"
                ElseIf strVersion = "light16" Then
                    updateFileName += "domuscad2016/light/atualizadomuscadl.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2016/light/atualizadomuscadl.exe"
                    appName = "atualizadomuscadl.exe"
                ElseIf strVersion = "marceneiro18" Then
                    updateFileName += "domuscad2018/atualizadomuscadm.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2018/atualizadomuscadm.exe"
                    appName = "atualizadomuscadm.exe"
                ElseIf strVersion = "design18" Then
                    updateFileName += "domuscad2018/atualizadomuscadd.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2018/atualizadomuscadd.exe"
                    appName = "atualizadomuscadd.exe"
                ElseIf strVersion = "light18" Then
                    updateFileName += "domuscad2018/atualizadomuscadl.exe"
                    Request = CType(WebRequest.Create(updateFileName), FtpWebRequest)
                    updateServer += "arquivos/domuscad2018/atualizadomuscadl.exe"
                    appName = "atualizadomuscadl.exe"
                Else
                    ' An unrecognised edition ends the check before any request is made.
                    Exit Sub
                End If


                ' MDTM asks the server only for the file's modification time.
                ' FtpWebResponse.LastModified exposes that time without downloading the file.
                Request.Method = "MDTM"
                Request.Credentials = New NetworkCredential(updateUserName, updatePassword)
                Request.UsePassive = True
                Request.UseBinary = True
                Request.KeepAlive = True
                Using FtpResponse As FtpWebResponse = DirectCast(Request.GetResponse, FtpWebResponse)
                    DateFile = FtpResponse.LastModified
                End Using
                ' The comparison is against the date saved after the previous successful download.
                ' A missing file counts as newer.
                Dim CheckVersion As Boolean = GetVersionDate(DateFile)
                If CheckVersion = True Then
                    Dim msgText As String = "Existe uma nova atualização do programa." & vbCrLf & vbCrLf & "Deseja efetuar a atualização agora ?"
                    Dim ret As DialogResult = MessageBox.Show(msgText, msgboxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    If ret = Windows.Forms.DialogResult.Yes Then
                        Application.DoEvents()
                        ' Every running process with this name is killed, without asking, before
                        ' the download starts.
                        Dim myProcess As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName("acad")
                        Dim myProc As System.Diagnostics.Process
                        For Each myProc In myProcess
                            myProc.Kill()
                        Next
                        Dim myForm As New FrmDownload
                        ' The HTTP address built above is used, so the download matches the FTP
                        ' file whose date was read.
                        myForm.NomeArquivo = updateServer
                        myForm.LocalSave = My.Application.Info.DirectoryPath & "\" & appName
                        ' The date is saved only when Download returns True. After a failed
                        ' download the old date stays, and the prompt appears again on the next
                        ' run.
                        If myForm.Download() Then
                            Dim objWriter = New StreamWriter(SavedDateFile)
                            ' The date is written as text so GetVersionDate can convert it back to
                            ' a Date.
                            objWriter.WriteLine(DateFile)
                            objWriter.Close()
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The form is hidden, the check runs synchronously inside Load, and the form is then disposed.
    ''' The form never appears and only hosts the check and its dialogs.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Hide()
        Call CheckUpdate()
        Me.Dispose()

    End Sub
End Class
