' Adds a "LineText" toolbar to RootProCAD with a button and an editable combo box, and registers a
' command that places the combo box text as a text shape at a picked point. FinishInitialization
' raises Startup, whose handler calls SetToolBar to build the toolbar and register the command. If
' a toolbar with that text already exists, SetToolBar only reattaches the click handler. The
' button executes the command by its registered name, and each point parameter change runs
' DrawLineText, which draws the text and moves it to the top of the combo list. Shutdown removes
' the command and detaches the click handler.
Option Strict Off
Option Explicit On

Imports RootPro.RootProCAD.UI
Imports RootPro.RootProCAD
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Applications.ProgrammingModel.dll", "9.0.0.0"), CLSCompliant(False)> Public NotInheritable Class RootProCADApplication
	Inherits RootPro.RootProCAD.ApplicationEntryPoint

	''' <summary>
	''' Used to release the GDI bitmap handle that GetHbitmap creates in SetToolBar.
	''' </summary>
	Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean
	Private toolBarName As String
	Private buttonName1 As String
	Private comboBoxName1 As String
	Private commandRegisterName As String
	Private commandName1 As String
	''' <summary>
	''' Only applies when a string not already in the list is pushed to the front: at 15 entries the
	''' last one falls off.
	''' </summary>
	Private maxComboBoxListSize As Integer
	Public Sub New()
		MyBase.New()
		toolBarName = "LineText"
		buttonName1 = "RcSampleLineTextCommand1"
		comboBoxName1 = "RcSampleLineTextcomboBox1"
		commandRegisterName = "RcSampleLineTextCS"
		' Display name given to the command; the key used to add, execute and remove it is
		' commandRegisterName.
		commandName1 = "1 行文字列"
		maxComboBoxListSize = 15 'コンボ初期表示アイテム数
	End Sub

    Public Event Startup As System.EventHandler
    Public Event Shutdown As System.EventHandler

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        MyBase.FinishInitialization()
        Me.OnStartup()
        ' Startup is raised only after the base initialization, so SetToolBar runs with the base
        ' already initialized.
        RaiseEvent Startup(Me, System.EventArgs.Empty)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' Shutdown is raised before the base shutdown, the reverse of startup order, so the
        ' cleanup handler runs first.
        RaiseEvent Shutdown(Me, System.EventArgs.Empty)
        MyBase.OnShutdown()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides ReadOnly Property PrimaryCookie() As String
        Get
            Return "RootProCADApplication"
        End Get
    End Property

    Private Sub RootProCADApplication_Startup(ByVal sender As _
         System.Object, ByVal e As System.EventArgs) Handles Me.Startup
        SetToolBar()
    End Sub
    Private Sub RootProCADApplication_Shutdown(ByVal sender As _
        System.Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        ' The name must match the one passed to AddCommand in SetToolBar.
        CommandManager.RemoveCommand(commandRegisterName)
        ' The toolbar outlives this instance, so its button must no longer call it.
        Dim tls() As ToolBar = ToolBars.FindByText(toolBarName)
        If tls IsNot Nothing Then
            ' Only the first toolbar whose text matches is searched for the button.
            Dim tlbutton() As ToolBarItem = tls(0).Items.Find(buttonName1)
            If tlbutton.Length <> 0 Then
                Dim button As ToolBarButtonItem = CType(tlbutton(0), ToolBarButtonItem)
                RemoveHandler button.Click, AddressOf button_Click
            End If
        End If
    End Sub

    ''' <summary>
    ''' ボタンを追加する
    ''' </summary>
    Public Sub SetToolBar()
        Dim tls() As ToolBar
        tls = ToolBars.FindByText(toolBarName)
        ' Nothing means no toolbar with this text exists yet, so all items are created. Otherwise
        ' the existing items are kept and only the Click handler is reattached, because the
        ' handler belongs to this instance.
        If tls Is Nothing Then
            Dim tl As ToolBar = ToolBars.Add(toolBarName)

            Dim button As ToolBarButtonItem = CType(tl.Items.Add(ToolBarItemType.ButtonItem), ToolBarButtonItem)
            button.DisplayStyle = ToolBarItemDisplayStyle.Text
            button.Text = "文字"
            Dim asm As System.Reflection.Assembly = _
                Me.GetType().Assembly
            Dim rm As New System.Resources.ResourceManager( _
                asm.GetName().Name & ".Resources", _
                asm)
            Dim bmp As System.Drawing.Bitmap = _
             CType(rm.GetObject("LineTextCommandButtonImage"), System.Drawing.Bitmap)
            ' GetHbitmap creates a separate GDI object that the managed Bitmap does not own, so it
            ' is freed with DeleteObject before the Bitmap is disposed.
            Dim hBmp As IntPtr = bmp.GetHbitmap()
            DeleteObject(hBmp)
            bmp.Dispose()

            button.ToolTipText = "選ばれている文字を書きます。"
            button.Name = buttonName1
            AddHandler button.Click, AddressOf button_Click
            tl.Items.Add(ToolBarItemType.SeparatorItem)

            Dim combobox As ToolBarComboBoxItem = CType(tl.Items.Add(ToolBarItemType.ComboBoxItem), ToolBarComboBoxItem)
            ' Editable, so the user can type a string that is not in the list; DrawLineText reads
            ' combo.Text rather than the selected item.
            combobox.DropDownStyle = ComboBoxStyle.Editable
            Dim cStrings() As String = _
                New String() {"ABC", "DEF", "GHI"}
            combobox.SetItems(cStrings)
            combobox.SelectedIndex = 0
            combobox.ToolTipText = "文字列を入力するか選びます。"
            combobox.Name = comboBoxName1

        Else
            Dim tl As ToolBar = tls(0)
            Dim tlbutton() As ToolBarItem
            tlbutton = tl.Items.Find(buttonName1)
            If tlbutton.Length <> 0 Then
                Dim button As ToolBarButtonItem = _
                    CType(tlbutton(0), ToolBarButtonItem)
                AddHandler button.Click, AddressOf button_Click
            End If

        End If

        ''コマンドを登録する
        Dim command As Command.Command = CommandManager.AddCommand(commandRegisterName)
        ' The command is re-added on every SetToolBar call, including when the toolbar already
        ' existed.
        command.Name = commandName1
        Dim parameterGroups As Command.CommandParameterGroupCollection = command.ParameterGroups
        ' ID 0 is the parameter ID that command_ParameterChanged later receives in e.ParameterID.
        parameterGroups.Add(RootPro.RootProCAD.Command.ParameterItemType.Point, 0, "配置点座標")
        ''パラメータの1つが変更されたときに呼ばれる
        AddHandler command.ParameterChanged, AddressOf command_ParameterChanged


    End Sub

    ''ボタンをクリックした時の処理
    Public Sub button_Click( _
     ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The command runs by its registered name, so SetToolBar must have added it first.
        CommandManager.ExecuteCommand(commandRegisterName)
    End Sub


    Private Sub command_ParameterChanged(ByVal sender As Object, ByVal e As RootPro.RootProCAD.Command.CommandParameterChangedEventArgs)
        Dim cm As Command.Command = CType(sender, Command.Command)

        Dim ParamID As Integer = e.ParameterID
        Dim pr As Command.ParameterItem = cm.GetParameterItemByID(ParamID)

        ' Only a point parameter leads to drawing.
        If pr.ParameterType = Command.ParameterItemType.Point Then
            ''パラメータがポイントの場合
            Dim pt As Command.PointParameterItem = CType(pr, Command.PointParameterItem)
            Dim p As Geometry.Point2d = pt.Point
            DrawLineText(p)
        End If
        ' Set even for non-point parameters, so each parameter change ends the command.
        e.CommandState = Command.CommandState.Done
    End Sub

    Private Sub DrawLineText(ByVal locatePoint As RootPro.RootProCAD.Geometry.Point2d)
        Dim tls() As ToolBar
        tls = ToolBars.FindByText(toolBarName)
        If tls Is Nothing Then

        Else
            Dim tl As ToolBar = tls(0)
            Dim tlcombo() As ToolBarItem
            tlcombo = tl.Items.Find(comboBoxName1)
            If tlcombo.Length <> 0 Then
                Dim combo As ToolBarComboBoxItem = _
                    CType(tlcombo(0), ToolBarComboBoxItem)
                ' Read at placement time, so text typed after the button was clicked is used.
                Dim texts As String = combo.Text
                ' An empty string skips drawing, but the list update below still runs and puts the
                ' empty string first.
                If texts <> "" Then
                    Dim d As Document = ActiveDocument
                    Dim drawing As Drawing = d.CurrentDrawing
                    drawing.Shapes.AddText(texts, locatePoint, 0)
                End If

                Dim cStrings() As String = combo.GetItems()
                Dim so As Integer = cStrings.Length
                Dim n As Integer
                Dim index As Integer = -1

                ' Scans from the end down so that, with duplicate entries, index ends at the
                ' lowest matching position.
                For n = so - 1 To 0 Step -1
                    Dim ss As String = _
                        cStrings(n)
                    If texts = ss Then
                        index = n
                    End If
                Next


                ' Example: list ABC, DEF, GHI (so = 3) with text XYZ gives index -1 and ic =
                ' Min(4, 15) = 4, so the new list is XYZ, ABC, DEF, GHI. A match keeps ic = so, so
                ' the length does not change.
                Dim ic As Integer = so
                If index < 0 Then
                    ic = Math.Min(so + 1, maxComboBoxListSize)
                End If

                ' ic is at least 1 whenever the list or the text is present. If the list is empty
                ' and the text matches nothing, ic becomes 1 and the array holds just the text.
                Dim ss2(ic - 1) As String

                For n = 0 To ic - 1
                    If index < 0 Then
                        If n = 0 Then
                            ss2(n) = texts
                        Else
                            ss2(n) = cStrings(n - 1)
                        End If
                    Else
                        If n = 0 Then
                            ''選択中のアイテムのテキストが常にトップとなる
                            ss2(n) = texts
                        Else
                            ' Example: text GHI matches index 2 of ABC, DEF, GHI. n = 1 and n = 2
                            ' are at or below index, so they take cStrings(0) and cStrings(1),
                            ' giving GHI, ABC, DEF. Items after the match keep their place, and
                            ' index 0 leaves the list unchanged.
                            If index = 0 Then
                                ''トップのアイテムが選択中の場合
                                ss2(n) = cStrings(n)
                            ElseIf n <= index Then
                                ss2(n) = cStrings(n - 1)
                            Else
                                ss2(n) = cStrings(n)
                            End If
                        End If
                    End If
                Next

                ' SetItems replaces the whole list, and selecting index 0 shows the string just
                ' placed.
                combo.SetItems(ss2)
                ''選択をトップにする
                combo.SelectedIndex = 0
            End If
        End If

    End Sub

End Class
