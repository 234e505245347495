' Stand-in for the CAD program's API: the members that the add-in calls, no more.

''' <summary>
''' Base of an add-in. The host attaches it to its open document and command manager.
''' </summary>
Public MustInherit Class ApplicationEntryPoint
    Friend Host As AddInHost
    Private attachedDocument As Document
    Private attachedCommandManager As CommandManager

    Protected ReadOnly Property ActiveDocument As Document
        Get
            Return attachedDocument
        End Get
    End Property

    Protected ReadOnly Property CommandManager As CommandManager
        Get
            Return attachedCommandManager
        End Get
    End Property

    Protected ReadOnly Property Geometry As New Geometry.GeometryFactory()

    Protected Friend MustOverride ReadOnly Property PrimaryCookie As String

    Protected Friend Overridable Sub FinishInitialization()
        attachedDocument = Host.Document
        attachedCommandManager = Host.CommandManager
    End Sub

    Protected Friend Overridable Sub OnShutdown()
        attachedDocument = Nothing
        attachedCommandManager = Nothing
    End Sub
End Class

Namespace Command
    Public Delegate Sub MacroCommandCallback()
End Namespace

Public Class CommandManager
    ''' <summary>Registered macro commands, in the order they were added.</summary>
    Public ReadOnly MacroCommands As New List(Of KeyValuePair(Of String, Command.MacroCommandCallback))

    Public Sub AddMacroCommand(name As String, callback As Command.MacroCommandCallback)
        MacroCommands.Add(New KeyValuePair(Of String, Command.MacroCommandCallback)(name, callback))
    End Sub

    Public Sub RemoveMacroCommand(callback As Command.MacroCommandCallback)
        MacroCommands.RemoveAll(Function(command) command.Value.Equals(callback))
    End Sub
End Class

Public Class Document
    Public ReadOnly Property CurrentDrawing As New Drawing()
End Class

Public Class Drawing
    Public ReadOnly Property Shapes As New Shapes()
End Class

Public Class Shapes
    Private ReadOnly items As New List(Of Shape)

    Public Function AddPointMarker(point As Geometry.Point2d) As PointMarkerShape
        Dim marker As New PointMarkerShapeClass(point)
        items.Add(marker)
        Return marker
    End Function

    ''' <summary>Nothing gives the first shape; the last shape gives Nothing.</summary>
    Public Function GetNextShape(shape As Shape) As Shape
        Dim nextIndex As Integer = If(shape Is Nothing, 0, items.IndexOf(shape) + 1)
        Return If(nextIndex < items.Count, items(nextIndex), Nothing)
    End Function
End Class

Public Interface Shape
End Interface

Public Interface PointMarkerShape
    Inherits Shape
    ReadOnly Property Point As Geometry.Point2d
End Interface

Public Class PointMarkerShapeClass
    Implements PointMarkerShape

    Public Sub New(point As Geometry.Point2d)
        Me.Point = point
    End Sub

    Public ReadOnly Property Point As Geometry.Point2d Implements PointMarkerShape.Point
End Class

Namespace Geometry
    Public Class GeometryFactory
        Public Function CreatePoint(x As Double, y As Double) As Point2d
            Return New Point2d With {.X = x, .Y = y}
        End Function
    End Class

    Public Class Point2d
        Public Property X As Double
        Public Property Y As Double
    End Class
End Namespace
