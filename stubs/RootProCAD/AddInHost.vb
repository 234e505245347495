' Stand-in for the CAD program as the add-in's host: it loads, starts, runs and shuts down an add-in.
' mono RootPro.RootProCAD.exe <add-in dll>, then one macro command name or number a line.
Imports System.Reflection

Public Class AddInHost
    ''' <summary>The host's open document: one drawing, empty at start.</summary>
    Public ReadOnly Document As New Document()
    Public ReadOnly CommandManager As New CommandManager()
    Public AddIn As ApplicationEntryPoint

    Public Sub Start(addInPath As String)
        Dim entryType As Type = Assembly.LoadFrom(addInPath).GetTypes().First(Function(t) t.IsSubclassOf(GetType(ApplicationEntryPoint)))
        AddIn = CType(Activator.CreateInstance(entryType), ApplicationEntryPoint)
        AddIn.Host = Me
        AddIn.FinishInitialization()
    End Sub

    ''' <summary>Runs the macro command of this name or number; False when none is registered so.</summary>
    Public Function Run(nameOrNumber As String) As Boolean
        Dim commands = CommandManager.MacroCommands
        Dim number As Integer
        Dim index As Integer = If(Integer.TryParse(nameOrNumber, number), number - 1, commands.FindIndex(Function(c) c.Key = nameOrNumber))
        If index < 0 OrElse index >= commands.Count Then Return False
        commands(index).Value.Invoke()
        Return True
    End Function

    ''' <summary>Each point marker of the current drawing as X,Y, in the drawing's order.</summary>
    Public Iterator Function PointMarkers() As IEnumerable(Of String)
        Dim shapes As Shapes = Document.CurrentDrawing.Shapes
        Dim shape As Shape = shapes.GetNextShape(Nothing)
        Do Until shape Is Nothing
            Dim point As Geometry.Point2d = CType(shape, PointMarkerShape).Point
            Yield point.X & "," & point.Y
            shape = shapes.GetNextShape(shape)
        Loop
    End Function

    Public Sub Shutdown()
        AddIn.OnShutdown()
    End Sub

    Public Shared Sub Main(args As String())
        Dim host As New AddInHost()
        host.Start(args(0))
        Console.WriteLine("PrimaryCookie: " & host.AddIn.PrimaryCookie)
        For i As Integer = 0 To host.CommandManager.MacroCommands.Count - 1
            Console.WriteLine((i + 1) & ": " & host.CommandManager.MacroCommands(i).Key)
        Next
        Dim line As String = Console.ReadLine()
        Do Until line Is Nothing
            If host.Run(line) Then
                For Each marker As String In host.PointMarkers()
                    Console.WriteLine(marker)
                Next
            Else
                Console.WriteLine("No macro command is registered as " & line)
            End If
            line = Console.ReadLine()
        Loop
        host.Shutdown()
        Console.WriteLine(host.CommandManager.MacroCommands.Count & " macro commands are still registered")
    End Sub
End Class
