Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports FennoVan

Public Class FennoVanTests
    ''' <summary>
    ''' The folder that LaySampleData fills beside the test binaries.
    ''' </summary>
    Private ReadOnly library As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Acessorios")

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test starts from a fresh sample
        ' library, without models downloaded by earlier tests.
        LaySampleData()
    End Sub

    ''' <summary>
    ''' With "10.5,20" the picked point is queued as "10.5,20,0", with a decimal point even under
    ''' pt-BR. With an empty line the pick is cancelled and only the first string is queued.
    ''' </summary>
    <Theory>
    <InlineData("10.5,20", "Command: pb|Command: _filedia|Command: 0|Command: _importskp|Command: C:\m.skp|Command: 10.5,20,0|Command: _filedia|Command: 1 |Command: ")>
    <InlineData("", "Command: pb")>
    Public Sub InsertSkpQueuesTheImportAtThePickedPoint(point As String, queued As String)
        Dim boxes As Integer
        Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Dim output As String
        ' A user's culture with a decimal comma.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        Try
            output = Answer(
                Sub()
                    AcessoriosCommands.InsertSkp("C:\m.skp")
                    ' Echoes the queued strings, as the host does once a command returns.
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.RunQueue()
                End Sub, point & vbLf, Nothing, boxes)
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
        Assert.StartsWith("(setq aceskp ""C:\m.skp"")", output)
        Assert.Equal(queued, String.Join("|", Regex.Matches(output, "Command: [^\r\n]*").Cast(Of Match)().Select(Function(m) m.Value)))
        Assert.Equal(1, boxes)
    End Sub

    <Fact>
    Public Sub EscreveVarPutsTheStringThatAcedGetSymGivesBack()
        AcessoriosCommands.EscreveVar("acevar", "Dormitório\Cama.skp")
        ' acedGetSym's second parameter is ByRef; Invoke writes its out value back into args,
        ' which is read afterwards.
        Dim args As Object() = {"acevar", IntPtr.Zero}
        Dim status As Integer = GetType(AcessoriosCommands).GetMethod("acedGetSym", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
        Dim rb As IntPtr = args(1)
        Assert.Equal(5100, status)
        Assert.Equal(5005, Marshal.ReadInt16(rb, 8))
        ' The value at offset 16 is read back as UTF-16, so the accented name must survive the
        ' round trip.
        Assert.Equal("Dormitório\Cama.skp", Marshal.PtrToStringUni(Marshal.ReadIntPtr(rb, 16)))
    End Sub

    <Fact>
    Public Sub EveryCommandIsFoundByItsNameAndOpensTheCatalogue()
        Dim names As String() = GetType(AcessoriosCommands).GetMethods().Select(Function(m) m.GetCustomAttribute(Of CommandMethodAttribute)()).
            Where(Function(a) a IsNot Nothing).Select(Function(a) a.GlobalName).ToArray()
        ' Pins the number of CommandMethod commands; each must be found by name through Host and
        ' open exactly one catalogue.
        Assert.Equal(33, names.Length)
        For Each name In names
            Dim opened As Integer = 0
            Dim boxes As Integer
            ' Empty input cancels any point prompt that follows.
            Dim output As String = RunCommand(name, "", Sub(f) opened += 1, boxes)
            Assert.Equal(1, opened)
            Assert.DoesNotContain("Unknown command", output)
        Next
    End Sub

    <Fact>
    Public Sub Acl2ListsLibraryCloudAndSketchUpThenInsertsTheChoice()
        Dim groups As Dictionary(Of String, String) = Nothing
        Dim boxes As Integer
        ' "5,6" answers the insertion-point prompt after Pia is chosen.
        Dim output As String = RunCommand("ACL2", "5,6" & vbLf,
            Sub(f)
                groups = Catalogue.Groups(f)
                Choose(f, "Pia")
            End Sub, boxes)
        ' The Nuvem group lists only the cloud entries not already present in the local library.
        Assert.Equal(New Dictionary(Of String, String) From {
            {"Cozinha", "Cooktop, Pia"}, {"Dormitório", "Cama, Criado-mudo"}, {"Nuvem", "Geladeira, Pendente"}, {"SketchUp", "Poltrona"}}, groups)
        ' The "." in the pattern matches the path separator between category and file name.
        Assert.Matches("Command: _importskp\r?\nCommand: [^\n]*Cozinha.Pia\.skp\r?\nCommand: 5,6,0", output)
    End Sub

    <Fact>
    Public Sub CategoryCommandListsOnlyItsFolderOrSaysItHasNone()
        Dim groups As Dictionary(Of String, String) = Nothing
        Dim boxes As Integer
        RunCommand("DORM2", "", Sub(f) groups = Catalogue.Groups(f), boxes)
        Assert.Equal(New Dictionary(Of String, String) From {{"Dormitório", "Cama, Criado-mudo"}}, groups)
        Assert.Equal(0, boxes)

        RunCommand("ARAM2", "", Sub(f) groups = Catalogue.Groups(f), boxes)
        ' ARAM2 has no folder, so no group is added and one message box is shown.
        Assert.Empty(groups)
        Assert.Equal(1, boxes)
    End Sub

    <Fact>
    Public Sub CloudModelIsDownloadedIntoTheLibraryThenInserted()
        Dim groups As Dictionary(Of String, String) = Nothing
        Dim boxes As Integer
        Dim output As String = RunCommand("ACL2", "1,2" & vbLf, Sub(f) Choose(f, "Pendente"), boxes)
        Assert.True(File.Exists(Path.Combine(library, "Iluminação", "Pendente.skp")))
        Assert.Matches("Command: _importskp\r?\nCommand: [^\n]*Iluminação.Pendente\.skp\r?\nCommand: 1,2,0", output)

        ' On the second run Pendente is local under Iluminação, so the Nuvem group lists only
        ' Geladeira.
        RunCommand("ACL2", "", Sub(f) groups = Catalogue.Groups(f), boxes)
        Assert.Equal("Pendente", groups("Iluminação"))
        Assert.Equal("Geladeira", groups("Nuvem"))
    End Sub

    Private Class FrmAceSemServidor
        Inherits FrmAce
        Public Sub New()
            ' Set in the constructor, after the base field initializer has run, so AddListaNuvem's
            ' download fails.
            servidorNuvem = "http://127.0.0.1:9/arquivos/acessorios/"
        End Sub
    End Class

    <Fact>
    Public Sub UnreachableCloudSaysSoAndTheOtherListsStay()
        Dim form As New FrmAceSemServidor
        Dim boxes As Integer
        Answer(Sub()
                   form.AddListaLocal()
                   form.AddListaNuvem()
                   form.AddListaSkp()
               End Sub, "", Nothing, boxes)
        ' The single message box comes from the cloud failure. Only the cloud call sits in the
        ' Try, so the local and SketchUp groups are still added.
        Assert.Equal(1, boxes)
        Assert.Equal({"Cozinha", "Dormitório", "SketchUp"}, Catalogue.Groups(form).Keys.OrderBy(Function(k) k))
    End Sub
End Class
