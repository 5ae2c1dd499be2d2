' Stand-in for AutoCAD's command line: loads FennoVan.dll from its own folder and runs the commands
' named on its own command line the way AutoCAD does: it finds the method whose CommandMethod
' carries that name, creates its class and calls it, then runs the strings the command queued.
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime

Public Module Host
    <STAThread>
    Public Sub Main(args As String())
        ' AutoCAD's windows, the plug-in's forms among them, draw with visual styles.
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim plugin As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FennoVan.dll"))
        For Each comando In args
            RunCommand(plugin, comando)
        Next
    End Sub

    Public Sub RunCommand(plugin As Assembly, comando As String)
        Console.WriteLine("Command: " & comando)
        For Each tipo In plugin.GetTypes()
            For Each metodo In tipo.GetMethods()
                Dim atributo = metodo.GetCustomAttribute(Of CommandMethodAttribute)()
                If atributo IsNot Nothing AndAlso String.Equals(atributo.GlobalName, comando, StringComparison.OrdinalIgnoreCase) Then
                    metodo.Invoke(Activator.CreateInstance(tipo), Nothing)
                    ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.RunQueue()
                    Return
                End If
            Next
        Next
        Console.WriteLine("Unknown command: " & comando)
    End Sub
End Module
