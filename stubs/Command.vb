' Stand-in for the CAD host program's commands, which can't be had here. See README.md.
Namespace Command
    Public Enum ParameterItemType
        Point
    End Enum

    Public Enum CommandState
        Running
        Done
    End Enum

    Public Class CommandManager
        Public ReadOnly Property Commands As New Dictionary(Of String, Command)
        Public ReadOnly Property RunningCommand As Command

        Public Function AddCommand(name As String) As Command
            Dim command As New Command
            Commands.Add(name, command)
            Return command
        End Function

        Public Sub RemoveCommand(name As String)
            Commands.Remove(name)
        End Sub

        Public Sub ExecuteCommand(name As String)
            _RunningCommand = Commands(name)
        End Sub

        ' The host's side: the user picks a point for the running command.
        Public Sub PickPoint(point As Geometry.Point2d)
            Dim item As PointParameterItem = RunningCommand.ParameterGroups.Select(Function(g) g.ParameterItem).OfType(Of PointParameterItem)().First()
            item.Point = point
            Dim e As New CommandParameterChangedEventArgs(item.ID)
            RunningCommand.OnParameterChanged(e)
            If e.CommandState = CommandState.Done Then _RunningCommand = Nothing
        End Sub
    End Class

    Public Class Command
        Public Property Name As String
        Public ReadOnly Property ParameterGroups As New CommandParameterGroupCollection
        Public Event ParameterChanged As EventHandler(Of CommandParameterChangedEventArgs)

        Public Function GetParameterItemByID(id As Integer) As ParameterItem
            Return ParameterGroups.Select(Function(g) g.ParameterItem).FirstOrDefault(Function(i) i.ID = id)
        End Function

        Friend Sub OnParameterChanged(e As CommandParameterChangedEventArgs)
            RaiseEvent ParameterChanged(Me, e)
        End Sub
    End Class

    Public Class CommandParameterGroupCollection
        Inherits Collection(Of CommandParameterGroup)

        Public Overloads Function Add(type As ParameterItemType, id As Integer, name As String) As CommandParameterGroup
            Dim item As ParameterItem = If(type = ParameterItemType.Point, New PointParameterItem, New ParameterItem)
            item.ParameterType = type
            item.ID = id
            Dim group As New CommandParameterGroup With {.Name = name, .ParameterItem = item}
            Add(group)
            Return group
        End Function
    End Class

    Public Class CommandParameterGroup
        Public Property Name As String
        Public Property ParameterItem As ParameterItem
    End Class

    Public Class ParameterItem
        Public Property ID As Integer
        Public Property ParameterType As ParameterItemType
    End Class

    Public Class PointParameterItem
        Inherits ParameterItem

        Public Property Point As Geometry.Point2d
    End Class

    Public Class CommandParameterChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property ParameterID As Integer
        Public Property CommandState As CommandState

        Public Sub New(parameterID As Integer)
            Me.ParameterID = parameterID
        End Sub
    End Class
End Namespace
