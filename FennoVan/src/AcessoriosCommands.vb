' Registers AutoCAD commands that open the accessory picker FrmAce, either with its local, cloud
' and SketchUp lists all loaded or with a single named category, and provides helpers for placing
' a chosen model. EscreveVar stores a string in an AutoLISP variable through the native acedPutSym
' entry point. InsertSkp puts the model path in the LISP symbol aceskp, queues the pb command,
' asks for a point, and then queues a scripted _importskp run that answers its prompts from the
' command line. SendStringToExecute only queues text, so every queued command runs after InsertSkp
' returns, in the order it was sent.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Public Class AcessoriosCommands
    ''' <summary>
    ''' Native AutoLISP entry points exported by accore.dll, called with the C calling convention;
    ''' the string-taking ones marshal text as UTF-16.
    ''' </summary>
    <DllImport("accore.dll", EntryPoint:="acedGetSym", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function acedGetSym(args As String, ByRef result As IntPtr) As Integer
    End Function
    <DllImport("accore.dll", EntryPoint:="acedInvoke", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function acedInvoke(args As IntPtr, ByRef result As IntPtr) As Integer
    End Function
    <DllImport("accore.dll", EntryPoint:="acedPutSym", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function acedPutSym(args As String, result As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Result-buffer type code for a string, so the value written by EscreveVar reaches LISP as a
    ''' string rather than a symbol or number.
    ''' </summary>
    Private Const RTSTR As Integer = 5005

    ''' <summary>
    ''' Hands the native call the buffer's unmanaged pointer, so rb must stay undisposed until the
    ''' call returns; the native status code is passed back unchanged.
    ''' </summary>
    Public Shared Function AcadPutSym(varname As String, rb As ResultBuffer) As Integer
        Return acedPutSym(varname, rb.UnmanagedObject)
    End Function
    ''' <summary>
    ''' Wraps Valor in a one-element string buffer and writes it under the name Variavel. Only
    ''' AutoCAD runtime exceptions are caught; they produce a critical message box naming the
    ''' variable.
    ''' </summary>
    Public Shared Sub EscreveVar(Variavel As String, Valor As String)
        Using rb As New ResultBuffer
            Try
                rb.Add(New TypedValue(RTSTR, Valor))
                AcadPutSym(Variavel, rb)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Não foi possivel gravar a variavel " & Variavel, MsgBoxStyle.Critical)
                ' Leaving from inside the Using block still disposes rb before the method exits.
                Exit Sub
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Must run with an active document, because it reads the editor and database from
    ''' MdiActiveDocument without a null check.
    ''' </summary>
    Public Shared Sub InsertSkp(arquivo As String)

        Dim doc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Using t As Transaction = db.TransactionManager.StartTransaction()

            ' Setting aceskp before queueing pb means the symbol already holds the path by the
            ' time the queued pb runs.
            doc.SetLispSymbol("aceskp", arquivo)
            doc.SendStringToExecute("pb" & vbCr, True, False, False)

            MsgBox("Clique onde irá o aessório!", MsgBoxStyle.Information)
            Dim optPonto As New PromptPointOptions("Indique onde irá o acessório!")
            Dim Ponto As PromptPointResult = ed.GetPoint(optPonto)
            ' On a cancelled or empty pick nothing more is queued, but pb was queued earlier and
            ' still runs.
            If Ponto.Status = PromptStatus.OK Then
                ' FILEDIA is set to 0 first so that _importskp asks for its file on the command
                ' line, where the next queued string can answer it instead of a dialog.
                doc.SendStringToExecute("_filedia" & vbCr, True, False, False)
                doc.SendStringToExecute("0" & vbCr, True, False, False)
                doc.SendStringToExecute("_importskp" & vbCr, True, False, False)
                ' The next string answers the insertion-point prompt. For example, a pick at X
                ' 1250.5, Y 300 is sent as 1250.5,300,0.
                doc.SendStringToExecute(arquivo & vbCr, True, False, False)
                ' Z is always sent as 0, so the model lands on the XY plane of the current
                ' coordinate system whatever elevation the pick had.
                ' The coordinates are written with a decimal point whatever the culture, since a
                ' decimal comma would read as the separator between them.
                doc.SendStringToExecute(Ponto.Value.X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Ponto.Value.Y.ToString(Globalization.CultureInfo.InvariantCulture) & "," & 0 & vbCr, True, False, False)
                ' FILEDIA is set back to 1 after the import so that later commands show their file
                ' dialogs again.
                doc.SendStringToExecute("_filedia" & vbCr, True, False, False)
                doc.SendStringToExecute("1 " & vbCr, True, False, False)
                ' A final bare Enter is queued last; what it answers depends on whichever prompt
                ' is active when it runs.
                doc.SendStringToExecute(vbCr, True, False, False)
            End If

            ' The transaction is committed whether or not a point was picked, and nothing in this
            ' method opens objects through it.
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' ACL2 loads the local, cloud and SketchUp lists into one form before showing it modally, so
    ''' the user can browse every source at once.
    ''' </summary>
    <CommandMethod("ACL2")>
    Public Sub TodosAcessorios()
        Dim form As New FrmAce
        form.AddListaLocal()
        form.AddListaNuvem()
        form.AddListaSkp()
        form.ShowDialog()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Each category command below creates a new form and loads only the list whose name is passed
    ''' to AddListaEscolhida. The literal is passed exactly as written, with its accents and
    ''' capitalisation.
    ''' </summary>
    <CommandMethod("ARAM2")>
    Public Sub Aramados()
        Dim form As New FrmAce
        form.AddListaEscolhida("Aramados")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("AS3")>
    Public Sub AreaServico()
        Dim form As New FrmAce
        form.AddListaEscolhida("Área de Serviço")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("AE2")>
    Public Sub AreaExterna()
        Dim form As New FrmAce
        form.AddListaEscolhida("Área externa")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("BANH2")>
    Public Sub Banheiros()
        Dim form As New FrmAce
        form.AddListaEscolhida("Banheiros")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("BRI2")>
    Public Sub Brinquedos()
        Dim form As New FrmAce
        form.AddListaEscolhida("Brinquedos")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("CADE2")>
    Public Sub CadBancBanq()
        Dim form As New FrmAce
        form.AddListaEscolhida("Cadeiras, bancos e banquetas")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("CAMA2")>
    Public Sub Camas()
        Dim form As New FrmAce
        form.AddListaEscolhida("Camas")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("COI2")>
    Public Sub Coifas()
        Dim form As New FrmAce
        form.AddListaEscolhida("Coifas e Exaustores")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("ACOL2")>
    Public Sub Colonial()
        Dim form As New FrmAce
        form.AddListaEscolhida("Colonial")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("COM2")>
    Public Sub Comercial()
        Dim form As New FrmAce
        form.AddListaEscolhida("Comercial")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("CORT2")>
    Public Sub Cortinas()
        Dim form As New FrmAce
        ' This name is lowercase, unlike most of the category names here, and is passed to the
        ' form as is.
        form.AddListaEscolhida("cortinas e tapetes")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("COZ2")>
    Public Sub Cozinha()
        Dim form As New FrmAce
        form.AddListaEscolhida("Cozinha")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("DORM2")>
    Public Sub Dormitorio()
        Dim form As New FrmAce
        form.AddListaEscolhida("Dormitório")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("ELET2")>
    Public Sub Eletros()
        Dim form As New FrmAce
        form.AddListaEscolhida("Eletros diversos")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("EST2")>
    Public Sub Estofados()
        Dim form As New FrmAce
        ' This name is also lowercase; if it is changed, it has to stay identical to the name the
        ' form looks up.
        form.AddListaEscolhida("estofados")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("AEXTR2")>
    Public Sub Extras()
        Dim form As New FrmAce
        form.AddListaEscolhida("extras")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("FIT2")>
    Public Sub Fitness()
        Dim form As New FrmAce
        form.AddListaEscolhida("Fitness, esporte e jogos")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("AFG2")>
    Public Sub Fogoes()
        Dim form As New FrmAce
        form.AddListaEscolhida("Fogões e Cooktops")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("FORN2")>
    Public Sub Fornos()
        Dim form As New FrmAce
        form.AddListaEscolhida("Fornos e Microondas")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("GEL2")>
    Public Sub Geladeiras()
        Dim form As New FrmAce
        form.AddListaEscolhida("Geladeiras e Frezzeres")
        form.ShowDialog()
        Exit Sub
    End Sub
    ''' <summary>
    ''' The command name here is HOME2. Each command name is independent of the category literal it
    ''' opens.
    ''' </summary>
    <CommandMethod("HOME2")>
    Public Sub HomeTheater()
        Dim form As New FrmAce
        form.AddListaEscolhida("Home Theater")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("ILU2")>
    Public Sub Iluminacao()
        Dim form As New FrmAce
        form.AddListaEscolhida("Iluminação")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("INFO2")>
    Public Sub Informatica()
        Dim form As New FrmAce
        form.AddListaEscolhida("Informática")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("LAVA2")>
    Public Sub Lavadoras()
        Dim form As New FrmAce
        form.AddListaEscolhida("Lavadoras, Lavalouças e Secadoras")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("MESA2")>
    Public Sub Mesas()
        Dim form As New FrmAce
        form.AddListaEscolhida("Mesas")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("DECOR2")>
    Public Sub Objetos()
        Dim form As New FrmAce
        form.AddListaEscolhida("Objetos Decorativos")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("ODO2")>
    Public Sub Odonto()
        Dim form As New FrmAce
        form.AddListaEscolhida("Odonto")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("OFFI2")>
    Public Sub Office()
        Dim form As New FrmAce
        form.AddListaEscolhida("Office")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("QUA2")>
    Public Sub Quadros()
        Dim form As New FrmAce
        form.AddListaEscolhida("quadros")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("ROD2")>
    Public Sub Rodizio()
        Dim form As New FrmAce
        form.AddListaEscolhida("rodízios")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("PTR2")>
    Public Sub Tampos()
        Dim form As New FrmAce
        form.AddListaEscolhida("Tampos e Prateleiras")
        form.ShowDialog()
        Exit Sub
    End Sub
    <CommandMethod("TORN2")>
    Public Sub Torneiras()
        Dim form As New FrmAce
        ' The list name is one word with no space, passed exactly as written.
        form.AddListaEscolhida("torneirascuba")
        form.ShowDialog()
        ' ShowDialog blocks until the form closes, so any insertion the form starts happens while
        ' this command is still running.
        Exit Sub
    End Sub
End Class
