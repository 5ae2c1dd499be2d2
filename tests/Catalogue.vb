Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD

' Runs the plug-in's commands through the AutoCAD stand-in as a user would: a timer answers the
' windows they open, handing each catalogue (FrmAce) to the test and closing each message box.
Public Module Catalogue
    Public Property Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    ' Lays the stand-in's sample library beside FennoVan.dll and its SketchUp folder in the documents.
    Public Sub LaySampleData()
        Dim library As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Acessorios")
        If Directory.Exists(library) Then Directory.Delete(library, True)
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Root, "stubs", "acessorios"), library)
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Root, "stubs", "documentos", "SketchUp"),
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SketchUp"), True)
    End Sub

    ' Runs the action, typing the input lines at the stand-in's prompts; returns what it wrote
    ' and counts the message boxes shown.
    Public Function Answer(action As Action, input As String, onCatalogue As Action(Of Form), ByRef messageBoxes As Integer) As String
        Dim handled As New HashSet(Of Form)
        Dim shown As Integer = 0
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If Not form.Visible OrElse handled.Contains(form) Then Continue For
                    handled.Add(form)
                    If TypeOf form Is FennoVan.FrmAce Then
                        ' Handed on after the tick, so that the timer also answers what the test's
                        ' choice opens.
                        form.BeginInvoke(Sub()
                                             onCatalogue?.Invoke(form)
                                             If form.Visible Then form.Close()
                                         End Sub)
                    Else
                        shown += 1
                        form.Close()
                    End If
                Next
            End Sub
        Dim output As New StringWriter
        Dim oldOut As TextWriter = Console.Out
        Console.SetIn(New StringReader(input))
        Console.SetOut(output)
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            Console.SetOut(oldOut)
        End Try
        messageBoxes = shown
        Return output.ToString()
    End Function

    Public Function RunCommand(command As String, input As String, onCatalogue As Action(Of Form), ByRef messageBoxes As Integer) As String
        Return Answer(Sub() Host.RunCommand(GetType(FennoVan.AcessoriosCommands).Assembly, command), input, onCatalogue, messageBoxes)
    End Function

    ' The catalogue's groups, each with its items' texts in order of name.
    Public Function Groups(form As Form) As Dictionary(Of String, String)
        Dim list As ListView = form.Controls.OfType(Of ListView)().Single()
        Return list.Groups.Cast(Of ListViewGroup)().ToDictionary(
            Function(g) g.Header,
            Function(g) String.Join(", ", g.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(t) t)))
    End Function

    ' Chooses the item as a double-click or Enter does.
    Public Sub Choose(form As Form, text As String)
        Dim list As ListView = form.Controls.OfType(Of ListView)().Single()
        list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Selected = True
        GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
    End Sub
End Module
