' Plays the CAD host's part through the stand-in in stubs/: it loads the add-in, then plays
' the user from the arguments, read as triples TEXT X Y.
Module Program
    Sub Main(args As String())
        Dim host As New Host
        Dim addIn As New RCAddInToolBarVB.RootProCADApplication
        host.Load(addIn)
        Dim items = host.ToolBars.FindByText("LineText")(0).Items
        Dim button = CType(items.Find("RcSampleLineTextCommand1")(0), ToolBarButtonItem)
        Dim combo = CType(items.Find("RcSampleLineTextcomboBox1")(0), ToolBarComboBoxItem)
        For i = 0 To args.Length - 3 Step 3
            combo.TypeText(args(i))
            button.PerformClick()
            host.CommandManager.PickPoint(New Geometry.Point2d(Val(args(i + 1)), Val(args(i + 2))))
        Next

        For Each shape In host.ActiveDocument.CurrentDrawing.Shapes
            Console.WriteLine("{0} at ({1}, {2}), angle {3}", shape.Text, shape.Point.X, shape.Point.Y, shape.Angle)
        Next
        Console.WriteLine("Recent texts: " & String.Join(", ", combo.GetItems()))
        host.Unload(addIn)
        Console.WriteLine("Commands after unloading: " & String.Join(", ", host.CommandManager.Commands.Keys))
    End Sub
End Module
