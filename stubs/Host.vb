' Stand-in for the CAD host program, which can't be had here: it holds the host's state
' and plays its part in loading and unloading an add-in. See README.md.
Public Class Host
    Public ReadOnly Property ToolBars As New UI.ToolBarCollection
    Public ReadOnly Property CommandManager As New Command.CommandManager
    Public ReadOnly Property ActiveDocument As New Document

    Public Sub Load(addIn As ApplicationEntryPoint)
        addIn.Attach(Me)
    End Sub

    Public Sub Unload(addIn As ApplicationEntryPoint)
        addIn.Detach()
    End Sub
End Class

Public MustInherit Class ApplicationEntryPoint
    Private host As Host

    Protected MustOverride ReadOnly Property PrimaryCookie As String

    Public ReadOnly Property ToolBars As UI.ToolBarCollection
        Get
            Return host.ToolBars
        End Get
    End Property

    Public ReadOnly Property CommandManager As Command.CommandManager
        Get
            Return host.CommandManager
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As Document
        Get
            Return host.ActiveDocument
        End Get
    End Property

    Friend Sub Attach(host As Host)
        Me.host = host
        FinishInitialization()
    End Sub

    Friend Sub Detach()
        OnShutdown()
    End Sub

    Protected Overridable Sub FinishInitialization()
    End Sub

    Protected Overridable Sub OnShutdown()
        host = Nothing
    End Sub
End Class

Public Class Document
    Public ReadOnly Property CurrentDrawing As New Drawing
End Class

Public Class Drawing
    Public ReadOnly Property Shapes As New ShapeCollection
End Class

Public Class ShapeCollection
    Inherits Collection(Of TextShape)

    Public Function AddText(text As String, point As Geometry.Point2d, angle As Double) As TextShape
        Dim shape As New TextShape With {.Text = text, .Point = point, .Angle = angle}
        Add(shape)
        Return shape
    End Function
End Class

Public Class TextShape
    Public Property Text As String
    Public Property Point As Geometry.Point2d
    Public Property Angle As Double
End Class

Namespace Geometry
    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure
End Namespace
