' Stand-in for the CAD host program's toolbars, which can't be had here. See README.md.
Namespace UI
    Public Enum ToolBarItemType
        ButtonItem
        SeparatorItem
        ComboBoxItem
    End Enum

    Public Enum ToolBarItemDisplayStyle
        Text
    End Enum

    Public Enum ComboBoxStyle
        Editable
    End Enum

    Public Class ToolBarCollection
        Inherits Collection(Of ToolBar)

        Public Function FindByText(text As String) As ToolBar()
            Dim found As ToolBar() = Items.Where(Function(t) t.Text = text).ToArray()
            Return If(found.Length = 0, Nothing, found)
        End Function

        Public Overloads Function Add(text As String) As ToolBar
            Dim toolBar As New ToolBar With {.Text = text}
            Add(toolBar)
            Return toolBar
        End Function
    End Class

    Public Class ToolBar
        Public Property Text As String
        Public ReadOnly Property Items As New ToolBarItemCollection
    End Class

    Public Class ToolBarItemCollection
        Inherits Collection(Of ToolBarItem)

        Public Overloads Function Add(type As ToolBarItemType) As ToolBarItem
            Dim item As ToolBarItem
            Select Case type
                Case ToolBarItemType.ButtonItem
                    item = New ToolBarButtonItem
                Case ToolBarItemType.ComboBoxItem
                    item = New ToolBarComboBoxItem
                Case Else
                    item = New ToolBarSeparatorItem
            End Select
            Add(item)
            Return item
        End Function

        Public Function Find(name As String) As ToolBarItem()
            Return Items.Where(Function(i) i.Name = name).ToArray()
        End Function
    End Class

    Public Class ToolBarItem
        Public Property Name As String
        Public Property ToolTipText As String
    End Class

    Public Class ToolBarSeparatorItem
        Inherits ToolBarItem
    End Class

    Public Class ToolBarButtonItem
        Inherits ToolBarItem

        Public Property DisplayStyle As ToolBarItemDisplayStyle
        Public Property Text As String
        Public Event Click As EventHandler

        ' The host's side: the user clicks the button.
        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ToolBarComboBoxItem
        Inherits ToolBarItem

        Private items As String() = {}
        Private index As Integer = -1

        Public Property DropDownStyle As ComboBoxStyle
        Public ReadOnly Property Text As String = ""

        Public Sub SetItems(items As String())
            Me.items = CType(items.Clone(), String())
        End Sub

        Public Function GetItems() As String()
            Return CType(items.Clone(), String())
        End Function

        Public Property SelectedIndex As Integer
            Get
                Return index
            End Get
            Set(value As Integer)
                index = value
                _Text = items(value)
            End Set
        End Property

        ' The host's side: the user types a text into the box, which selects no item.
        Public Sub TypeText(text As String)
            _Text = text
            index = -1
        End Sub
    End Class
End Namespace
