Public Class AddInTests
    Private ReadOnly host As New Host
    Private ReadOnly addIn As New RCAddInToolBarVB.RootProCADApplication

    Private Function Item(Of T As ToolBarItem)(name As String) As T
        Return CType(host.ToolBars.FindByText("LineText")(0).Items.Find(name)(0), T)
    End Function

    Private ReadOnly Property Combo As ToolBarComboBoxItem
        Get
            Return Item(Of ToolBarComboBoxItem)("RcSampleLineTextcomboBox1")
        End Get
    End Property

    ''' <summary>
    ''' PickPoint works on RunningCommand, which only ExecuteCommand sets, so the click must come
    ''' first and must lead the add-in to start its command.
    ''' </summary>
    Private Sub PlaceAt(x As Double, y As Double)
        Item(Of ToolBarButtonItem)("RcSampleLineTextCommand1").PerformClick()
        host.CommandManager.PickPoint(New Point2d(x, y))
    End Sub

    <Fact>
    Public Sub LoadAddsToolBarAndRegistersCommand()
        host.Load(addIn)

        Dim items = host.ToolBars.FindByText("LineText").Single().Items
        Assert.Equal(3, items.Count)
        Dim button = Assert.IsType(Of ToolBarButtonItem)(items(0))
        Assert.Equal({"文字", "選ばれている文字を書きます。", "RcSampleLineTextCommand1"}, {button.Text, button.ToolTipText, button.Name})
        Assert.IsType(Of ToolBarSeparatorItem)(items(1))
        Dim box = Assert.IsType(Of ToolBarComboBoxItem)(items(2))
        Assert.Equal(ComboBoxStyle.Editable, box.DropDownStyle)
        Assert.Equal({"ABC", "DEF", "GHI"}, box.GetItems())
        Assert.Equal({"ABC", "RcSampleLineTextcomboBox1"}, {box.Text, box.Name})
        Dim command = host.CommandManager.Commands("RcSampleLineTextCS")
        Assert.Equal("1 行文字列", command.Name)
        Assert.Equal(ParameterItemType.Point, command.GetParameterItemByID(0).ParameterType)
    End Sub

    <Fact>
    Public Sub ReloadReusesToolBarAndWiresItsButton()
        ' The host kept the toolbar that an earlier session's add-in made.
        Dim kept = host.ToolBars.Add("LineText")
        kept.Items.Add(ToolBarItemType.ButtonItem).Name = "RcSampleLineTextCommand1"
        kept.Items.Add(ToolBarItemType.ComboBoxItem).Name = "RcSampleLineTextcomboBox1"
        ' Because this text is typed before Load, the shape can only carry XYZ if loading leaves
        ' the reused box's text as it was.
        Combo.TypeText("XYZ")

        host.Load(addIn)
        PlaceAt(1, 2)

        Assert.Equal(1, host.ToolBars.Count)
        Assert.Equal("XYZ", host.ActiveDocument.CurrentDrawing.Shapes.Single().Text)
    End Sub

    <Fact>
    Public Sub PickedPointPlacesComboText()
        host.Load(addIn)
        PlaceAt(10, 20)

        Dim shape = host.ActiveDocument.CurrentDrawing.Shapes.Single()
        Assert.Equal("ABC", shape.Text)
        Assert.Equal(New Point2d(10, 20), shape.Point)
        Assert.Equal(0.0, shape.Angle)
        ' PickPoint clears RunningCommand only when the handler marks the event Done.
        Assert.Null(host.CommandManager.RunningCommand)
    End Sub

    <Fact>
    Public Sub EmptyTextPlacesNothingAndGoesToTop()
        host.Load(addIn)
        Combo.TypeText("")
        PlaceAt(10, 20)

        ' An empty text places no shape, yet it is still pushed to the top of the list.
        Assert.Empty(host.ActiveDocument.CurrentDrawing.Shapes)
        Assert.Equal({"", "ABC", "DEF", "GHI"}, Combo.GetItems())
    End Sub

    ''' <summary>
    ''' A new text goes on top; a listed text moves to the top while the others keep their order;
    ''' the top text leaves the list unchanged; a sixteenth text drops the last entry, so the list
    ''' keeps at most 15.
    ''' </summary>
    <Theory>
    <InlineData("ABC,DEF,GHI", "XYZ", "XYZ,ABC,DEF,GHI")>
    <InlineData("ABC,DEF,GHI,JKL", "GHI", "GHI,ABC,DEF,JKL")>
    <InlineData("ABC,DEF,GHI", "ABC", "ABC,DEF,GHI")>
    <InlineData("1,2,3,4,5,6,7,8,9,10,11,12,13,14,15", "XYZ", "XYZ,1,2,3,4,5,6,7,8,9,10,11,12,13,14")>
    Public Sub RecentTextListRules(before As String, text As String, after As String)
        host.Load(addIn)
        Combo.SetItems(before.Split(","c))
        Combo.TypeText(text)
        PlaceAt(0, 0)

        Assert.Equal(after.Split(","c), Combo.GetItems())
        Assert.Equal(0, Combo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub UnloadRemovesCommandAndClickHandler()
        host.Load(addIn)
        host.Unload(addIn)

        Assert.False(host.CommandManager.Commands.ContainsKey("RcSampleLineTextCS"))
        host.Load(New RCAddInToolBarVB.RootProCADApplication)
        PlaceAt(1, 2)
        ' A single shape shows that one working handler answered the click, since a handler still
        ' wired from the first add-in would have run as well.
        Assert.Single(host.ActiveDocument.CurrentDrawing.Shapes)
    End Sub
End Class
