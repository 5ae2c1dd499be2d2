Imports System.Diagnostics
Imports System.Threading

' Runs CheckUpdate as its user does: laid into an install folder of an edition and started with
' Mono against the update server's stand-ins, its question answered with keys through xdotool.
Public Class CheckUpdateTests
    ''' <summary>
    ''' Each test instance gets its own GUID folder, so runs share no saved date file or downloaded
    ''' updater.
    ''' </summary>
    Private ReadOnly install As String = Path.Combine(Path.GetTempPath(), "checkupdate-tests", Guid.NewGuid().ToString())
    Private ReadOnly arquivos As String = Path.Combine(If(Environment.GetEnvironmentVariable("UPDATES_DIR"), "/tmp/updates-example"), "home", "public_html", "arquivos")

    Private Function Folder(edition As String) As String
        ' On Linux the Windows-style name is not rooted, so Path.Combine places it under install
        ' as one directory whose name keeps the backslashes.
        Return Path.Combine(install, "C:\DomusCAD\" & edition)
    End Function

    ' Runs the edition's CheckUpdate, answering its question (and a message after it) with the keys
    ' given, again while the window stays; returns whether it asked.
    Private Function Run(edition As String, keys As String) As Boolean
        Dim dir As String = Folder(edition)
        Directory.CreateDirectory(dir)
        ' Copies the built CheckUpdate output so the program runs from inside the edition folder.
        For Each file In Directory.GetFiles(Path.Combine(Root, "CheckUpdate", "src", "bin", "Debug", "net48"))
            IO.File.Copy(file, Path.Combine(dir, Path.GetFileName(file)), True)
        Next
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "CheckUpdate.exe") & """") With {.UseShellExecute = False}
        ' Removed so Mono does no path remapping in this run; the install folder's name contains
        ' backslashes that must stay as they are.
        info.EnvironmentVariables.Remove("MONO_IOMAP")
        Dim asked As Boolean = False
        Dim sent As Date = Date.MinValue
        Using program As Process = Process.Start(info)
            ' Each run gets 60 seconds; a run that had to be killed fails the assert below.
            Dim limit As Date = Now.AddSeconds(60)
            Do Until program.HasExited OrElse Now > limit
                ' For 3 seconds after keys are sent, no window is searched for, so a closing
                ' window is not answered twice. The search matches window titles beginning with
                ' "Atualiza".
                Dim window As String = If(Now < sent.AddSeconds(3), "", Xdotool("search --name ^Atualiza"))
                If window <> "" Then
                    asked = True
                    sent = Now
                    ' --sync waits until the window has focus before typing. For example, "Tab
                    ' Return" moves to the second button and presses it.
                    Xdotool("windowfocus --sync " & window & " key " & keys)
                End If
                Thread.Sleep(200)
            Loop
            If Not program.HasExited Then program.Kill()
            Assert.True(program.WaitForExit(1000) AndAlso Now <= limit, "CheckUpdate did not end")
        End Using
        Return asked
    End Function

    Private Function Xdotool(args As String) As String
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = tool.StandardOutput.ReadToEnd().Trim()
            tool.WaitForExit()
            ' Only the first matching window id is used; the result is empty when no window
            ' matched.
            Return output.Split({vbLf}, StringSplitOptions.None)(0)
        End Using
    End Function

    Private Function InstallFile(edition As String, name As String) As String
        Return Folder(edition) & "\" & name
    End Function

    <Theory>
    <InlineData("domuscad16m", "domuscad2016/marceneiro/atualizadomuscadm.exe")>
    <InlineData("domuscad16d", "domuscad2016/design/atualizadomuscadd.exe")>
    <InlineData("domuscad16l", "domuscad2016/light/atualizadomuscadl.exe")>
    <InlineData("domuscad18m", "domuscad2018/atualizadomuscadm.exe")>
    <InlineData("domuscad18d", "domuscad2018/atualizadomuscadd.exe")>
    <InlineData("domuscad18l", "domuscad2018/atualizadomuscadl.exe")>
    <InlineData("domuscad17m", Nothing)>
    Public Sub EditionFolderPicksTheUpdaterThatYesEndsAcadAndDownloads(edition As String, updater As String)
        Dim acad As String = Path.Combine(install, "acad")
        Directory.CreateDirectory(install)
        ' A copy of sleep named acad stands in for a running AutoCAD, so the test can see whether
        ' CheckUpdate ends it.
        IO.File.Copy("/bin/sleep", acad)
        Using autocad As Process = Process.Start(acad, "60")
            ' Return presses the focused default button, which answers Yes.
            Dim asked As Boolean = Run(edition, "Return")
            Assert.Equal(updater IsNot Nothing, asked)
            ' With a known updater, acad must have ended within 2 seconds. For the edition without
            ' one, acad must still be running and no updater file may appear.
            Assert.Equal(updater IsNot Nothing, autocad.WaitForExit(2000))
            If updater Is Nothing Then
                autocad.Kill()
                Assert.Empty(Directory.GetFiles(install, "*atualizadomuscad*"))
            Else
                Dim name As String = Path.GetFileName(updater)
                ' The saved updater must match the server's file byte for byte as text.
                Assert.Equal(IO.File.ReadAllText(Path.Combine(arquivos, updater)), IO.File.ReadAllText(InstallFile(edition, name)))
            End If
        End Using
    End Sub

    <Fact>
    Public Sub AsksUntilTheUpdaterIsSavedAndAgainWhenTheServerHasANewerDate()
        Dim served As String = Path.Combine(arquivos, "domuscad2018", "atualizadomuscadd.exe")
        Dim kept As String = InstallFile("domuscad18d", "CheckUpdate.txt")
        Dim original As Date = IO.File.GetLastWriteTimeUtc(served)
        Try
            ' Tab Return answers No, so nothing is recorded and the next run asks again.
            Assert.True(Run("domuscad18d", "Tab Return"))
            ' A folder where the updater goes makes its download fail.
            Directory.CreateDirectory(InstallFile("domuscad18d", "atualizadomuscadd.exe"))
            Assert.True(Run("domuscad18d", "Return"))
            Directory.Delete(InstallFile("domuscad18d", "atualizadomuscadd.exe"))
            ' With the blocking folder gone, the download succeeds and CheckUpdate.txt records the
            ' server file's date.
            Assert.True(Run("domuscad18d", "Return"))
            Assert.Equal(IO.File.GetLastWriteTime(served), CDate(IO.File.ReadAllText(kept)))
            ' The recorded date matches the server's, so CheckUpdate no longer asks.
            Assert.False(Run("domuscad18d", "Return"))
            ' Moving the server file's date three days later makes it newer than the recorded one,
            ' so the question returns. The Finally restores the date for other tests.
            IO.File.SetLastWriteTimeUtc(served, original.AddDays(3))
            Assert.True(Run("domuscad18d", "Return"))
            Assert.Equal(IO.File.GetLastWriteTime(served), CDate(IO.File.ReadAllText(kept)))
        Finally
            IO.File.SetLastWriteTimeUtc(served, original)
        End Try
    End Sub

    <Fact>
    Public Sub NoDownloadsNothing()
        Assert.True(Run("domuscad16d", "Tab Return"))
        Assert.False(IO.File.Exists(InstallFile("domuscad16d", "atualizadomuscadd.exe")))
    End Sub
End Class
