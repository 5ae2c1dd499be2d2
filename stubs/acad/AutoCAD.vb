' Stand-in for AutoCAD's managed API: only the Autodesk.AutoCAD types and members that FennoVan
' calls. The drawing is not modelled: the document keeps LISP symbols and the queue of strings
' sent to its command line, and the editor reads picked points from standard input.
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
    End Class
End Namespace

Namespace Geometry
    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace DatabaseServices
    Public Class TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
        Public Sub New(typeCode As Short, value As Object)
            Me.TypeCode = typeCode
            Me.Value = value
        End Sub
    End Class

    Public Class ResultBuffer
        Implements IDisposable
        Private ReadOnly valores As New List(Of TypedValue)
        Private ReadOnly alocados As New List(Of IntPtr)

        Public Sub Add(value As TypedValue)
            valores.Add(value)
        End Sub

        ''' <summary>
        ''' A resbuf chain in unmanaged memory: each node holds the next node (offset 0), the type
        ''' code (offset 8) and the value (offset 16), a UTF-16 string for the strings FennoVan adds.
        ''' </summary>
        Public ReadOnly Property UnmanagedObject As IntPtr
            Get
                Dim primeiro As IntPtr = IntPtr.Zero
                For i As Integer = valores.Count - 1 To 0 Step -1
                    Dim no As IntPtr = Marshal.AllocHGlobal(40)
                    Dim texto As IntPtr = Marshal.StringToHGlobalUni(CStr(valores(i).Value))
                    alocados.AddRange({no, texto})
                    Marshal.WriteIntPtr(no, 0, primeiro)
                    Marshal.WriteInt16(no, 8, valores(i).TypeCode)
                    Marshal.WriteIntPtr(no, 16, texto)
                    primeiro = no
                Next
                Return primeiro
            End Get
        End Property

        ''' <summary>Frees the chains that UnmanagedObject made.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            alocados.ForEach(AddressOf Marshal.FreeHGlobal)
            alocados.Clear()
        End Sub
    End Class

    Public Class Transaction
        Implements IDisposable
        Public Sub Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property TransactionManager As New TransactionManager
    End Class
End Namespace

Namespace EditorInput
    Public Enum PromptStatus
        OK
        Cancel
    End Enum

    Public Class PromptPointOptions
        Public ReadOnly Property Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Public Property Status As PromptStatus
        Public Property Value As Geometry.Point3d
    End Class

    Public Class Editor
        ''' <summary>
        ''' Shows the prompt and reads "x,y" or "x,y,z" from standard input; an empty line (or the
        ''' end of the input) cancels the pick, and anything else asks again.
        ''' </summary>
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Console.Write(options.Message & " ")
                Dim linha As String = Console.ReadLine()
                If String.IsNullOrWhiteSpace(linha) Then Return New PromptPointResult With {.Status = PromptStatus.Cancel}
                Dim partes As String() = linha.Split(","c)
                Dim c As New List(Of Double)
                For Each parte In partes
                    Dim v As Double
                    If Double.TryParse(parte, NumberStyles.Float, CultureInfo.InvariantCulture, v) Then c.Add(v)
                Next
                If c.Count = partes.Length AndAlso (c.Count = 2 OrElse c.Count = 3) Then
                    c.Add(0)
                    Return New PromptPointResult With {.Status = PromptStatus.OK, .Value = New Geometry.Point3d(c(0), c(1), c(2))}
                End If
                Console.WriteLine("Invalid point.")
            Loop
        End Function
    End Class
End Namespace

Namespace ApplicationServices
    Public Class Document
        Public ReadOnly Property Editor As New EditorInput.Editor
        Public ReadOnly Property Database As New DatabaseServices.Database
        Private ReadOnly simbolos As New Dictionary(Of String, Object)
        Private ReadOnly fila As New Queue(Of String)

        Public Sub SetLispSymbol(name As String, value As Object)
            simbolos(name) = value
            Console.WriteLine("(setq " & name & " """ & CStr(value) & """)")
        End Sub

        ''' <summary>Queues the text; it runs when the current command has returned.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            fila.Enqueue(command)
        End Sub

        ''' <summary>Runs the queued strings in order: the stand-in echoes each on its command line.</summary>
        Public Sub RunQueue()
            While fila.Count > 0
                Console.WriteLine("Command: " & fila.Dequeue().TrimEnd(ChrW(13)))
            End While
        End Sub
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    Namespace Core
        Public NotInheritable Class Application
            Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        End Class
    End Namespace
End Namespace
