' Simulates a laboratory pH meter as a WPF user control whose readings are calculated, not
' measured. Each assignment to TitrantVolume runs TitCalc. For an acid-base sample it steps the pH
' in 0.001 units until a titration formula needs more titrant than has been added; for an Fe(II)
' sample it hands off to OxTit, which computes an electrode potential. Both paths print the
' reading, log it in ShowData and add a segment twice: in pixels to MainCan and in data units to
' the lines list. A right click scales those stored segments into LargeCurveCanvas, and closing or
' rescaling converts them back, because cLines holds the very same Line objects. IsTitrating True
' resets LCounter and False clears the plot and PrevpH, so the next step rereads AcidBase.xml; the
' locked property gates dragging, buttons and help popups, and calibration hands its verdict from
' Calibration to EnterButton_Click through Excep.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Xml

Partial Public Class pHMeter1

    ' PrevpH = 0 means no titration run is in progress. The lines list holds curve points in data
    ' units (mL, reading). MainCan holds the same curve in pixels.
    Private isPanning As Boolean
    ''' <summary>
    ''' Both boards are filled in UserControl1_Loaded with two point animations each. DownClick
    ''' starts the down board and UpClick the up board, and each bends the first Bezier segment of
    ''' wire.
    ''' </summary>
    Private wireDownAnimBoard As New Storyboard
    Private wireUpAnimBoard As New Storyboard
    Private isDragging As Boolean
    ''' <summary>
    ''' Grab point shared by two gestures: can4 panning stores it relative to MainCan, while
    ''' dragging the meter stores it relative to the control itself.
    ''' </summary>
    Private mousePosition As Point
    Private currentPosition As Point
    ''' <summary>
    ''' Canvas left and top the meter is being dragged to. pHMeter_MouseDown seeds them and
    ''' pHMeter_MouseMove moves them by the pointer offset, clamping only xx, to 0..1700.
    ''' </summary>
    Private xx As Double
    Private yy As Double
    Private pH As String
    ''' <summary>
    ''' Pixel point of the newest reading on MainCan. prevx and prevy hold the one before, and
    ''' DrawCurve and OxDrawCurve join the two with a line.
    ''' </summary>
    Private x As Double
    Private prevx As Double
    Private y As Double
    Private prevy As Double
    ''' <summary>
    ''' Reading of the last step. The next TitCalc starts its pH search here, so within one run the
    ''' reading only moves toward topH.
    ''' </summary>
    Private PrevpH As Double
    ''' <summary>
    ''' Index of the newest stored segment in lines. It is -1 after IsTitrating turns True, so the
    ''' next segment lands in lines(0); DrawCurve and OxDrawCurve never raise it past noofLines - 2.
    ''' </summary>
    Private LCounter As Short
    ''' <summary>
    ''' Number of Line objects UserControl1_Loaded creates in each list. With LCounter capped at
    ''' 898, the highest index TitCalc writes is 899, the last one.
    ''' </summary>
    Private noofLines As Short = 900
    Private lines As New List(Of Line)
    ''' <summary>
    ''' DrawLargeCurve fills it with references to the Line objects of lines, not copies, so scaling
    ''' an entry of cLines also scales the stored data.
    ''' </summary>
    Private cLines As New List(Of Line)
    ''' <summary>
    ''' TitrantVolume at the previous step, so that ExcessVolume and SolutionVolume grow only by the
    ''' difference.
    ''' </summary>
    Private lastTitrantVolume As Double
    ''' <summary>
    ''' Cursor readouts for the large graph, placed at the top left and refreshed by
    ''' LargeCurveCanvas_MouseMove.
    ''' </summary>
    Private tx1 As New Label
    Private tx2 As New Label
    ''' <summary>
    ''' End of the last stored segment in data units (mL, reading); the next stored segment starts
    ''' here.
    ''' </summary>
    Private pt As Point
    ''' <summary>
    ''' Sample amount in millimoles: molarity1 times SolutionVolume in mL, taken when a run starts.
    ''' For example, 0.1 M in 20 mL gives 2.
    ''' </summary>
    Private mmol As Double
    ''' <summary>
    ''' Limit of the pH search: 14 for KOH and NH3, 0 for HCl.
    ''' </summary>
    Private topH As Double
    Private offset As Double
    ''' <summary>
    ''' +1 for KOH and NH3, -1 for HCl. It sets the sign of each pH step and of each ExcessVolume
    ''' change, and chooses how the K values from the file are turned into ka1..ka3.
    ''' </summary>
    Private stp As Double
    ''' <summary>
    ''' Volume the titration formula gives at the starting pH. TitCalc subtracts it so the plotted
    ''' curve begins at 0 mL.
    ''' </summary>
    Private startVol As Double
    Private excessmmol As Double
    ''' <summary>
    ''' Span in mL of the large graph's x axis: 20 when the graph opens, otherwise the value picked
    ''' in the combo box.
    ''' </summary>
    Private Range As Double
    ''' <summary>
    ''' scaleX is pixels per mL at Range 20 and scaleY is pixels per pH unit or per volt on the
    ''' large graph. DrawLargeCurve sets both, and they are reused to convert pointer positions and
    ''' stored lines back to data units.
    ''' </summary>
    Private scaleX As Double
    Private scaleY As Double
    ''' <summary>
    ''' Acid constant of the titrant, in the same frame as H2 in TitCalc; it enters ba, the share of
    ''' titrant that reacts at a given pH.
    ''' </summary>
    Private titrantKa As Double
    ''' <summary>
    ''' Current horizontal offset of MainCan while the small graph is panned.
    ''' </summary>
    Private panLeft As Double
    ''' <summary>
    ''' Font size of displayInfo, recorded on each PrintText call. It stays 0 until PrintText has
    ''' run once, and every Run size in the print methods is derived from it.
    ''' </summary>
    Private fs As Double
    Private initVolume As Double
    ''' <summary>
    ''' Number of equivalents the current reaction text belongs to. TitCalc clears reaction once the
    ''' titrant millimoles pass stage times mmol, so a stage of 100 keeps its text for the rest of a
    ''' run.
    ''' </summary>
    Private stage As Double
    ''' <summary>
    ''' Reaction text now on the display; an empty value makes the next TitCalc step choose and
    ''' print one.
    ''' </summary>
    Private reaction As String
    ''' <summary>
    ''' Dissociation constants of the sample in the frame TitCalc computes in. Unneeded higher ones
    ''' stay 0, which drops their terms from den0.
    ''' </summary>
    Private ka1 As Double
    Private ka2 As Double
    Private ka3 As Double

    ''' <summary>
    ''' Sizes vb2 to the control, applies the stored electrode type, builds the wire animations from
    ''' the wire's current Bezier points and fills both segment pools. The h and scale setters call
    ''' it again after they resize the control.
    ''' </summary>
    Public Sub UserControl1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        vb2.Width = Me.Width
        vb2.Height = Me.Height
        SetElectrode(CShort(electrodeType))

        ' Down animation: Point3 moves to (130.5, 31) and Point2 to (131, -10) over one second,
        ' starting from where they are now.
        Dim p As Point = wireBez.Point3
        Dim p2 As New Point(130.5, 31)
        Dim anim As New PointAnimation(p, p2, TimeSpan.FromSeconds(1))
        Storyboard.SetTargetProperty(anim, New PropertyPath("Data.Figures[0].Segments[0].Point3"))
        Storyboard.SetTarget(anim, wire)
        wireDownAnimBoard.Children.Add(anim)

        Dim d2 As Point = wireBez.Point2
        p2 = New Point(131, -10)
        Dim anim2 As New PointAnimation(d2, p2, TimeSpan.FromSeconds(1))
        Storyboard.SetTargetProperty(anim2, New PropertyPath("Data.Figures[0].Segments[0].Point2"))
        Storyboard.SetTarget(anim2, wire)
        wireDownAnimBoard.Children.Add(anim2)

        ' The up animation runs the other way, ending at the Point3 and Point2 values wireBez
        ' holds when this code runs.
        p2 = New Point(130.5, 31)
        Dim anim3 As New PointAnimation(p2, wireBez.Point3, TimeSpan.FromSeconds(1))
        Storyboard.SetTargetProperty(anim3, New PropertyPath("Data.Figures[0].Segments[0].Point3"))
        Storyboard.SetTarget(anim3, wire)
        wireUpAnimBoard.Children.Add(anim3)

        p2 = New Point(131, -10)
        Dim anim4 As New PointAnimation(p2, wireBez.Point2, TimeSpan.FromSeconds(1))
        Storyboard.SetTargetProperty(anim4, New PropertyPath("Data.Figures[0].Segments[0].Point2"))
        Storyboard.SetTarget(anim4, wire)
        wireUpAnimBoard.Children.Add(anim4)

        ' lines receives data-unit segments from TitCalc and OxDrawCurve; the cLines entries
        ' created here are replaced by references in DrawLargeCurve.
        For i As Short = 1 To noofLines
            Dim l As New Line()
            l.Stroke = Brushes.Red
            l.StrokeThickness = 1
            lines.Add(l)

            Dim cl As New Line
            cl.Stroke = Brushes.Red
            cl.StrokeThickness = 1
            cLines.Add(cl)
        Next
    End Sub
    '*********************************************************************************************************
    Private Sub can4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles can4.MouseDown
        ' The grab point is taken in MainCan coordinates, and capturing the mouse keeps move and
        ' up events coming to can4 while the pointer is outside it.
        isPanning = True
        mousePosition = e.GetPosition(MainCan)
        can4.CaptureMouse()
        ' MouseDown bubbles, so marking it handled keeps pHMeter_MouseDown from also starting a
        ' drag of the whole meter from the same press.
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub can4_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles can4.MouseMove
        If isPanning Then
            ' The offset changes by the pointer's distance from the grab point, with both points
            ' measured in MainCan coordinates.
            currentPosition = e.GetPosition(MainCan)
            ' panLeft is the pan offset of MainCan, kept between −700 and 0, so the graph only
            ' slides left of its start.
            panLeft = panLeft + currentPosition.X - mousePosition.X
            If panLeft > 0 Then panLeft = 0
            If panLeft < -700 Then panLeft = -700
            Canvas.SetLeft(MainCan, panLeft)
            e.Handled = True
        End If
    End Sub
    '*********************************************************************************************************
    Private Sub can4_MouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles can4.MouseRightButtonDown
        ' The graph always opens at Range 20, the span scaleX is defined for.
        Range = 20
        DrawLargeCurve()
        LargeCurveCanvas.Visibility = System.Windows.Visibility.Visible
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub can4_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles can4.MouseUp
        ' Releasing capture ends the pan; later moves are ignored because isPanning is False.
        can4.ReleaseMouseCapture()
        isPanning = False
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Rebuilds the enlarged graph from scratch: frame, close button, range combo box, axes with
    ''' ticks and labels for the electrode type, cursor readouts, each stored segment scaled into
    ''' pixels for the current Range, and a centred title. It converts the shared Line objects in
    ''' place. Each call must therefore be paired with the reverse conversion in
    ''' cmb2_selectionChanged or btnClose_MouseDown before the stored data is read or drawn again.
    ''' </summary>
    Private Sub DrawLargeCurve()
        ' Keeps child 0 and removes the rest, including the Line objects inserted by the last
        ' draw. A WPF element can have only one visual parent, so they must be detached before
        ' being inserted again below.
        LargeCurveCanvas.Children.RemoveRange(1, LargeCurveCanvas.Children.Count - 1)
        With LargeCurveCanvas
            .Width = 500

            ' Both branches give a height of 350, which the back conversions in
            ' cmb2_selectionChanged and btnClose_MouseDown rely on; only the width differs, 500 or
            ' 600.
            If System.Windows.SystemParameters.PrimaryScreenHeight > 800.0 Then
                .Height = 350
            Else
                .Width = 600
                .Height = 350
            End If

            .Margin = New Thickness(2, 0, 0, 0)
        End With

        '******************************************************************************************************

        Dim bor As New Border

        With bor
            ' The border is 4 px larger than the canvas and placed at (-2, -2), so it frames the
            ' canvas evenly on all sides.
            .Height = LargeCurveCanvas.Height + 4
            .Width = LargeCurveCanvas.Width + 4
            .BorderBrush = Brushes.Red
            .BorderThickness = New Thickness(5)
            .CornerRadius = New CornerRadius(2)

        End With

        Canvas.SetLeft(bor, -2)
        Canvas.SetTop(bor, -2)
        LargeCurveCanvas.Children.Add(bor)

        Panel.SetZIndex(bor1, 5)
        '******************************************************************************************************
        LargeCurveCanvas.Background = Brushes.Bisque
        '*******************************************************************************************************   
        Dim btnClose As New TextBlock
        ' Both foreground assignments run; the later white one is the one shown, giving a white X
        ' on red.
        With btnClose
            .Background = Brushes.Red
            .Width = 20
            .Text = "X"
            .TextAlignment = TextAlignment.Center
            .FontSize = 12
            .Foreground = Brushes.Red
            .FontWeight = FontWeights.Bold
            .Padding = New Thickness(0)

            .Foreground = New SolidColorBrush(Colors.White)
            .ToolTip = CStr(FindResource("pH35"))

        End With
        ' Placed 22 px from the right edge and 3 px from the top, so it follows the width chosen
        ' above.
        Canvas.SetLeft(btnClose, LargeCurveCanvas.Width - 22)
        Canvas.SetTop(btnClose, 3)

        LargeCurveCanvas.Children.Add(btnClose)

        Dim label1 As New Label

        label1.Content = CStr(FindResource("pH17"))
        label1.FontSize = 12
        Canvas.SetLeft(label1, LargeCurveCanvas.Width - 190)
        Canvas.SetTop(label1, LargeCurveCanvas.Height - 30)

        LargeCurveCanvas.Children.Add(label1)

        ' The item order must match the index-to-Range mapping in cmb2_selectionChanged.
        Dim list As New List(Of String)()
        list.Add("1 mL")
        list.Add("2 mL")
        list.Add("5 mL")
        list.Add("10 mL")
        list.Add("20 mL")
        list.Add("40 mL")

        Dim cmb As New ComboBox
        With cmb
            .ItemsSource = list
            .Width = 70
            .Height = 16
            .Padding = New Thickness(5, 0, 0, 2)
        End With
        Canvas.SetLeft(cmb, LargeCurveCanvas.Width - 148)
        Canvas.SetTop(cmb, LargeCurveCanvas.Height - 25)
        LargeCurveCanvas.Children.Add(cmb)
        ' SelectedIndex is set before the handler is attached, so showing the current Range does
        ' not fire cmb2_selectionChanged and start a second redraw. A Range of 5 selects index 2;
        ' a value not in the list leaves nothing selected.
        Select Case Range
            Case 1
                cmb.SelectedIndex = 0
            Case 2
                cmb.SelectedIndex = 1
            Case 5
                cmb.SelectedIndex = 2
            Case 10
                cmb.SelectedIndex = 3
            Case 20
                cmb.SelectedIndex = 4
            Case 40
                cmb.SelectedIndex = 5
        End Select

        AddHandler cmb.SelectionChanged, AddressOf cmb2_selectionChanged

        AddHandler btnClose.MouseDown, AddressOf btnClose_MouseDown

        '**********************************************************************************************
        Dim path As New Path()
        With path
            .Stroke = Brushes.Blue
            .StrokeThickness = 2
        End With

        '**********************************************************************************************

        Dim axes As New GeometryGroup
        ' The x axis runs along y = Height - 50 from x = 70 to Width - 20; the y axis stands at x
        ' = 71 from y = 70 down to it. On a 500 by 350 canvas that is y = 300, with x from 70 to
        ' 480.
        Dim l As New LineGeometry
        l.StartPoint = New Point(70, LargeCurveCanvas.Height - 50)
        l.EndPoint = New Point(LargeCurveCanvas.Width - 20, LargeCurveCanvas.Height - 50)

        axes.Children.Add(l)

        Dim l1 As New LineGeometry
        l1.StartPoint = New Point(71, 70)
        l1.EndPoint = New Point(71, LargeCurveCanvas.Height - 50)
        axes.Children.Add(l1)

        ' Ticks sit at 0, 1/4, 1/2 and 3/4 of the 410 px span at width 500: x = 71, 173.5, 276 and
        ' 378.5. They are labelled 0, 5, 10 and 15 when Range is 20, and the last quarter carries
        ' the titrant label instead of a tick.
        For i As Short = 1 To 4
            Dim l2 As New LineGeometry
            l2.StartPoint = New Point(71 + (LargeCurveCanvas.Width - 20 - 70) * (i - 1) / 4, LargeCurveCanvas.Height - 50)
            l2.EndPoint = New Point(71 + (LargeCurveCanvas.Width - 20 - 70) * (i - 1) / 4, LargeCurveCanvas.Height - 54)

            Dim label As New Label
            label.Content = Convert.ToString(Range * (i - 1) / 4)

            Canvas.SetLeft(label, 70 + (LargeCurveCanvas.Width - 20 - 70) * (i - 1) / 4 - 10)
            Canvas.SetTop(label, LargeCurveCanvas.Height - 55)
            LargeCurveCanvas.Children.Add(label)

            axes.Children.Add(l2)
        Next

        Dim lbl As New Label
        lbl.Content = CStr(FindResource("pH18")) + " " + TitrantMolarity + CStr(FindResource("pH19")) + " " + TitrantType
        lbl.FontWeight = FontWeights.DemiBold
        lbl.FontSize = 12

        ' Left = 70 + (Width - 80) - 100 = Width - 110, which is 390 at width 500.
        Canvas.SetLeft(lbl, 70 + (LargeCurveCanvas.Width - 80) * 4 / 4 - 100)
        Canvas.SetTop(lbl, LargeCurveCanvas.Height - 55)
        LargeCurveCanvas.Children.Add(lbl)

        Select Case electrodeType

            Case 0

                ' pH axis: tick i sits at (Height - 120) * i / 7 + 70 and stands for pH 14 - 2i.
                ' With height 350, i = 7 is y = 300 (pH 0) and i = 1 is y ≈ 102.9 (pH 12).
                For i As Short = 7 To 1 Step -1
                    Dim l3 As New LineGeometry
                    l3.StartPoint = New Point(71, (LargeCurveCanvas.Height - 120) * i / 7 + 70)
                    l3.EndPoint = New Point(75, (LargeCurveCanvas.Height - 120) * i / 7 + 70)
                    axes.Children.Add(l3)
                Next
                ' The labels 12 - (i - 1) * 2 equal 14 - 2i, matching the ticks above. Using a top
                ' offset of 55 instead of 70 lifts each label 15 px so it centres on its tick.
                For i As Short = 6 To 1 Step -1
                    Dim label As New Label
                    label.Content = Convert.ToString(12 - (i - 1) * 2)
                    Canvas.SetLeft(label, 48)
                    Canvas.SetTop(label, (LargeCurveCanvas.Height - 120) * (i) / 7 + 55)
                    LargeCurveCanvas.Children.Add(label)
                Next
                Dim textpH As New Label
                textpH.Content = FindResource("pHCH7")
                textpH.FontSize = 12
                textpH.FontWeight = FontWeights.DemiBold
                Canvas.SetLeft(textpH, 20)
                Canvas.SetTop(textpH, 200)
                Dim rottextpH As New RotateTransform()
                rottextpH.Angle = 270
                textpH.RenderTransform = rottextpH
                LargeCurveCanvas.Children.Add(textpH)
                ' 230 / 14 ≈ 16.43 px per pH unit at height 350, so pH 14 lands at y = 70, the top
                ' of the y axis.
                scaleY = (LargeCurveCanvas.Height - 120) / 14

            Case 1

                ' Volt axis with ten intervals: tick i stands for 2 - 0.2i V. The labels 1.8 down
                ' to 0.2 cover i = 1..9, leaving 0 V at the origin unlabelled.
                For i As Short = 10 To 1 Step -1
                    Dim l3 As New LineGeometry
                    l3.StartPoint = New Point(71, (LargeCurveCanvas.Height - 120) * i / 10 + 70)
                    l3.EndPoint = New Point(81, (LargeCurveCanvas.Height - 120) * i / 10 + 70)
                    axes.Children.Add(l3)
                Next

                For i As Int16 = 9 To 1 Step -1
                    Dim label As New Label
                    label.Content = Convert.ToString(1.8 - (i - 1) * 0.2)
                    Canvas.SetLeft(label, 40)
                    Canvas.SetTop(label, (LargeCurveCanvas.Height - 120) * (i) / 10 + 55)
                    LargeCurveCanvas.Children.Add(label)
                Next

                Dim textV As New Label
                textV.Content = FindResource("pH20")
                textV.FontSize = 16
                textV.FontWeight = FontWeights.Bold
                Canvas.SetLeft(textV, 20)
                Canvas.SetTop(textV, (LargeCurveCanvas.Height - 120) * 6 / 10 + 30)

                LargeCurveCanvas.Children.Add(textV)
                ' 115 px per volt at height 350, so 2 V reaches y = 70. For an electrode type
                ' other than 0 or 1, no y ticks are drawn and scaleY keeps its previous value.
                scaleY = (LargeCurveCanvas.Height - 120) / 2

        End Select


        path.Data = axes
        LargeCurveCanvas.Children.Add(path)
        '**********************************************************************************************************

        Canvas.SetLeft(tx1, 20)
        ' tx1 and tx2 were removed with the other children at the start, so adding them again does
        ' not give them a second parent.
        Canvas.SetLeft(tx2, 100)
        Canvas.SetTop(tx1, 10)
        Canvas.SetTop(tx2, 10)

        LargeCurveCanvas.Children.Add(tx1)
        LargeCurveCanvas.Children.Add(tx2)
        ' 410 / 20 = 20.5 px per mL at width 500. The segment and cursor formulas multiply this by
        ' 20 / Range to stretch it for smaller ranges.
        scaleX = (LargeCurveCanvas.Width - 90) / 20
        ' Assigns references: cLines(i) becomes the same object as lines(i), so the pixel
        ' conversion below also rewrites the data TitCalc stored. Only indices 0..LCounter are
        ' touched; with LCounter at -1 the loop does nothing.
        For i As Short = 0 To LCounter
            cLines(i) = lines(i)
        Next


        ' Data to pixels: X = 70 + mL * scaleX * 20 / Range and Y = Height - reading * scaleY -
        ' 50. At Range 10, 5 mL and pH 7 on a 500 by 350 canvas, X = 70 + 5 * 20.5 * 2 = 275 and Y
        ' = 350 - 115 - 50 = 185. Inserting at index 1 keeps child 0 first and draws the curve
        ' under the axes, labels and frame.
        For i As Short = 0 To LCounter

            Dim cl As Line = cLines(i)
            cl.X1 = 70 + cl.X1 * scaleX * 20 / Range
            cl.Y1 = LargeCurveCanvas.Height - cl.Y1 * scaleY - 50
            cl.X2 = 70 + cl.X2 * scaleX * 20 / Range
            cl.Y2 = LargeCurveCanvas.Height - cl.Y2 * scaleY - 50
            cl.StrokeThickness = 1
            LargeCurveCanvas.Children.Insert(1, cl)


        Next
        Panel.SetZIndex(LargeCurveCanvas, 12)
        Dim tt As New TextBlock
        With tt
            Select Case electrodeType
                Case 0
                    ' The pH electrode title shows the volume, the molarity with three decimals
                    ' and the component; the metal electrode title shows both components.
                    .Text = String.Format(CultureInfo.CurrentCulture, CStr(FindResource("pH21")) + " {0:F2}" + CStr(FindResource("pH22")) + " {1:F3}" + CStr(FindResource("pH19")) + " {2} ", SolutionVolume, Convert.ToDouble(molarity1), component1)
                Case 1
                    .Text = CStr(FindResource("pH21")) + molarity1 + CStr(FindResource("pH23")) + component1 + " " + CStr(FindResource("pH24")) + molarity2 + CStr(FindResource("pH23")) + " " + component2


                    Canvas.SetLeft(tt, 200)

            End Select


            .FontSize = 18
            .Foreground = Brushes.Red
            Canvas.SetTop(tt, 35)

        End With

        LargeCurveCanvas.Children.Add(tt)
        Panel.SetZIndex(tt, 12)
        ' Measures the title in Verdana at 18 points to centre it: left = (Width - text width) /
        ' 2. This replaces the left of 200 set for the metal electrode.
        Dim tb1 As New Windows.Media.FormattedText(tt.Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Windows.Media.Typeface("Verdana"), 18, Windows.Media.Brushes.Black)

        Canvas.SetLeft(tt, (LargeCurveCanvas.Width - tb1.Width) / 2)
        ' Raises the whole meter above its siblings while the graph is open; btnClose_MouseDown
        ' returns it to 4.
        Panel.SetZIndex(Me, 12)

    End Sub

    ''' <summary>
    ''' Switches the large graph to another mL range. It turns the shared Line objects back into
    ''' data units with the old scale, then redraws, which converts them again with the new one.
    ''' </summary>
    Public Sub cmb2_selectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim combo As ComboBox = DirectCast(sender, ComboBox)
        ' oldRange keeps the old Range. The lines are in pixels for that scale and must be converted
        ' back with it before the redraw.
        Dim oldRange As Double = Range
        ' An index of -1 (nothing selected) matches no case, so Range, and with it the redraw
        ' scale, stays as it was.
        Select Case combo.SelectedIndex
            Case 0
                Range = 1
            Case 1
                Range = 2
            Case 2
                Range = 5
            Case 3
                Range = 10
            Case 4
                Range = 20
            Case 5
                Range = 40
        End Select
        LargeCurveCanvas.Children.RemoveRange(1, LargeCurveCanvas.Children.Count - 1)

        ' Inverse of the draw formula: X = 275 drawn at Range 10 gives (275 - 70) * 10 / 20 / 20.5
        ' = 5 mL, and Y = 185 gives (350 - 185 - 50) / 16.43 ≈ 7.
        For i As Int16 = 0 To LCounter
            Dim l As Line = cLines(i)
            l.X1 = (l.X1 - 70) * oldRange / 20 / scaleX
            l.Y1 = (LargeCurveCanvas.Height - l.Y1 - 50) / scaleY
            l.X2 = (l.X2 - 70) * oldRange / 20 / scaleX
            l.Y2 = (LargeCurveCanvas.Height - l.Y2 - 50) / scaleY
        Next

        DrawLargeCurve()


    End Sub
    '*********************************************************************************************************

    Private Sub LargeCurveCanvas_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles LargeCurveCanvas.MouseMove


        ' Maps the pointer's x back to mL by inverting the draw formula: x = 275 at Range 10 reads
        ' (205 / 20.5) * 10 / 20 = 5.000 mL.
        tx1.Content = String.Format(CultureInfo.CurrentCulture, " mL {0:F3} ", (e.GetPosition(LargeCurveCanvas).X - 70) / scaleX * Range / 20)


        ' Maps the pointer's y into the unit of the y axis that was drawn, since scaleY was set
        ' for it: pH on the pH axis, volts on the volt axis.
        tx2.Content = String.Format(CultureInfo.CurrentCulture, " pH {0:F3} ", (((LargeCurveCanvas.Height - 50) - e.GetPosition(LargeCurveCanvas).Y) / scaleY).ToString("0.000"))

    End Sub

    ''' <summary>
    ''' Closes the large graph. The shared Line objects are first converted back to mL and readings
    ''' with the current Range, so lines again holds data for TitCalc to extend and the next
    ''' DrawLargeCurve scales from data rather than from pixels. The canvas is only hidden; the next
    ''' DrawLargeCurve removes its children.
    ''' </summary>
    Private Sub btnClose_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        For i As Int16 = 0 To LCounter
            Dim l As Line = cLines(i)
            l.X1 = (l.X1 - 70) * Range / 20 / scaleX
            l.Y1 = (LargeCurveCanvas.Height - l.Y1 - 50) / scaleY
            l.X2 = (l.X2 - 70) * Range / 20 / scaleX
            l.Y2 = (LargeCurveCanvas.Height - l.Y2 - 50) / scaleY
        Next
        LargeCurveCanvas.Visibility = System.Windows.Visibility.Hidden
        ' Returns the meter to the z order it has outside the graph and help views.
        Panel.SetZIndex(Me, 4)
    End Sub


    ''' <summary>
    ''' During calibration the calibration help opens even when the meter is locked; otherwise the
    ''' schematic help opens only when the meter is not locked. Setting locked runs its setter,
    ''' which disables the calibration and wash buttons.
    ''' </summary>
    Private Sub pHMeter_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick

        If IsCalibrating Then
            CalibHelp.IsOpen = True
            Panel.SetZIndex(sender, 12)
            Panel.SetZIndex(CalibHelp, 12)
            locked = True
        Else
            If locked Then
            Else
                schematicHelpCanvas.IsOpen = True
                Panel.SetZIndex(Me, 12)
                Panel.SetZIndex(schematicHelpCanvas, 12)
                locked = True

            End If

        End If

    End Sub

    Private Sub pHMeter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown

        ' A locked meter cannot be dragged; the empty branch does nothing.
        If locked Then
        Else
            isDragging = True
            ' Grab offset inside the meter; pHMeter_MouseMove subtracts it from the pointer
            ' position in M.
            mousePosition = e.GetPosition(DirectCast(sender, pHMeter1))

            ' Vertical drag starts from the control standing on TableTop, horizontal from where
            ' it stands.
            If Not Double.IsNaN(Canvas.GetLeft(Me)) Then xx = Canvas.GetLeft(Me)
            yy = TableTop - Me.Height
            ' Capture keeps move and up events arriving while the pointer is off the meter.
            CaptureMouse()
        End If

    End Sub

    Private Sub pHMeter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        ' Is compares object references, not string contents. While it matches, the position does
        ' not change even though isDragging may be set.
        If Not Me.Tag Is "Washing" Then
            If isDragging Then
                Panel.SetZIndex(Me, 10)
                ' Pointer position relative to M.
                currentPosition = e.GetPosition(M)

                xx = xx + currentPosition.X - mousePosition.X
                yy = yy + currentPosition.Y - mousePosition.Y
                ' Only xx is clamped, to 0..1700; yy is left free.
                If xx > 1700 Then
                    xx = 1700
                End If
                If xx < 0 Then
                    xx = 0
                End If

                ' Left and Top are written only for an axis whose offset is not zero, so a purely
                ' horizontal move leaves Top where it was.
                If currentPosition.X - mousePosition.X <> 0 Then
                    Canvas.SetLeft(DirectCast(sender, pHMeter1), xx)
                End If

                If currentPosition.Y - mousePosition.Y <> 0 Then

                    Canvas.SetTop(DirectCast(sender, pHMeter1), yy)
                End If

            End If
        End If


    End Sub
    ''' <summary>
    ''' Capture is released on every mouse up, but the z index drops back to 4 only when a drag was
    ''' in progress.
    ''' </summary>
    Private Sub pHMeter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp

        ReleaseMouseCapture()
        If isDragging Then
            Panel.SetZIndex(DirectCast(sender, pHMeter1), 4)
        End If
        isDragging = False
    End Sub

    ''' <summary>
    ''' Stores the electrode type and updates electrode visibility and buttons;
    ''' electrodeList_SelectionChanged does similar work inline, without the prompt.
    ''' </summary>
    Public Sub SetElectrode(ByVal selIndex As Short)

        electrodeType = selIndex
        SelectElectrode()

    End Sub
    '*********************************************************************************************************
    Public Shared FullNameProperty As DependencyProperty = DependencyProperty.Register("FullName", GetType(String), GetType(pHMeter1))

    Public Property FullName() As String

        Get
            Return CStr(GetValue(FullNameProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(FullNameProperty, value)
        End Set

    End Property

    Public Shared beakerLocationProperty As DependencyProperty = DependencyProperty.Register("BeakerLocation", GetType(Point), GetType(pHMeter1))

    ''' <summary>
    ''' Falls back to a default Point (0, 0) when GetValue returns Nothing.
    ''' </summary>
    Public Property beakerLocation() As Point

        Get
            Dim v As Object = Me.GetValue(beakerLocationProperty)
            Dim defaultV As New Point
            If v Is Nothing Then
                Return defaultV

            Else
                Return DirectCast(v, Point)

            End If



        End Get
        Set(ByVal value As Point)
            Me.SetValue(beakerLocationProperty, value)
        End Set
    End Property


    Public Shared TitrantTypeProperty As DependencyProperty = DependencyProperty.Register("TitrantType", GetType(String), GetType(pHMeter1))

    Public Property TitrantType() As String
        Get
            Return CStr(GetValue(TitrantTypeProperty))

        End Get
        Set(ByVal value As String)
            Me.SetValue(TitrantTypeProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' True from HandleDown_Completed until HandleUp_Completed. EnterButton_Click reads it to raise
    ''' the electrode first.
    ''' </summary>
    Public Shared electrodeDownProperty As DependencyProperty = DependencyProperty.Register("electrodeDown", GetType(Boolean), GetType(pHMeter1))

    Public Property electrodeDown() As Boolean

        Get
            Return CBool(GetValue(electrodeDownProperty))

        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(electrodeDownProperty, value)

        End Set
    End Property
    Public Shared IsCalibratingProperty As DependencyProperty = DependencyProperty.Register("IsCalibrating", GetType(Boolean), GetType(pHMeter1))

    ''' <summary>
    ''' Setting it True hides RemoveButton. Setting it False does not show the button again; the
    ''' locked setter does that when unlocking outside calibration.
    ''' </summary>
    Public Property IsCalibrating() As Boolean

        Get
            Return CBool(GetValue(IsCalibratingProperty))
        End Get
        Set(ByVal value As Boolean)

            Me.SetValue(IsCalibratingProperty, value)
            If value Then
                RemoveButton.Visibility = System.Windows.Visibility.Hidden
            End If

        End Set

    End Property

    Public Shared component1Property As DependencyProperty = DependencyProperty.Register("Component1", GetType(String), GetType(pHMeter1))

    Public Property component1() As String

        Get
            Return CStr(GetValue(component1Property))
        End Get
        Set(ByVal value As String)

            Me.SetValue(component1Property, value)


        End Set

    End Property
    Public Shared component2Property As DependencyProperty = DependencyProperty.Register("Component2", GetType(String), GetType(pHMeter1))

    Public Property component2() As String

        Get
            Return CStr(GetValue(component2Property))
        End Get
        Set(ByVal value As String)

            Me.SetValue(component2Property, value)


        End Set

    End Property
    Public Shared molarity1Property As DependencyProperty = DependencyProperty.Register("Molarity1", GetType(String), GetType(pHMeter1))

    Public Property molarity1() As String

        Get
            Return CStr(GetValue(molarity1Property))
        End Get
        Set(ByVal value As String)

            Me.SetValue(molarity1Property, value)


        End Set

    End Property
    Public Shared molarity2Property As DependencyProperty = DependencyProperty.Register("Molarity2", GetType(String), GetType(pHMeter1))

    Public Property molarity2() As String

        Get
            Return CStr(GetValue(molarity2Property))
        End Get
        Set(ByVal value As String)

            Me.SetValue(molarity2Property, value)


        End Set

    End Property
    Public Shared MeterReadingProperty As DependencyProperty = DependencyProperty.Register("MeterReading", GetType(String), GetType(pHMeter1))

    ''' <summary>
    ''' Reading held as text. TitCalc takes the starting pH from it when a run begins and writes
    ''' each new pH back; HandleDown_Completed shows it.
    ''' </summary>
    Public Property MeterReading() As String

        Get
            Return CStr(GetValue(MeterReadingProperty))
        End Get
        Set(ByVal value As String)

            Me.SetValue(MeterReadingProperty, value)


        End Set

    End Property

    ''' <summary>
    ''' Drives most button states. pHMeter_MouseDown, met_MouseDown and the double-click handler
    ''' read it before acting, and every help close handler clears it.
    ''' </summary>
    Public Shared lockedProperty As DependencyProperty = _
     DependencyProperty.Register("locked", GetType(Boolean), _
       GetType(pHMeter1))

    Public Property locked() As Boolean
        Get
            Return CBool(GetValue(lockedProperty))
        End Get
        Set(ByVal value As Boolean)
            ' These side effects run only when code assigns the CLR property; a binding or a
            ' direct SetValue call changes the value without them.
            SetValue(lockedProperty, value)
            If value = True Then

                CalButton.IsEnabled = False
                WashButton.IsEnabled = False
                ' Clearing reaction makes the next TitCalc step print a reaction again instead of
                ' keeping the old text.
                reaction = ""
                If IsCalibrating = False Then
                    UpDownButton.Visibility = System.Windows.Visibility.Visible
                End If
                RemoveButton.Visibility = System.Windows.Visibility.Hidden

            Else
                ' Unlocking during calibration leaves the calibration and wash buttons and
                ' RemoveButton as they are.
                If IsCalibrating = False Then
                    CalButton.IsEnabled = True
                    WashButton.IsEnabled = True
                    RemoveButton.Visibility = System.Windows.Visibility.Visible
                End If


                UpDownButton.Visibility = System.Windows.Visibility.Hidden

            End If

        End Set
    End Property


    Public Shared titratorLockedProperty As DependencyProperty = DependencyProperty.Register("titratorLocked", GetType(Boolean), GetType(pHMeter1))

    ''' <summary>
    ''' Setting it False clears reaction and shows UpDownButton, and prints the sample line once
    ''' PrintText has recorded a font size. Setting it True has no side effect here.
    ''' </summary>
    Public Property titratorLocked() As Boolean

        Get

            Return CBool(GetValue(titratorLockedProperty))

        End Get
        Set(ByVal value As Boolean)
            SetValue(titratorLockedProperty, value)
            If value = False Then
                reaction = ""
                If fs <> 0 Then
                    ' With molarity1 "0.08" and component1 "HCl" this gives "- 0.080 M HCl". The
                    ' leading "- " is what PrintText splits on to find each component.
                    Dim tx As String = String.Format(CultureInfo.CurrentCulture, "- {0:F3} M {1}", Convert.ToDouble(molarity1), component1)
                    PrintText(tx)
                    ' The second call replaces what the first one displayed, now with both
                    ' component lines.
                    If component2 <> "" Then
                        PrintText(tx + vbNewLine + String.Format(CultureInfo.CurrentCulture, "- {0:F3} M {1} ", Convert.ToDouble(molarity2), component2))
                    End If
                End If

                UpDownButton.Visibility = System.Windows.Visibility.Visible
            End If
        End Set

    End Property
    Public Shared ElectrodeTypeProperty As DependencyProperty = _
    DependencyProperty.Register("ElectrodeType", GetType(Integer), _
      GetType(pHMeter1))

    ''' <summary>
    ''' 0 selects the pH electrode, 1 the metal electrode and 2 the bimetal electrode, as read by
    ''' SelectElectrode, PrintpH and DrawLargeCurve.
    ''' </summary>
    Public Property electrodeType() As Integer
        Get
            Return CInt(GetValue(ElectrodeTypeProperty))
        End Get
        Set(ByVal value As Integer)

            SetValue(ElectrodeTypeProperty, value)

        End Set
    End Property

    Public Shared TableTopProperty As DependencyProperty = DependencyProperty.Register("TableTop", GetType(Double), GetType(pHMeter1))

    ''' <summary>
    ''' Y of the surface the meter stands on; a drag starts from Top = TableTop - Height.
    ''' </summary>
    Public Property TableTop() As Double

        Get
            Return CDbl(GetValue(TableTopProperty))
        End Get
        Set(ByVal value As Double)

            Me.SetValue(TableTopProperty, value)


        End Set

    End Property
    Public Shared hProperty As DependencyProperty = DependencyProperty.Register("h", GetType(Double), GetType(pHMeter1))

    ''' <summary>
    ''' Makes the control an h by h square and rebuilds the wire animations and segment pools
    ''' through UserControl1_Loaded.
    ''' </summary>
    Public Property h() As Double

        Get
            Return CDbl(GetValue(hProperty))
        End Get
        Set(ByVal value As Double)

            Me.SetValue(hProperty, value)
            Me.Height = h
            Me.Width = h
            UserControl1_Loaded(Me, Nothing)

        End Set

    End Property
    Public Shared ReadOnly ExcepProperty As DependencyProperty = DependencyProperty.Register("Error", GetType(String), GetType(pHMeter1))

    ''' <summary>
    ''' Calibration verdict. Calibration writes "No error", "Finished" or "Error in Calibration",
    ''' and EnterButton_Click acts on it.
    ''' </summary>
    Public Property Excep() As String

        Get
            Return CStr(GetValue(ExcepProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(ExcepProperty, value)
        End Set

    End Property

    Public Shared IsTitratingProperty As DependencyProperty = _
    DependencyProperty.Register("IsTitrating ", GetType(Boolean), _
       GetType(pHMeter1))

    ''' <summary>
    ''' True starts a run's plotting; False ends it and clears the small graph. DrawCurve and
    ''' OxDrawCurve also set it False when the segment pool is full.
    ''' </summary>
    Public Property IsTitrating() As Boolean
        Get
            Return CBool(GetValue(IsTitratingProperty))
        End Get
        Set(ByVal value As Boolean)

            SetValue(IsTitratingProperty, value)

            If value = True Then
                ' -1 so that TitCalc's first write, lines(LCounter + 1), lands at index 0 and
                ' DrawCurve then raises LCounter to 0.
                LCounter = -1

                bor1.Visibility = System.Windows.Visibility.Visible
                Canvas.SetLeft(MainCan, 0)
                UpDownButton.Visibility = System.Windows.Visibility.Hidden

            Else
                ' PrevpH = 0 makes the next TitCalc start a new run: it rereads the start pH, the
                ' amount and the constants.
                PrevpH = 0

                bor1.Visibility = System.Windows.Visibility.Hidden


                ' Removes every child but the last. DrawCurve and OxDrawCurve insert at index 0,
                ' so the child kept is the one that has been in the collection longest.
                MainCan.Children.RemoveRange(0, MainCan.Children.Count - 1)

            End If
        End Set
    End Property

    Public Shared SolutionVolumeProperty As DependencyProperty = _
    DependencyProperty.Register("SolutionVolume", GetType(String), _
       GetType(pHMeter1))

    ''' <summary>
    ''' Current sample volume in mL, held as text. TitCalc adds each titrant increment to it, so it
    ''' includes the titrant added so far.
    ''' </summary>
    Public Property SolutionVolume() As String

        Get
            Return CStr(GetValue(SolutionVolumeProperty))
        End Get
        Set(ByVal value As String)
            SetValue(SolutionVolumeProperty, value)
        End Set
    End Property
    Public Shared TitrantVolumeProperty As DependencyProperty = DependencyProperty.Register("TitrantVolume", GetType(Double), GetType(pHMeter1))


    ''' <summary>
    ''' Total titrant added, in mL. Each assignment runs one TitCalc step after SetValue, because
    ''' TitCalc reads the new value.
    ''' </summary>
    Public Property TitrantVolume() As Double

        Get
            Return CDbl(GetValue(TitrantVolumeProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(TitrantVolumeProperty, value)
            TitCalc()

        End Set
    End Property

    Public Shared scaleProperty As DependencyProperty = DependencyProperty.Register("Scale", GetType(Double), GetType(pHMeter1))


    ''' <summary>
    ''' Sizes the control to 150 by 100 times the factor (300 by 200 for a scale of 2) and rebuilds
    ''' through UserControl1_Loaded.
    ''' </summary>
    Public Property scale() As Double

        Get
            Return CDbl(GetValue(scaleProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(scaleProperty, value)
            Me.Width = 150 * scale
            Me.Height = 100 * scale
            UserControl1_Loaded(pHMeter, Nothing)


        End Set
    End Property
    Public Shared ExcessVolumeProperty As DependencyProperty = _
    DependencyProperty.Register("ExcessVolume", GetType(String), _
      GetType(pHMeter1))

    ''' <summary>
    ''' Signed running volume: KOH and NH3 add each increment and HCl subtracts it. TitCalc compares
    ''' it with the equivalence volumes, multiples of mmol / TitrantMolarity, to pick the reaction
    ''' text.
    ''' </summary>
    Public Property ExcessVolume() As String

        Get
            Return CStr(GetValue(ExcessVolumeProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ExcessVolumeProperty, value)
        End Set
    End Property


    Public Shared ComponentTypeProperty As DependencyProperty = _
    DependencyProperty.Register("ComponentType", GetType(String), _
      GetType(pHMeter1))
    ''' <summary>
    ''' The Valance entry read from AcidBase.xml: A1, A2, A3 or B1. It chooses which constants are
    ''' read and which reaction texts apply; PrintpH treats "redox" separately.
    ''' </summary>
    Public Property ComponentType() As String

        Get

            Return CStr(GetValue(ComponentTypeProperty))
        End Get

        Set(ByVal value As String)

            SetValue(ComponentTypeProperty, value)
        End Set

    End Property

    Public Shared TitrantMolarityProperty As DependencyProperty = _
   DependencyProperty.Register("(TitrantMolarity", GetType(String), _
     GetType(pHMeter1))
    Public Property TitrantMolarity() As String
        Get
            Return CStr(GetValue(TitrantMolarityProperty))
        End Get

        Set(ByVal value As String)
            SetValue(TitrantMolarityProperty, value)
        End Set

    End Property

    Public Shared ComponentBaseProperty As DependencyProperty = _
     DependencyProperty.Register("ComponentBase", GetType(String), _
       GetType(pHMeter1))
    ''' <summary>
    ''' BaseName entry from AcidBase.xml; the reaction texts build salt formulas from it.
    ''' </summary>
    Public Property ComponentBase() As String
        Get

            Return CStr(GetValue(ComponentBaseProperty))
        End Get

        Set(ByVal value As String)
            SetValue(ComponentBaseProperty, value)
        End Set
    End Property
    '*********************************************************************************************************
    Public Sub PrintpH(ByVal pH As String)
        ' Shows a reading on displaypH for the current electrode: pH for the pH electrode, volts
        ' on the metal electrode for redox samples. Any other electrode type matches no case, so
        ' the display gets an empty string.
        Dim pHtx As String = ""
        Select Case electrodeType
            Case 0
                ' A redox sample leaves the pH electrode's display unchanged.
                If ComponentType = "redox" Then
                    pH = ""
                    Exit Sub
                End If
                ' "" and "-" show a placeholder built with the culture's currency decimal
                ' separator; HandleUp_Completed passes "-".
                If pH = "" Or pH = "-" Then
                    pHtx = String.Format(CultureInfo.CurrentCulture, " pH {0:F3} ", " -" + CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator + "- - -")
                Else
                    pHtx = String.Format(CultureInfo.CurrentCulture, " pH {0:F3} ", Convert.ToDouble(pH))

                End If



                Exit Select

            Case 1
                ' For any sample that is not redox, the metal electrode shows only the
                ' placeholder.
                If ComponentType <> "redox" Then
                    pHtx = String.Format(CultureInfo.CurrentCulture, " V {0:F3} ", " -" + CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator + "- - -")
                    displaypH.Text = pHtx
                    Return
                Else
                    If pH = "" Or pH = "-" Then
                        ' The redox placeholder uses a fixed dot rather than the culture's
                        ' separator.
                        pHtx = String.Format(CultureInfo.CurrentCulture, " V {0:F3} ", " -.- - -")
                    Else
                        pHtx = String.Format(CultureInfo.CurrentCulture, " V {0:F3} ", Convert.ToDouble(pH))

                    End If

                End If


        End Select

        displaypH.Text = pHtx

    End Sub

    ''' <summary>
    ''' One titration step for acid-base samples. The first step of a run (PrevpH = 0) records the
    ''' start pH and sample amount, picks the titrant constants and reads the sample's constants
    ''' from AcidBase.xml. Every step then updates the volumes, searches the pH for the new
    ''' TitrantVolume, stores and draws a segment, and logs the pair; when a new reaction is due it
    ''' prints one. Fe(II) samples go to OxTit instead.
    ''' </summary>
    Private Sub TitCalc()
        Dim Kw As Double = 1.0E-14
        ' pKw = 14, so in the HCl frame H2 = 10^(pH - 14).
        Dim pKw As Double = -Math.Log10(Kw)
        Dim pH As Double
        Dim volume As Double


        ' The redox path uses none of the acid-base state below.
        If component1 = "Fe(II)" Then
            OxTit()
            Exit Sub
        End If


        '*****************************************************************************

        If PrevpH = 0 Then
            ' Start of a run: SolutionVolume and MeterReading must parse as numbers here, and
            ' MeterReading must already hold the starting pH.
            initVolume = CDbl(SolutionVolume)
            Dim startpH As Double = CDbl(MeterReading)

            PrevpH = startpH
            ' The first stored segment starts at 0 mL and the starting pH.
            pt.X = 0
            pt.Y = startpH
            startVol = 0
            ' Taken before the first volume update, so it uses the original sample volume.
            mmol = Convert.ToDouble(molarity1) * CDbl(SolutionVolume)

            ' Only these three titrants set topH, stp and titrantKa. titrantKa is 1e-14/1.3e5 ≈
            ' 7.7e-20 for HCl, 1e-14/1e4 = 1e-18 for KOH, and 1e-14/1.78e-5 ≈ 5.6e-10 for NH3.
            Select Case TitrantType

                ' Step -1 with topH 0 makes the pH search walk downward for the acid titrant.
                Case "HCl"
                    topH = 0
                    stp = -1
                    titrantKa = Kw / (13 * 10 ^ 4)

                Case "KOH"
                    topH = 14
                    stp = 1
                    titrantKa = Kw / 10 ^ 4

                Case "NH3"
                    topH = 14
                    stp = 1
                    titrantKa = Kw / 1.78E-05
            End Select
            ' Zero, so the first increment of a run counts all of TitrantVolume.
            lastTitrantVolume = 0
            ' A1 and B1 samples read no ka2 or ka3; a run before may have left them set.
            ka2 = 0
            ka3 = 0
            ' The culture is switched to en-US while the file is read, so CDbl parses its numbers
            ' with a dot as decimal separator; the saved name restores the original culture
            ' afterwards.
            Dim str As String = CultureInfo.CurrentCulture.Name
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
            ' A relative name, resolved against the process's current directory.
            Dim reader As XmlTextReader = New XmlTextReader("AcidBase.xml")
            ' With no resolver, the reader does not fetch external DTDs or entities.
            reader.XmlResolver = Nothing


            ' Every Compound is scanned even after a match, so a later entry with the same
            ' AbbreviatedName overwrites the values read earlier. A name not in the file leaves
            ' ComponentBase, ComponentType and ka1 as they were.
            While (reader.ReadToFollowing("Compound"))
                reader.ReadToFollowing("AbbreviatedName")
                ' ReadString returns the text content of the current element.
                If reader.ReadString() = component1 Then
                    reader.ReadToFollowing("BaseName")
                    ComponentBase = reader.ReadString()
                    '******************************************************************************************

                    reader.ReadToFollowing("Valance")
                    ComponentType = reader.ReadString()

                    Select Case ComponentType
                        Case "A1"
                            ' With a base titrant, the K values are used exactly as read.
                            If stp = 1 Then
                                reader.ReadToFollowing("K1")
                                ka1 = CDbl(reader.ReadString())
                            Else
                                ' With HCl the loop works in hydroxide terms, so each constant
                                ' becomes Kw / K: a K1 of 1.8e-5 becomes about 5.6e-10.
                                reader.ReadToFollowing("K1")
                                ka1 = Kw / CDbl(reader.ReadString())
                            End If

                        Case "A2"
                            If stp = 1 Then
                                reader.ReadToFollowing("K1")
                                ka1 = CDbl(reader.ReadString())
                                reader.ReadToFollowing("K2")
                                ka2 = CDbl(reader.ReadString())
                            Else
                                reader.ReadToFollowing("K1")
                                ' For HCl the order is also reversed: ka2 comes from K1 and ka1
                                ' from K2.
                                ka2 = Kw / CDbl(reader.ReadString())
                                reader.ReadToFollowing("K2")
                                ka1 = Kw / CDbl(reader.ReadString())
                            End If
                        Case "A3"
                            If stp = 1 Then
                                reader.ReadToFollowing("K1")
                                ka1 = CDbl(reader.ReadString())
                                reader.ReadToFollowing("K2")
                                ka2 = CDbl(reader.ReadString())
                                reader.ReadToFollowing("K3")
                                ka3 = CDbl(reader.ReadString())
                            Else
                                reader.ReadToFollowing("K1")
                                ' The same reversal for three constants: ka1 = Kw / K3, ka2 = Kw /
                                ' K2 and ka3 = Kw / K1.
                                ka3 = Kw / CDbl(reader.ReadString())
                                reader.ReadToFollowing("K2")
                                ka2 = Kw / CDbl(reader.ReadString())
                                reader.ReadToFollowing("K3")
                                ka1 = Kw / CDbl(reader.ReadString())
                            End If
                        ' For B1 the conversion runs the other way: a base titrant gets Kw / K1,
                        ' while HCl gets K1 as read.
                        Case "B1"
                            If stp = 1 Then
                                reader.ReadToFollowing("K1")
                                ka1 = Kw / CDbl(reader.ReadString())
                            Else
                                reader.ReadToFollowing("K1")
                                ka1 = CDbl(reader.ReadString())
                            End If

                    End Select

                End If
            End While
            reader.Close()

            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(str)

        End If
        '*********************************************************************************************
        ExcessVolume = CStr(CDbl(ExcessVolume) + (stp * (TitrantVolume - lastTitrantVolume)))
        ' For a 5 mL increment, ExcessVolume changes by +5 with KOH or NH3 and by -5 with HCl;
        ' SolutionVolume grows by 5 either way.
        SolutionVolume = CStr(CDbl(SolutionVolume) + (TitrantVolume - lastTitrantVolume))
        ' lastTitrantVolume keeps this TitrantVolume so the next call adds only the difference.
        ' molarity1 below is the diluted sample: 2 mmol in 20 mL reads 0.1 M, and after 5 mL of
        ' titrant reads 2/25 = 0.08 M.
        lastTitrantVolume = TitrantVolume
        '*********************************************************************************************   
        molarity1 = CStr(mmol / CDbl(SolutionVolume))
        '*********************************************************************************************

        For pH = PrevpH To topH Step 0.001 * stp
            ' Each pass tries one pH, 0.001 away from the last, moving from PrevpH toward topH,
            ' and computes the titrant volume the formula needs at that pH. The first pH whose
            ' volume, less startVol, exceeds TitrantVolume becomes the new reading. If none
            ' qualifies, the For loop runs out and pH ends one step beyond topH.
            Dim H2 As Double
            Dim alpha2, alpha1, alpha0, den1, den0 As Double
            If stp = 1 Then
                H2 = 10 ^ -pH
            Else
                ' For HCl, H2 is 10^(pH - 14), the hydroxide concentration, so the same formula
                ' serves with the roles of acid and base swapped.
                H2 = 10 ^ (-pKw + pH)
            End If
            ' den0 sums all four species terms. alpha2, alpha1 and alpha0 are the shares that have
            ' lost none, one and two protons, and the share that has lost three is the rest. With
            ' ka2 = ka3 = 0, alpha0 is 0 and only the one-proton pair remains.
            den0 = H2 ^ 3 + ka1 * H2 ^ 2 + ka1 * ka2 * H2 + ka1 * ka2 * ka3

            alpha2 = H2 ^ 3 / den0
            alpha1 = ka1 * H2 ^ 2 / den0
            alpha0 = ka1 * ka2 * H2 / den0
            ' ba is the share of titrant that reacts at this pH. For KOH, titrantKa = 1e-18, so ba ≈
            ' 1 everywhere. For NH3, titrantKa ≈ 5.6e-10, so ba = 0.5 at pH 9.25.
            den1 = H2 + titrantKa
            Dim ba As Double = H2 / den1
            ' 3 - (3·alpha2 + 2·alpha1 + alpha0) is the mean number of protons removed per
            ' molecule; multiplied by mmol it gives the titrant consumed. The (Kw / H2 - H2) times
            ' volume term adds free base minus free acid, and the sum is divided by
            ' TitrantMolarity × ba. For 2 mmol of a one-proton acid at pH = pKa the mean is 0.5,
            ' so with 0.1 M KOH the volume is about 1 / 0.1 = 10 mL.
            volume = (3 * mmol - (3 * alpha2 + 2 * alpha1 + alpha0) * mmol + (Kw / H2 - H2) * CDbl(SolutionVolume)) / (Convert.ToDouble(TitrantMolarity) * ba)
            ' The first volume of a run is the one for the starting pH, and subtracting it puts
            ' that pH at 0 mL. startVol is reset to 0 at each run start.
            If startVol = 0 Then
                startVol = volume
            End If
            ' Exiting here leaves pH and volume at the first point past the target.
            If volume - startVol > TitrantVolume Then
                Exit For
            End If
        Next

        '*********************************************************************************************
        MeterReading = CStr(pH)
        ' The segment goes to index LCounter + 1 before DrawCurve raises LCounter, so afterwards
        ' lines(0..LCounter) are all filled. At LCounter = 898 this writes index 899, the last
        ' one.
        lines(LCounter + 1).X1 = pt.X
        lines(LCounter + 1).Y1 = pt.Y
        lines(LCounter + 1).X2 = volume - startVol
        lines(LCounter + 1).Y2 = pH
        pt.X = volume - startVol
        pt.Y = pH

        '*********************************************************************************************

        x = 10 + ((volume - startVol) * 18)
        ' 18 px per mL from x = 10, with pH 0..14 spread over bor1's height less 25, rising from
        ' 17 px above its bottom. With a height of 165 and 5 mL at pH 7, x = 100 and y = 148 - 70
        ' = 78.
        y = bor1.ActualHeight - 17 - (pH * (bor1.ActualHeight - 25) / 14)

        PrintpH(Convert.ToString(pH))

        With ShowData
            ' Appends a "volume    pH" line with three decimals each, in the current culture.
            .Text += String.Format(CultureInfo.CurrentCulture, "{0:F3} ", Convert.ToDouble(TitrantVolume)) + "    " + String.Format(CultureInfo.CurrentCulture, "{0:F3} ", Convert.ToDouble(pH)) + vbNewLine
        End With

        ShowData.ScrollToEnd()
        ' Once the titrant's millimoles pass stage times mmol, the reaction text is due to change.
        ' With mmol 2, 0.1 M titrant and stage 1, that happens when TitrantVolume plus startVol
        ' passes 20 mL; stage 0 clears at the next step, and stage 100 practically never.
        If (TitrantVolume + startVol) * Convert.ToDouble(TitrantMolarity) > stage * mmol Then reaction = ""
        ' The text is chosen from ExcessVolume against multiples of the equivalence volume mmol /
        ' TitrantMolarity: 20, 40 and 60 mL for 2 mmol and 0.1 M. Select Case takes the first
        ' matching band. A value that falls in no band, such as exactly the final equivalence
        ' volume, leaves reaction empty so the next step tries again.
        If reaction = "" Then
            Select Case TitrantType

                Case "KOH"
                    Dim compd As String = ComponentBase
                    Select Case ComponentType
                        Case "A1"
                            ' For a one-proton acid with KOH: below 0 prints the HCl and KOH text
                            ' with stage 0, below one equivalence volume the sample's
                            ' neutralisation with stage 1, and above it the excess-KOH text with
                            ' stage 100.
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl + KOH → KCl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + " + TitrantType + " → K" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 1
                                Case Is > mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH"
                                    stage = 100
                                    PrintReaction(reaction)
                            End Select


                            '***********************************************************************************************

                        Case "B1"
                            Select Case Convert.ToDouble(ExcessVolume)

                                ' Cases are tried in order, so every value above -mmol takes this
                                ' branch and the next only catches values at or below -mmol. This
                                ' bound is in millimoles, not divided by the molarity.
                                Case Is > -mmol
                                    reaction = CStr(FindResource("pH25")) + " " + compd + "OH"
                                    stage = 100
                                    PrintReaction(reaction)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl + " + compd + "OH → " + compd + "Cl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)

                            End Select

                            '*********************************************************************************************

                        Case "A3"
                            ' Three equivalence volumes give three salt steps, stages 1 to 3, each
                            ' printed once while ExcessVolume stays in its band.
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl + KOH → KCl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + " + TitrantType + " → KH2" + compd + " + H2O"
                                    stage = 1
                                    PrintReaction(reaction)
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " KH2" + compd + " + " + TitrantType + " → K2H" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 2
                                Case Is < 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " K2H" + compd + " + " + TitrantType + " → K3" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 3
                                Case Is > 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH"
                                    PrintReaction(reaction)
                                    stage = 100
                            End Select
                            '*********************************************************************************************
                        Case "A2"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl + KOH → KCl + H2O"
                                    PrintReaction(reaction)
                                    stage = 0
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + " + TitrantType + " → KH" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 1
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " KH" + compd + " + " + TitrantType + " → K2" + compd + " + H2O"
                                    stage = 2
                                    PrintReaction(reaction)
                                Case Is > 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH"
                                    stage = 100
                                    PrintReaction(reaction)
                            End Select

                    End Select

                ' With HCl the stages count down, 3 to 1 for A3 and 2 to 1 for A2, as the salt
                ' takes protons back. A negative ExcessVolume prints the excess-HCl text with
                ' stage 100.
                Case "HCl"
                    Dim compd As String = ComponentBase
                    Select Case ComponentType
                        Case "A3"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl"
                                    PrintReaction(reaction)
                                    stage = 100
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " KH2" + compd + " + " + TitrantType + " →" + component1 + " + KCl"
                                    stage = 3
                                    PrintReaction(reaction)
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " K2H" + compd + " + " + TitrantType + " → KH2" + compd + " + KCl"
                                    PrintReaction(reaction)
                                    stage = 2
                                Case Is < 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " K3" + compd + " + " + TitrantType + " → K2H" + compd + " + KCl"
                                    PrintReaction(reaction)
                                    stage = 1
                                Case Is > 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH + HCl → KCl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                            End Select

                            '***********************************************************************************************
                        Case "A2"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl"
                                    stage = 100
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " KH" + compd + " + " + TitrantType + " →" + component1 + " + KCl"
                                    PrintReaction(reaction)
                                    stage = 2
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " K2" + compd + " + " + TitrantType + " → KH" + compd + " + KCl"
                                    PrintReaction(reaction)
                                    stage = 1
                                Case Is > 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH + HCl → KCl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                            End Select
                        Case "A1"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " HCl"
                                    stage = 100
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + " + TitrantType + " → K" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 1
                                Case Is > mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " KOH + HCl → KCl + H2O"
                                    PrintReaction(reaction)
                                    stage = 0
                            End Select
                            '***********************************************************************************************

                        Case "B1"
                            Select Case Convert.ToDouble(ExcessVolume)

                                ' Order matters: below -mmol / TitrantMolarity gives the
                                ' excess-HCl text, from there up to 0 the base's neutralisation,
                                ' and the last case catches 0 and above.
                                Case Is < -mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " HCl"
                                    stage = 100
                                    PrintReaction(reaction)
                                Case Is < 0
                                    reaction = " " + compd + "OH + HCl → " + compd + "Cl + H2O"

                                    stage = 1
                                    PrintReaction(reaction)

                                Case Is > -mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " " + compd + "OH + HCl → " + compd + "Cl + H2O"
                                    PrintReaction(reaction)
                                    stage = 0

                            End Select


                    End Select



                ' With NH3, the A1 neutralisation uses stage 0, so its text is cleared and printed
                ' again at each step.
                Case "NH3"
                    Dim compd As String = ComponentBase
                    Select Case ComponentType
                        Case "A3"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = CStr(FindResource("pH25")) + " NH4OH + HCl → NH4Cl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + NH4OH → (NH4)H2" + compd + "+ H2O"
                                    stage = 1
                                    PrintReaction(reaction)
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " (NH4)H2" + compd + " + NH4OH→  (NH4)2H" + compd + " + H2O"

                                    PrintReaction(reaction)
                                    stage = 2
                                Case Is < 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " (NH4)2H" + compd + " + NH4OH →  (NH4)3" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 3
                                Case Is > 3 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " NH3"
                                    PrintReaction(reaction)
                                    stage = 100
                            End Select
                            '**************************************************************************************************
                        Case "A2"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = "HCl + NH4OH → NH4Cl + H2O"

                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " +  NH4OH → (NH4)H" + compd + " + H2O"
                                    stage = 1
                                    PrintReaction(reaction)
                                Case Is < 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = " (NH4)H" + compd + " + NH4OH → (NH4)2" + compd + " + H2O"
                                    PrintReaction(reaction)
                                    stage = 2
                                Case Is > 2 * mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " NH3"
                                    PrintReaction(reaction)
                                    stage = 3
                            End Select

                        Case "A1"
                            Select Case Convert.ToDouble(ExcessVolume)
                                Case Is < 0
                                    reaction = "HCl + NH4OH → NH4Cl + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is < mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = component1 + " + NH4OH → NH4" + compd + " + H2O"
                                    stage = 0
                                    PrintReaction(reaction)
                                Case Is > mmol / Convert.ToDouble(TitrantMolarity)
                                    reaction = CStr(FindResource("pH25")) + " NH3"
                                    PrintReaction(reaction)
                                    stage = 2
                            End Select
                            '**************************************************************************************************
                        Case "B1"

                            ' An NH3 sample gets its own bands, tested from above 0 downward.
                            If component1 = "NH3" Then
                                Select Case Convert.ToDouble(ExcessVolume)

                                    Case Is > 0
                                        reaction = CStr(FindResource("pH25")) + " NH3"
                                        stage = 100
                                        PrintReaction(reaction)
                                    Case Is > -mmol / Convert.ToDouble(TitrantMolarity)
                                        reaction = CStr(FindResource("pH25")) + " HCl + KOH → KCl + H2O"
                                        stage = 0
                                        PrintReaction(reaction)
                                    Case Is < -mmol / Convert.ToDouble(TitrantMolarity)
                                        reaction = " NH4Cl + KOH →NH4OH + KCl "
                                        PrintReaction(reaction)
                                        stage = 1
                                End Select
                            Else


                                Select Case Convert.ToDouble(ExcessVolume)

                                    Case Is < -mmol / Convert.ToDouble(TitrantMolarity)
                                        reaction = CStr(FindResource("pH25")) + " NH3"
                                        stage = 100
                                        PrintReaction(reaction)
                                    Case Is < 0
                                        reaction = CStr(FindResource("pH25")) + " HCl + KOH → KCl + H2O"

                                        stage = 0
                                        PrintReaction(reaction)

                                End Select



                            End If

                    End Select

            End Select
        End If
        '*********************************************************************************************
        DrawCurve()


        ' PrevpH changes only after DrawCurve, because DrawCurve's first segment starts from the
        ' previous reading. If TitrantVolume goes down, the next search stops at its first pH and
        ' the reading stays here.
        PrevpH = pH
        prevx = x
        prevy = y
    End Sub

    ''' <summary>
    ''' Adds the pixel segment from the previous point to (x, y) on MainCan and scrolls the graph so
    ''' the newest point stays visible; TitCalc has already stored the data segment.
    ''' </summary>
    Private Sub DrawCurve()
        ' LCounter tops out at 898. At the cap the titration is switched off, which clears
        ' MainCan, and this step's segment is not drawn.
        If LCounter < noofLines - 2 Then
            LCounter = LCounter + 1


        Else
            IsTitrating = False
            Return

        End If

        Dim l2 As New Line With {.Stroke = Brushes.Red, .StrokeThickness = 1}
        ' The first segment of a run starts at x = 10 (0 mL) and the previous reading, not at
        ' prevx and prevy, which may still hold the end of an earlier run.
        If LCounter = 0 Then
            l2.X1 = 10
            l2.Y1 = bor1.ActualHeight - 17 - (PrevpH * (bor1.ActualHeight - 25) / 14)
            l2.X2 = x
            l2.Y2 = y
        Else
            l2.X1 = prevx
            l2.Y1 = prevy
            l2.X2 = x
            l2.Y2 = y
        End If

        ' Shifts MainCan so the newest point sits 30 px inside the right edge: a width of 200 and
        ' x = 250 give a left of -80. This overrides any pan offset.
        If x > (bor1.ActualWidth - 30) Then Canvas.SetLeft(MainCan, -(x - bor1.ActualWidth + 30))
        ' Inserting at index 0 draws new segments beneath older children; IsTitrating False relies
        ' on this order when it clears the canvas.
        MainCan.Children.Insert(0, l2)
        prevx = x
        prevy = y
    End Sub

    ''' <summary>
    ''' Redox step for Fe(II) samples. It computes the electrode potential from the sample and
    ''' titrant millimoles, prints and logs it, then stores and draws a segment through OxDrawCurve.
    ''' Volumes are not accumulated here and startVol is not used, so x comes from the raw
    ''' TitrantVolume.
    ''' </summary>
    Private Sub OxTit()
        ' With no titrant yet the ratios below would divide by zero, so this step adds no point.
        If TitrantVolume = 0 Then
            Exit Sub
        End If
        Dim potential As Double
        Select Case TitrantType
            Case "Ce(IV)"
                ' Before equivalence, when sample millimoles (SolutionVolume × molarity1) exceed
                ' titrant millimoles, the potential is 0.68 V minus 0.0591 × log10 of (sample −
                ' titrant) / titrant. For example, 2 mmol with 10 mL of 0.1 M titrant gives a
                ' ratio of 1 and exactly 0.68 V.
                If CDbl(SolutionVolume) * CDbl(molarity1) > TitrantVolume * Convert.ToDouble(TitrantMolarity) Then
                    potential = 0.68 - 0.0591 * Math.Log10((CDbl(SolutionVolume) * CDbl(molarity1) - TitrantVolume * Convert.ToDouble(TitrantMolarity)) / (TitrantVolume * Convert.ToDouble(TitrantMolarity)))
                Else
                    ' After equivalence with Ce(IV), 30 mL of 0.1 M titrant against 2 mmol gives a
                    ' ratio of 2 / (3 - 2) = 2, so 1.44 - 0.0591 × 0.301 ≈ 1.422 V.
                    potential = 1.44 - 0.0591 * Math.Log10(CDbl(SolutionVolume) * CDbl(molarity1) / (TitrantVolume * Convert.ToDouble(TitrantMolarity) - CDbl(SolutionVolume) * CDbl(molarity1)))
                End If
                ' Shows the fixed Ce equation. KMnO4 prints no reaction, and any other titrant
                ' leaves the potential at 0.
                PrintReactionCe("dd")
            Case "KMnO4"
                If CDbl(SolutionVolume) * CDbl(molarity1) > TitrantVolume * Convert.ToDouble(TitrantMolarity) Then
                    potential = 0.68 - 0.0591 * Math.Log10((CDbl(SolutionVolume) * CDbl(molarity1) - TitrantVolume * Convert.ToDouble(TitrantMolarity)) / (TitrantVolume * Convert.ToDouble(TitrantMolarity)))
                Else
                    ' 0.01182 is 0.0591 / 5, so here the log term weighs a fifth as much as in the
                    ' Ce(IV) branch.
                    potential = 1.51 - 0.01182 * Math.Log10(CDbl(SolutionVolume) * CDbl(molarity1) / (TitrantVolume * Convert.ToDouble(TitrantMolarity) - CDbl(SolutionVolume) * CDbl(molarity1)))
                End If
        End Select
        x = 10 + (TitrantVolume * 18)
        ' The same 18 px per mL, but the y scale spans 0..2 V: a height of 165 and 1 V give y =
        ' 148 - 70 = 78.
        y = bor1.ActualHeight - 17 - (potential * (bor1.ActualHeight - 25) / 2)

        PrintpH(Convert.ToString(potential))
        With ShowData
            ' Fixed two-digit volume and potential formats, written with the current culture's
            ' decimal separator.
            .Text += TitrantVolume.ToString("00.000") + "    " + potential.ToString("#0.000") + vbNewLine
        End With
        OxDrawCurve(potential)

        prevx = x
        prevy = y

    End Sub
    ''' <summary>
    ''' Works like DrawCurve but also stores the data segment, at lines(LCounter) after the
    ''' increment, so both paths leave lines(0..LCounter) filled. The parameter e is the potential
    ''' in volts.
    ''' </summary>
    Private Sub OxDrawCurve(ByVal e As Double)
        If LCounter < noofLines - 2 Then
            LCounter = LCounter + 1


        Else
            IsTitrating = False
            Return


        End If

        Dim l2 As New Line With {.Stroke = Brushes.Red, .StrokeThickness = 1}
        ' A run's first segment is a zero-length point at the current reading, both in pixels and
        ' in data.
        If LCounter = 0 Then
            l2.X1 = x
            l2.Y1 = y
            l2.X2 = x
            l2.Y2 = y
            lines(LCounter).X1 = TitrantVolume
            lines(LCounter).Y1 = e
            lines(LCounter).X2 = TitrantVolume
            lines(LCounter).Y2 = e

            pt.X = TitrantVolume
            pt.Y = e

        Else
            l2.X1 = prevx
            l2.Y1 = prevy
            l2.X2 = x
            l2.Y2 = y
            lines(LCounter).X1 = pt.X
            lines(LCounter).Y1 = pt.Y
            lines(LCounter).X2 = TitrantVolume
            lines(LCounter).Y2 = e
            pt.X = TitrantVolume
            pt.Y = e
        End If

        If x > (bor1.ActualWidth - 30) Then Canvas.SetLeft(MainCan, -(x - bor1.ActualWidth + 30))
        MainCan.Children.Insert(0, l2)
        prevx = x
        prevy = y
    End Sub

    ''' <summary>
    ''' Shows status or sample text on displayInfo. Calibration prompts recognised by exact match
    ''' set the buttons and are shown as they are. Other text is taken to be one or two "- molarity
    ''' M name" lines and rebuilt as runs with digits after the "M" lowered, or, if it holds an "E",
    ''' as mantissa × 10 with a superscript exponent.
    ''' </summary>
    Public Sub PrintText(ByVal rtbText As String)

        ' Recorded before any early exit, so even an empty call gives fs a value for the print
        ' methods.
        fs = displayInfo.FontSize

        If rtbText = "" Then Exit Sub

        ' Prompts are matched by rebuilding the exact strings CalButton_Click and
        ' EnterButton_Click send, resource texts and spaces included; any change in spacing there
        ' stops the match.
        If rtbText = " " + CStr(FindResource("pH26")) + " " + vbNewLine + " " + CStr(FindResource("pH27")) Then
            CalButton.IsEnabled = False
            displayInfo.Text = rtbText
            Exit Sub
        End If
        If rtbText = " " + CStr(FindResource("pH28")) + " " + vbNewLine + " " + CStr(FindResource("pH29")) Then
            EnterButton.IsEnabled = False
            CalButton.IsEnabled = False
            displayInfo.Text = rtbText
            Exit Sub
        End If
        ' The final calibration message and both error messages re-enable calibration and disable
        ' Enter.
        If rtbText = " " + CStr(FindResource("pH30")) + " " + vbNewLine + " " + CStr(FindResource("pH31")) Or rtbText = " " + CStr(FindResource("pH32")) Or rtbText = CStr(FindResource("pH33")) Then
            EnterButton.IsEnabled = False
            CalButton.IsEnabled = True
            displayInfo.Text = rtbText
            Exit Sub
        End If
        '******************************************************************************************
        displayInfo.TextAlignment = TextAlignment.Left

        ' Below 0.001 M the text is rebuilt in exponent form: 0.0005 M HCl gives "- 5.0E-004 M
        ' HCl". A single space is exempt, and this rebuild also reduces a two-component text to
        ' the first component only.
        If CDbl(molarity1) < 0.001 And rtbText <> " " Then
            rtbText = String.Format(CultureInfo.CurrentCulture, "- {0:E1} M {1}", Convert.ToDouble(molarity1), component1)
        End If

        ' InStr returns a position, and any non-zero value counts as True, so a capital E anywhere
        ' in the text, such as in a component name, selects this branch.
        If InStr(rtbText, "E") Then
            ' The layout below needs at least 14 characters; shorter text leaves the display as it
            ' was.
            If rtbText.Length < 14 Then
                Exit Sub
            End If
            displayInfo.Text = ""
            Dim d1 As String
            ' In "- 5.0E-004 M HCl", indices 2..4 hold the mantissa "5.0", indices 6..9 the
            ' exponent "-004", and index 11 onward the unit and name.
            d1 = rtbText.Substring(2, 3)
            Dim rn As New Run()
            rn.Text = d1
            rn.FontSize = fs
            rn.BaselineAlignment = BaselineAlignment.Baseline
            displayInfo.Inlines.Add(rn)
            Dim rn1 As New Run()
            rn1.Text = "X10"
            rn1.FontSize = fs
            rn1.BaselineAlignment = BaselineAlignment.Baseline
            displayInfo.Inlines.Add(rn1)

            d1 = rtbText.Substring(6, 4)
            Dim rn3 As New Run()
            ' Val("-004") is -4, so the superscript shows -4.
            rn3.Text = CStr(Val(d1))
            rn3.FontSize = fs
            rn3.BaselineAlignment = BaselineAlignment.Superscript
            displayInfo.Inlines.Add(rn3)

            ' From the "M" on, each numeric character becomes a smaller subscript run, so "H2SO4"
            ' shows its 2 and 4 lowered.
            For j As Short = 11 To rtbText.Length - 1
                Dim rtbText1 As String = rtbText.Substring(j, 1)
                If IsNumeric(rtbText1) Then
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.BaselineAlignment = BaselineAlignment.Subscript
                    rn2.FontSize = fs - 2
                    displayInfo.Inlines.Add(rn2)
                Else
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.FontSize = fs
                    rn2.BaselineAlignment = BaselineAlignment.Baseline
                    displayInfo.Inlines.Add(rn2)
                End If

            Next
        Else
            ' Text without an "E" is split on "-": "- 0.100 M HCl" gives "" and " 0.100 M HCl",
            ' and a second "- ..." line adds a third part. A name containing "-" would split
            ' further.
            Dim cont() As String = rtbText.Split("-"c)
            ' No dash means no molarity line, so the display is cleared.
            If cont.Length = 1 Then
                displayInfo.Text = ""
                Exit Sub
            End If
            ' InStr is 1-based, so Substring(0, i) below keeps everything up to and including the
            ' "M".
            Dim i As Integer = InStr(cont(1), "M")
            If i = 0 Then
                displayInfo.Text = rtbText
                Exit Sub
            End If
            displayInfo.Text = cont(1).Substring(0, i)
            ' The loop indexes rtbText, not cont(1). The leading "-" that Split dropped shifts the
            ' text by one, so j = i + 1 reads the character right after "M" and j = cont(1).Length
            ' reads the last one. This requires the text to start with "-".
            For j As Short = i + 1 To cont(1).Length
                Dim rtbText1 As String = rtbText.Substring(j, 1)
                If IsNumeric(rtbText1) Then
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.BaselineAlignment = BaselineAlignment.Subscript
                    rn2.FontSize = fs - 2
                    displayInfo.Inlines.Add(rn2)
                Else
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.FontSize = fs
                    rn2.BaselineAlignment = BaselineAlignment.Baseline
                    displayInfo.Inlines.Add(rn2)
                End If

            Next

            ' With a single component there is nothing more to print.
            If cont.Count < 3 Then Exit Sub
            i = InStr(cont(2), "M")
            If i = 0 Then
                displayInfo.Text = rtbText
                Exit Sub
            End If
            displayInfo.Text += cont(2).Substring(0, i)


            ' Here cont(2) is indexed directly, starting two characters after the "M" and skipping
            ' the space that follows it.
            For j As Short = i + 1 To cont(2).Length - 1
                Dim rtbText1 As String = cont(2).Substring(j, 1)
                If IsNumeric(rtbText1) Then
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.BaselineAlignment = BaselineAlignment.Subscript
                    rn2.FontSize = fs - 2
                    displayInfo.Inlines.Add(rn2)
                Else
                    Dim rn2 As New Run()
                    rn2.Text = rtbText1
                    rn2.FontSize = fs
                    rn2.BaselineAlignment = BaselineAlignment.Baseline
                    displayInfo.Inlines.Add(rn2)
                End If

            Next


        End If


    End Sub

    ''' <summary>
    ''' Rewrites displayInfo one character per Run, lowering each numeric character as a subscript
    ''' at fs - 2: "H2O" shows H, a small 2, then O.
    ''' </summary>
    Public Sub PrintReaction(ByVal rtbText As String)
        displayInfo.Text = ""
        For j As Short = 0 To rtbText.Length - 1
            Dim rtbText1 As String = rtbText.Substring(j, 1)
            If IsNumeric(rtbText1) Then
                Dim rn2 As New Run()
                rn2.Text = rtbText1
                rn2.BaselineAlignment = BaselineAlignment.Subscript
                rn2.FontSize = fs - 2
                displayInfo.Inlines.Add(rn2)
            Else
                Dim rn2 As New Run()
                rn2.Text = rtbText1
                rn2.FontSize = fs
                rn2.BaselineAlignment = BaselineAlignment.Baseline
                displayInfo.Inlines.Add(rn2)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Always shows Fe2+ + Ce4+ → Fe3+ + Ce3+, with the charges as superscripts at fs - 2.
    ''' </summary>
    Public Sub PrintReactionCe(ByVal rtbText As String)
        displayInfo.Text = ""
        Dim rn As New Run()
        rn.Text = "Fe"
        rn.BaselineAlignment = BaselineAlignment.Baseline
        rn.FontSize = fs
        displayInfo.Inlines.Add(rn)
        Dim rn2 As New Run()
        rn2.Text = "2+"
        rn2.FontSize = fs - 2
        rn2.BaselineAlignment = BaselineAlignment.Superscript
        displayInfo.Inlines.Add(rn2)

        Dim rn3 As New Run()
        rn3.Text = "+ Ce"
        rn3.BaselineAlignment = BaselineAlignment.Baseline
        rn3.FontSize = fs
        displayInfo.Inlines.Add(rn3)
        Dim rn31 As New Run()
        rn31.Text = "4+"
        rn31.FontSize = fs - 2
        rn31.BaselineAlignment = BaselineAlignment.Superscript
        displayInfo.Inlines.Add(rn31)

        Dim rn33 As New Run()
        rn33.Text = "→"
        rn33.FontSize = fs
        rn33.BaselineAlignment = BaselineAlignment.Baseline
        displayInfo.Inlines.Add(rn33)

        Dim rn34 As New Run()
        rn34.Text = "Fe"
        rn34.BaselineAlignment = BaselineAlignment.Baseline
        rn34.FontSize = fs
        displayInfo.Inlines.Add(rn34)
        Dim rn35 As New Run()
        rn35.Text = "3+"
        rn35.FontSize = fs - 2
        rn35.BaselineAlignment = BaselineAlignment.Superscript
        displayInfo.Inlines.Add(rn35)


        Dim rn36 As New Run()
        rn36.Text = "+ Ce"
        rn36.BaselineAlignment = BaselineAlignment.Baseline
        rn36.FontSize = fs
        displayInfo.Inlines.Add(rn36)
        Dim rn361 As New Run()
        rn361.Text = "3+"
        rn361.FontSize = fs - 2
        rn361.BaselineAlignment = BaselineAlignment.Superscript
        displayInfo.Inlines.Add(rn361)
    End Sub


    ''' <summary>
    ''' Shows the electrode picture for electrodeType and sets whether calibration is available;
    ''' only the pH electrode can be calibrated. For the pH electrode an unlocked meter prints the
    ''' prompt, which also records fs through PrintText.
    ''' </summary>
    Private Sub SelectElectrode()

        Select Case electrodeType
            Case 0
                pHElec.Visibility = System.Windows.Visibility.Visible
                biMetalElec.Visibility = System.Windows.Visibility.Hidden
                metalElec.Visibility = System.Windows.Visibility.Hidden
                If locked = False Then
                    PrintText(CStr(FindResource("pH34")) + "  ")
                End If

                WashButton.IsEnabled = True
                CalButton.IsEnabled = True

            Case 1
                pHElec.Visibility = System.Windows.Visibility.Hidden
                biMetalElec.Visibility = System.Windows.Visibility.Hidden
                metalElec.Visibility = System.Windows.Visibility.Visible
                CalButton.IsEnabled = False
            Case 2
                pHElec.Visibility = System.Windows.Visibility.Hidden
                biMetalElec.Visibility = System.Windows.Visibility.Visible
                metalElec.Visibility = System.Windows.Visibility.Hidden
                CalButton.IsEnabled = False
        End Select

    End Sub

    Private Sub Bulb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Opens the membrane help in front (z 13, above the meter's 12) and locks the meter until
        ' a close handler unlocks it.
        pHMembraneHelp.IsOpen = True
        Panel.SetZIndex(Me, 12)
        Panel.SetZIndex(pHMembraneHelp, 13)
        locked = True
    End Sub
    '*********************************************************************************************************
    Private Sub Calibration()

        ' Checks the buffer the electrode was lowered into. HandleDown_Completed calls this before
        ' PrintpH, so displayInfo still holds the prompt, whose characters at index 9..12 must
        ' equal those at index 6..9 of component1. A match shows that value as the reading and
        ' sets Excep to "Finished" for 4.01, otherwise "No error"; a mismatch sets "Error in
        ' Calibration".
        If IsCalibrating Then
            ' Substring(6, 4) needs at least 10 characters, so a shorter component1 counts as a
            ' failed calibration straight away.
            If component1.Length < 10 Then
                pH = "-"
                PrintText(CStr(FindResource("pH33")))
                Excep = "Error in Calibration"
                IsCalibrating = False
                If locked = False Then
                    CalButton.IsEnabled = True
                    EnterButton.IsEnabled = False
                End If

                Exit Sub
            End If
            If displayInfo.Text.Substring(9, 4) = component1.Substring(6, 4) Then
                PrintpH(" " + component1.Substring(6, 4))
                CalButton.IsEnabled = False
                EnterButton.IsEnabled = True
                ' A match on 4.01 ends the sequence; any other matching buffer leads to the next
                ' prompt.
                If component1.Substring(6, 4) = "4.01" Then
                    Excep = "Finished"
                Else
                    Excep = "No error"

                End If

            Else
                ' Enter stays enabled so that pressing it shows the error through
                ' EnterButton_Click.
                pH = "-"
                PrintText(CStr(FindResource("pH33")))
                Excep = "Error in Calibration"
                EnterButton.IsEnabled = True
            End If

        End If

    End Sub
    '*********************************************************************************************************
    Private Sub Bulb_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Bulb.MouseEnter
    End Sub
    '*********************************************************************************************************
    Private Sub Bulb_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Bulb.MouseLeave
    End Sub
    '*********************************************************************************************************
    Private Sub Reference_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseEnter
        ' The Reference, Junction, Inner, Outer and Dry handlers are all bound to pHelecHelp's
        ' MouseEnter and MouseLeave events; each opens or closes its own popup and marks the event
        ' handled.
        [ref].IsOpen = True


        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Reference_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseLeave
        [ref].IsOpen = False
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Junction_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseEnter
        junction.IsOpen = True


        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Junction_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseLeave
        junction.IsOpen = False
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Inner_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseEnter
        InnerLayer.IsOpen = True


        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Inner_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseLeave
        InnerLayer.IsOpen = False


        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Outer_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseEnter
        outerLayer.IsOpen = True
        e.Handled = True


    End Sub
    '*********************************************************************************************************
    Private Sub Outer_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseLeave
        outerLayer.IsOpen = False


        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Dry_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseEnter
        dryLayer.IsOpen = True
        e.Handled = True

    End Sub
    '*********************************************************************************************************
    Private Sub Dry_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles pHelecHelp.MouseLeave
        dryLayer.IsOpen = False

        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub met_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Ignored while the meter is locked or the help is already visible, so the z order and the
        ' lock are set only once.
        If locked Then
            Exit Sub
        End If
        If metallicElecHelpCanvas.Visibility = System.Windows.Visibility.Visible Then Exit Sub
        metallicElecHelpCanvas.Visibility = System.Windows.Visibility.Visible
        Panel.SetZIndex(Me, 12)
        Panel.SetZIndex(metallicElecHelpCanvas, 12)
        locked = True
    End Sub
    '*********************************************************************************************************
    Private Sub CloseMetallicElecHelpCanvas_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Undoes met_MouseDown: hides the help, returns the z index to 4 and unlocks.
        metallicElecHelpCanvas.Visibility = System.Windows.Visibility.Hidden
        Panel.SetZIndex(Me, 4)
        locked = False
        e.Handled = True

    End Sub
    '*********************************************************************************************************
    Public Sub DownClick()
        ' Electrodes drop from margin top 3 to 30 at left 127, and the handle to top 25.
        ' HandleDown_Completed then reads the meter.
        HandleDownAnim.To = New Thickness(0, 25, 0, 0)
        ' The From and To values are written before HandleDown.Begin() runs; UpClick writes the
        ' same three animations with From and To swapped.
        Select Case electrodeType
            Case 0
                pHElecDownAnim.To = New Thickness(127, 30, 0, 0)
                pHElecDownAnim.From = New Thickness(127, 3, 0, 0)
                Exit Select
            Case 1
                metalElecDownAnim.To = New Thickness(127, 30, 0, 0)
                metalElecDownAnim.From = New Thickness(127, 3, 0, 0)
                Exit Select
            Case 2
                biMetalElecDownAnim.To = New Thickness(127, 30, 0, 0)
                biMetalElecDownAnim.From = New Thickness(127, 3, 0, 0)
                Exit Select
        End Select
        HandleDown.Begin()
        wireDownAnimBoard.Begin()
        ' The electrode chooser is hidden while the electrode is lowered; HandleUp_Completed shows
        ' it again outside calibration.
        ElecButton.Visibility = System.Windows.Visibility.Hidden

        ' Keeps the toggle in step when DownClick is called from code rather than by the button.
        UpDownButton.IsChecked = True
    End Sub
    '*********************************************************************************************************
    Public Sub UpClick()
        Dim handleUp As Storyboard

        ' The same animations as in DownClick, with From and To swapped so the margin top goes
        ' from 30 back to 3; the handle uses the HandleUp storyboard from resources.
        Select Case electrodeType
            Case 0
                pHElecDownAnim.To = New Thickness(127, 3, 0, 0)
                pHElecDownAnim.From = New Thickness(127, 30, 0, 0)
                Exit Select
            Case 1
                metalElecDownAnim.To = New Thickness(127, 3, 0, 0)
                metalElecDownAnim.From = New Thickness(127, 30, 0, 0)
                Exit Select
            Case 2
                biMetalElecDownAnim.To = New Thickness(127, 3, 0, 0)
                biMetalElecDownAnim.From = New Thickness(127, 30, 0, 0)
                Exit Select
        End Select
        handleUp = DirectCast(FindResource("HandleUp"), Storyboard)


        handleUp.Begin()
        wireUpAnimBoard.Begin()
        UpDownButton.IsChecked = False

    End Sub
    '*********************************************************************************************************
    Private Sub ElecButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ElecButton.Click

        ' Places the list at 85% of the meter's width and 7% of its height.
        Canvas.SetLeft(electrodeList, Me.Width * 0.85)
        Canvas.SetTop(electrodeList, Me.Height * 0.07)
        electrodeList.Visibility = System.Windows.Visibility.Visible

    End Sub

    Private Sub electrodeList_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles electrodeList.MouseLeave
        electrodeList.Visibility = System.Windows.Visibility.Hidden

    End Sub

    Private Sub electrodeList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles electrodeList.SelectionChanged

        ' Stores the selection as electrodeType and sets visibility and calibration like
        ' SelectElectrode, but without its prompt or the wash button. An index of -1 is stored but
        ' matches no case.
        electrodeList.Visibility = System.Windows.Visibility.Hidden
        electrodeType = electrodeList.SelectedIndex
        Select Case electrodeList.SelectedIndex
            Case 0
                pHElec.Visibility = System.Windows.Visibility.Visible

                metalElec.Visibility = System.Windows.Visibility.Hidden
                biMetalElec.Visibility = System.Windows.Visibility.Hidden
                CalButton.IsEnabled = True

                Exit Select

            Case 1

                pHElec.Visibility = System.Windows.Visibility.Hidden

                metalElec.Visibility = System.Windows.Visibility.Visible

                biMetalElec.Visibility = System.Windows.Visibility.Hidden

                CalButton.IsEnabled = False

                Exit Select
            Case 2
                pHElec.Visibility = System.Windows.Visibility.Hidden

                metalElec.Visibility = System.Windows.Visibility.Hidden

                biMetalElec.Visibility = System.Windows.Visibility.Visible

                CalButton.IsEnabled = False

                Exit Select
        End Select

    End Sub
    Public Sub UpDownButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles UpDownButton.Click

        ' The toggle has already flipped when Click runs, so checked means lower.
        If UpDownButton.IsChecked.GetValueOrDefault Then
            DownClick()
        Else
            UpClick()
        End If

        e.Handled = True
    End Sub
    Private Sub HandleDown_Completed(ByVal sender As Object, ByVal e As EventArgs)
        ' Hiding the toggle during a titration keeps the electrode down until titratorLocked or
        ' locked shows the toggle again.
        If IsTitrating Then UpDownButton.Visibility = System.Windows.Visibility.Hidden

        ' Calibration runs before PrintpH, while displayInfo still holds the prompt it compares
        ' against.
        If IsCalibrating Then
            Calibration()
        End If
        electrodeDown = True
        PrintpH(MeterReading)
    End Sub

    Private Sub HandleUp_Completed(ByVal sender As Object, ByVal e As EventArgs)
        ' Outside calibration the electrode chooser comes back; electrodeDown goes False and the
        ' display shows the placeholder.
        If IsCalibrating = False Then
            ElecButton.Visibility = System.Windows.Visibility.Visible
        End If
        electrodeDown = False
        PrintpH("-")
    End Sub
    '*********************************************************************************************************
    Private Sub DataButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DataButton.Click
        ' Tag doubles as the open flag: Nothing shows the data panel, and any value hides it.
        If DataBorder.Tag Is Nothing Then
            DataBorder.Tag = "True"
            DataBorder.Visibility = System.Windows.Visibility.Visible
            Panel.SetZIndex(DataBorder, 4)
        Else
            DataBorder.Visibility = System.Windows.Visibility.Collapsed

            DataBorder.Tag = Nothing

        End If

    End Sub
    '*********************************************************************************************************
    Dim lastElectrodeClick As Date
    ''' <summary>
    ''' lastElectrodeClick holds the previous click and is shared with pHElec. The test takes the
    ''' time since that click: a second click within one second opens the help. lastElectrodeClick
    ''' is then cleared, so the next opening needs two clicks.
    ''' </summary>
    Private Sub metalElec_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles metalElec.MouseLeftButtonDown
        ' A Date compared with Nothing is compared with its default value, so the first click only
        ' records the time.
        If lastElectrodeClick <> Nothing Then
            If (Now - lastElectrodeClick).TotalSeconds < 1 Then
                locked = True
                If metallicElecHelpCanvas.Visibility = System.Windows.Visibility.Visible Then
                    Exit Sub
                End If
                Panel.SetZIndex(Me, 12)
                Panel.SetZIndex(pHelecHelp, 12)
                metallicElecHelpCanvas.IsOpen = True
                e.Handled = True
                lastElectrodeClick = Nothing
                Exit Sub
            End If
        End If
        lastElectrodeClick = Now
    End Sub

    Private Sub pHElec_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles pHElec.MouseLeftButtonDown
        ' The same double-click test as metalElec. The two handlers share lastElectrodeClick, so
        ' one click on each within a second also counts.
        If lastElectrodeClick <> Nothing Then
            If (Now - lastElectrodeClick).TotalSeconds < 1 Then

                locked = True
                Panel.SetZIndex(Me, 12)
                Panel.SetZIndex(pHelecHelp, 12)
                pHelecHelp.IsOpen = True
                e.Handled = True
                lastElectrodeClick = Nothing
                Exit Sub
            End If
        End If
        lastElectrodeClick = Now
    End Sub
    '*********************************************************************************************************
    Private Sub HelpCloseButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles HelpCloseButton.MouseDown
        ' Closes the schematic help, returns the z index to 4 and unlocks.
        Panel.SetZIndex(Me, 4)
        schematicHelpCanvas.IsOpen = False
        locked = False
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button101.Click
        ' Disables itself, enables Button102 and hides l3, l2 and lbl1; S1Completed shows them
        ' again.
        Button101.IsEnabled = False
        Button102.IsEnabled = True
        l3.Visibility = System.Windows.Visibility.Hidden
        l2.Visibility = System.Windows.Visibility.Hidden
        lbl1.Visibility = System.Windows.Visibility.Hidden
    End Sub
    '*********************************************************************************************************
    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button102.Click
        Button101.IsEnabled = True
        Button102.IsEnabled = False
        ' Mirror of Button101_Click for l4 and lbl2; S2Completed shows them again.
        l4.Visibility = System.Windows.Visibility.Hidden
        lbl2.Visibility = System.Windows.Visibility.Hidden
    End Sub
    '*********************************************************************************************************
    Private Sub S1Completed(ByVal sender As Object, ByVal e As EventArgs)
        l3.Visibility = System.Windows.Visibility.Visible
        l2.Visibility = System.Windows.Visibility.Visible
        lbl1.Visibility = System.Windows.Visibility.Visible


    End Sub
    '*********************************************************************************************************
    Private Sub S2Completed(ByVal sender As Object, ByVal e As EventArgs)
        l4.Visibility = System.Windows.Visibility.Visible
        lbl2.Visibility = System.Windows.Visibility.Visible

    End Sub
    Private Sub CloseHelp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CloseHelp.MouseDown
        Panel.SetZIndex(Me, 4)
        pHelecHelp.IsOpen = False
        locked = False
        e.Handled = True
    End Sub

    '*********************************************************************************************************
    Private Sub CloseMetallicElecHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CloseMetallicElecHelp.MouseUp
        metallicElecHelpCanvas.IsOpen = False
        locked = False
        e.Handled = True
    End Sub

    Private Sub CloseCalibHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CloseCalibHelp.MouseUp
        CalibHelp.IsOpen = False
        Panel.SetZIndex(sender, 4)
        Panel.SetZIndex(CalibHelp, 4)
        locked = False
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub CloseMemHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CloseMemHelp.MouseUp
        ' Mouse up and mouse down on CloseMemHelp both close the membrane help and unlock.
        pHMembraneHelp.IsOpen = False
        Panel.SetZIndex(pHelecHelp, 4)
        locked = False
        e.Handled = True
    End Sub

    Private Sub CloseMemHelp_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles CloseMemHelp.MouseDown
        pHMembraneHelp.IsOpen = False
        Panel.SetZIndex(pHelecHelp, 4)
        locked = False
        e.Handled = True

    End Sub
    Private Sub Bulb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Bulb.MouseUp
        ' A mouse up on the bulb opens the membrane help without locking the meter.
        pHMembraneHelp.IsOpen = True
    End Sub

    Private Sub CloseHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CloseHelp.MouseUp
        pHelecHelp.IsOpen = False
        Panel.SetZIndex(pHelecHelp, 4)
        locked = False
        e.Handled = True
    End Sub
    '*********************************************************************************************************
    Private Sub DeleteData_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles DeleteData.MouseUp
        ' Clears only the logged volume and reading pairs; the stored segments and both graphs
        ' stay.
        ShowData.Text = ""
    End Sub

    Private Sub CalButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CalButton.Click
        ' The prompt built here is the one PrintText matches to disable the calibration button.
        IsCalibrating = True
        PrintText(" " + CStr(FindResource("pH26")) + " " + vbNewLine + " " + CStr(FindResource("pH27")))
    End Sub

    Private Sub EnterButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnterButton.Click
        ' Calibration() leaves its verdict in Excep; the host lowers the electrode into the next buffer.
        If electrodeDown Then UpClick()
        ' "No error" sends the prompt for the next buffer, while "Finished" and "Error in
        ' Calibration" end calibration with their messages. Any other Excep value does nothing
        ' beyond raising the electrode.
        Select Case Excep
            Case "No error"
                PrintText(" " + CStr(FindResource("pH28")) + " " + vbNewLine + " " + CStr(FindResource("pH29")))
            Case "Finished"
                IsCalibrating = False
                PrintText(" " + CStr(FindResource("pH30")) + " " + vbNewLine + " " + CStr(FindResource("pH31")))
            Case "Error in Calibration"
                IsCalibrating = False
                PrintText(" " + CStr(FindResource("pH32")))
        End Select
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RemoveButton.Click
        ' The parent must be a Panel; otherwise CType throws InvalidCastException.
        CType(Me.Parent, Panel).Children.Remove(Me)
    End Sub

End Class
