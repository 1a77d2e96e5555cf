<Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")> _
Partial Public Class pHMeter1
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents M As System.Windows.Controls.Grid
    Friend WithEvents vb2 As System.Windows.Controls.Viewbox
    Friend WithEvents grid1 As System.Windows.Controls.Grid
    Friend WithEvents InnerLayer As System.Windows.Controls.Primitives.Popup
    Friend WithEvents schematicHelpCanvas As System.Windows.Controls.Primitives.Popup
    Friend WithEvents HelpCloseButton As System.Windows.Controls.TextBlock
    Friend WithEvents earth As System.Windows.Shapes.Path
    Friend WithEvents earth2 As System.Windows.Shapes.Path
    Friend WithEvents line As System.Windows.Shapes.Path
    Friend WithEvents Res1 As System.Windows.Shapes.Path
    Friend WithEvents Res As System.Windows.Shapes.Path
    Friend WithEvents arrowUp As System.Windows.Shapes.Path
    Friend WithEvents Res4 As System.Windows.Shapes.Path
    Friend WithEvents arrowDown As System.Windows.Shapes.Path
    Friend WithEvents Res5 As System.Windows.Shapes.Path
    Friend WithEvents Res6 As System.Windows.Shapes.Path
    Friend WithEvents Res7 As System.Windows.Shapes.Path
    Friend WithEvents outerLayer As System.Windows.Controls.Primitives.Popup
    Friend WithEvents dryLayer As System.Windows.Controls.Primitives.Popup
    Friend WithEvents pHMembraneHelp As System.Windows.Controls.Primitives.Popup
    Friend WithEvents CloseMemHelp As System.Windows.Controls.TextBlock
    Friend WithEvents junction As System.Windows.Controls.Primitives.Popup
    Friend WithEvents ref As System.Windows.Controls.Primitives.Popup
    Friend WithEvents pHelecHelp As System.Windows.Controls.Primitives.Popup
    Friend WithEvents Bulb As System.Windows.Shapes.Path
    Friend WithEvents Reference As System.Windows.Shapes.Path
    Friend WithEvents Juction As System.Windows.Shapes.Line
    Friend WithEvents tt As System.Windows.Controls.Label
    Friend WithEvents CloseHelp As System.Windows.Controls.TextBlock
    Friend WithEvents metallicElecHelpCanvas As System.Windows.Controls.Primitives.Popup
    Friend WithEvents metallicElecHelpCanvas1 As System.Windows.Controls.Canvas
    Friend WithEvents Reference1 As System.Windows.Shapes.Path
    Friend WithEvents Juction1 As System.Windows.Shapes.Line
    Friend WithEvents tt1 As System.Windows.Controls.Label
    Friend WithEvents CloseMetallicElecHelp As System.Windows.Controls.TextBlock
    Friend WithEvents CalibHelp As System.Windows.Controls.Primitives.Popup
    Friend WithEvents canvas8 As System.Windows.Controls.Canvas
    Friend WithEvents l1 As System.Windows.Shapes.Line
    Friend WithEvents Zero As System.Windows.Media.TranslateTransform
    Friend WithEvents Slope As System.Windows.Media.RotateTransform
    Friend WithEvents Button101 As System.Windows.Controls.Button
    Friend WithEvents Button102 As System.Windows.Controls.Button
    Friend WithEvents l2 As System.Windows.Shapes.Line
    Friend WithEvents l3 As System.Windows.Shapes.Line
    Friend WithEvents lbl1 As System.Windows.Controls.Label
    Friend WithEvents l4 As System.Windows.Shapes.Line
    Friend WithEvents lbl2 As System.Windows.Controls.Label
    Friend WithEvents CloseCalibHelp As System.Windows.Controls.TextBlock
    Friend WithEvents wire As System.Windows.Shapes.Path
    Friend WithEvents wireBez As System.Windows.Media.BezierSegment
    Friend WithEvents Rod As System.Windows.Shapes.Path
    Friend WithEvents pHMeter As System.Windows.Shapes.Path
    Friend WithEvents pHElec As System.Windows.Shapes.Path
    Friend WithEvents metalElec As System.Windows.Shapes.Path
    Friend WithEvents biMetalElec As System.Windows.Shapes.Path
    Friend WithEvents handle As System.Windows.Shapes.Path
    Friend WithEvents UpDownButton As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents HandleDown As System.Windows.Media.Animation.Storyboard
    Friend WithEvents HandleDownAnim As System.Windows.Media.Animation.ThicknessAnimation
    Friend WithEvents pHElecDownAnim As System.Windows.Media.Animation.ThicknessAnimation
    Friend WithEvents metalElecDownAnim As System.Windows.Media.Animation.ThicknessAnimation
    Friend WithEvents biMetalElecDownAnim As System.Windows.Media.Animation.ThicknessAnimation
    Friend WithEvents WashButton As System.Windows.Controls.Button
    Friend WithEvents ElecButton As System.Windows.Controls.Button
    Friend WithEvents bor1 As System.Windows.Controls.Border
    Friend WithEvents can4 As System.Windows.Controls.Canvas
    Friend WithEvents MainCan As System.Windows.Controls.Canvas
    Friend WithEvents MainPanel As System.Windows.Controls.Grid
    Friend WithEvents RemoveButton As System.Windows.Controls.Button
    Friend WithEvents stk1 As System.Windows.Controls.StackPanel
    Friend WithEvents CalButton As System.Windows.Controls.Button
    Friend WithEvents DataButton As System.Windows.Controls.Button
    Friend WithEvents EnterButton As System.Windows.Controls.Button
    Friend WithEvents display As System.Windows.Controls.Border
    Friend WithEvents displaypH As System.Windows.Controls.TextBlock
    Friend WithEvents displayInfo As System.Windows.Controls.TextBlock
    Friend WithEvents electrodeList As System.Windows.Controls.ListBox
    Friend WithEvents DataBorder As System.Windows.Controls.Border
    Friend WithEvents DeleteData As System.Windows.Controls.TextBlock
    Friend WithEvents ShowData As System.Windows.Controls.TextBox
    Friend WithEvents LargeCurveCanvas As System.Windows.Controls.Canvas

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/pHMeter;component/phmeter1.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            AddHandler CType(target, System.Windows.Media.Animation.Storyboard).Completed, New System.EventHandler(AddressOf Me.HandleUp_Completed)
            Return
        End If
        If (connectionId = 2) Then
            Me.M = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.vb2 = CType(target, System.Windows.Controls.Viewbox)
            Return
        End If
        If (connectionId = 4) Then
            Me.grid1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.InnerLayer = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 6) Then
            Me.schematicHelpCanvas = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 7) Then
            Me.HelpCloseButton = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.earth = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 9) Then
            Me.earth2 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 10) Then
            Me.line = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 11) Then
            Me.Res1 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 12) Then
            Me.Res = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 13) Then
            Me.arrowUp = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 14) Then
            Me.Res4 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 15) Then
            Me.arrowDown = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 16) Then
            Me.Res5 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 17) Then
            Me.Res6 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 18) Then
            Me.Res7 = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 19) Then
            Me.outerLayer = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 20) Then
            Me.dryLayer = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 21) Then
            Me.pHMembraneHelp = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 22) Then
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Dry_MouseEnter))
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Dry_MouseLeave))
            Return
        End If
        If (connectionId = 23) Then
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Inner_MouseEnter))
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Inner_MouseLeave))
            Return
        End If
        If (connectionId = 24) Then
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Outer_MouseEnter))
            CType(target, System.Windows.Shapes.Path).AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Outer_MouseLeave))
            Return
        End If
        If (connectionId = 25) Then
            Me.CloseMemHelp = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 26) Then
            Me.junction = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 27) Then
            Me.ref = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 28) Then
            Me.pHelecHelp = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 29) Then
            Me.Bulb = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 30) Then
            Me.Reference = CType(target, System.Windows.Shapes.Path)
            Me.Reference.AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Reference_MouseEnter))
            Me.Reference.AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Reference_MouseLeave))
            Return
        End If
        If (connectionId = 31) Then
            Me.Juction = CType(target, System.Windows.Shapes.Line)
            Me.Juction.AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Junction_MouseEnter))
            Me.Juction.AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Junction_MouseLeave))
            Return
        End If
        If (connectionId = 32) Then
            Me.tt = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 33) Then
            Me.CloseHelp = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 34) Then
            Me.metallicElecHelpCanvas = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 35) Then
            Me.metallicElecHelpCanvas1 = CType(target, System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 36) Then
            Me.Reference1 = CType(target, System.Windows.Shapes.Path)
            Me.Reference1.AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Reference_MouseEnter))
            Me.Reference1.AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Reference_MouseLeave))
            Return
        End If
        If (connectionId = 37) Then
            Me.Juction1 = CType(target, System.Windows.Shapes.Line)
            Me.Juction1.AddHandler(System.Windows.Input.Mouse.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Junction_MouseEnter))
            Me.Juction1.AddHandler(System.Windows.Input.Mouse.MouseLeaveEvent, New System.Windows.Input.MouseEventHandler(AddressOf Me.Junction_MouseLeave))
            Return
        End If
        If (connectionId = 38) Then
            Me.tt1 = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 39) Then
            Me.CloseMetallicElecHelp = CType(target, System.Windows.Controls.TextBlock)
            AddHandler Me.CloseMetallicElecHelp.MouseDown, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.CloseMetallicElecHelpCanvas_MouseDown)
            Return
        End If
        If (connectionId = 40) Then
            Me.CalibHelp = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 41) Then
            Me.canvas8 = CType(target, System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 42) Then
            Me.l1 = CType(target, System.Windows.Shapes.Line)
            Return
        End If
        If (connectionId = 43) Then
            Me.Zero = CType(target, System.Windows.Media.TranslateTransform)
            Return
        End If
        If (connectionId = 44) Then
            Me.Slope = CType(target, System.Windows.Media.RotateTransform)
            Return
        End If
        If (connectionId = 45) Then
            Me.Button101 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 46) Then
            AddHandler CType(target, System.Windows.Media.Animation.Storyboard).Completed, New System.EventHandler(AddressOf Me.S2Completed)
            Return
        End If
        If (connectionId = 47) Then
            Me.Button102 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 48) Then
            AddHandler CType(target, System.Windows.Media.Animation.Storyboard).Completed, New System.EventHandler(AddressOf Me.S1Completed)
            Return
        End If
        If (connectionId = 49) Then
            Me.l2 = CType(target, System.Windows.Shapes.Line)
            Return
        End If
        If (connectionId = 50) Then
            Me.l3 = CType(target, System.Windows.Shapes.Line)
            Return
        End If
        If (connectionId = 51) Then
            Me.lbl1 = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 52) Then
            Me.l4 = CType(target, System.Windows.Shapes.Line)
            Return
        End If
        If (connectionId = 53) Then
            Me.lbl2 = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 54) Then
            Me.CloseCalibHelp = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 55) Then
            Me.wire = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 56) Then
            Me.wireBez = CType(target, System.Windows.Media.BezierSegment)
            Return
        End If
        If (connectionId = 57) Then
            Me.Rod = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 58) Then
            Me.pHMeter = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 59) Then
            Me.pHElec = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 60) Then
            Me.metalElec = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 61) Then
            Me.biMetalElec = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 62) Then
            Me.handle = CType(target, System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 63) Then
            Me.UpDownButton = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 64) Then
            Me.HandleDown = CType(target, System.Windows.Media.Animation.Storyboard)
            AddHandler Me.HandleDown.Completed, New System.EventHandler(AddressOf Me.HandleDown_Completed)
            Return
        End If
        If (connectionId = 65) Then
            Me.HandleDownAnim = CType(target, System.Windows.Media.Animation.ThicknessAnimation)
            Return
        End If
        If (connectionId = 66) Then
            Me.pHElecDownAnim = CType(target, System.Windows.Media.Animation.ThicknessAnimation)
            Return
        End If
        If (connectionId = 67) Then
            Me.metalElecDownAnim = CType(target, System.Windows.Media.Animation.ThicknessAnimation)
            Return
        End If
        If (connectionId = 68) Then
            Me.biMetalElecDownAnim = CType(target, System.Windows.Media.Animation.ThicknessAnimation)
            Return
        End If
        If (connectionId = 69) Then
            Me.WashButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 70) Then
            Me.ElecButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 71) Then
            Me.bor1 = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 72) Then
            Me.can4 = CType(target, System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 73) Then
            Me.MainCan = CType(target, System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 74) Then
            Me.MainPanel = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 75) Then
            Me.RemoveButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 76) Then
            Me.stk1 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 77) Then
            Me.CalButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 78) Then
            Me.DataButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 79) Then
            Me.EnterButton = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 80) Then
            Me.display = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 81) Then
            Me.displaypH = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 82) Then
            Me.displayInfo = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 83) Then
            Me.electrodeList = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 84) Then
            Me.DataBorder = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 85) Then
            Me.DeleteData = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 86) Then
            Me.ShowData = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 87) Then
            Me.LargeCurveCanvas = CType(target, System.Windows.Controls.Canvas)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
