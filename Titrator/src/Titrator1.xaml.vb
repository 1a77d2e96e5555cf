' Draws a motorized buret as a WPF control that dispenses titrant, shows the dispensed volume and
' can be dragged around a canvas. Dispensing runs UpStoryboard, which moves the piston; on every
' tick the clock's progress is turned into TitrantVolume from buretVolume and the refill count in
' filled, and a refill drains the display back to zero and adds one to filled. Titrator1_Loaded
' builds that storyboard and the titrant list, and it runs again whenever scale or the buret
' volume changes, so it must stand repeated calls. TitrationStatus ("Run", "Pause", "Fill") and
' locked decide which buttons, drags and popups are allowed, and chosen settings are kept with
' SaveSetting under "lab11".
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class Titrator1

    Public Shared TableTopProperty As DependencyProperty = DependencyProperty.Register("TableTop", GetType(Double), GetType(Titrator1))
    Public Property TableTop As Double
        Get
            Return GetValue(TableTopProperty)
        End Get
        Set(value As Double)
            SetValue(TableTopProperty, value)
        End Set
    End Property

    Public Shared scaleProperty As DependencyProperty = DependencyProperty.Register("Scale", GetType(Double), GetType(Titrator1))
    Public Property scale As Double
        Get
            Return GetValue(scaleProperty)
        End Get
        Set(value As Double)
            SetValue(scaleProperty, value)
            ' Only a set through this wrapper resizes and rebuilds, because WPF bindings and
            ' styles write the dependency property directly and skip these lines. The control
            ' keeps a 1:2 aspect, so scale 2 gives 150 by 300.
            Me.Width = 75 * scale
            Me.Height = 150 * scale
            ' Rerunning the Loaded handler fits vb1 to the new size and rebuilds the storyboard.
            ' It also moves the control back to Left 0.
            Titrator1_Loaded(tit, Nothing)
        End Set
    End Property


    Public Shared buretVolumeProperty As DependencyProperty = DependencyProperty.Register("BuretVolume", GetType(Integer), GetType(Titrator1))
    Public Property buretVolume As Integer
        Get
            Return GetValue(buretVolumeProperty)
        End Get
        Set(value As Integer)
            SetValue(buretVolumeProperty, value)
            ' Only 5, 10 and 20 mL map to widths, and any other value leaves PistonWidth and
            ' BuretWidth unchanged. BuretVolumeCombobox_SelectionChanged repeats this table, so a
            ' change must be made in both places.
            Select Case value
                Case 5
                    PistonWidth = 10
                    BuretWidth = 12
                Case 10
                    PistonWidth = 12
                    BuretWidth = 14
                Case 20
                    PistonWidth = 15
                    BuretWidth = 17
            End Select
        End Set
    End Property

    Public Shared PistonWidthProperty As DependencyProperty = DependencyProperty.Register("PistonWidth", GetType(Double), GetType(Titrator1))
    Public Property PistonWidth As Double
        Get
            Return GetValue(PistonWidthProperty)
        End Get
        Set(value As Double)
            SetValue(PistonWidthProperty, value)
        End Set
    End Property

    Public Shared BuretWidthProperty As DependencyProperty = DependencyProperty.Register("BuretWidth", GetType(Double), GetType(Titrator1))
    Public Property BuretWidth As Double
        Get
            Return GetValue(BuretWidthProperty)
        End Get
        Set(value As Double)
            SetValue(BuretWidthProperty, value)
        End Set
    End Property

    Public Shared TitrantVolumeProperty As DependencyProperty = DependencyProperty.Register("TitrantVolume", GetType(Double), GetType(Titrator1))
    ''' <summary>
    ''' Holds the volume at the last dispensing tick, and the drain handler counts TitrantVolume
    ''' down from it to zero.
    ''' </summary>
    Private dispensedVolume As Double

    Public Property TitrantVolume As Double
        Get
            Return GetValue(TitrantVolumeProperty)
        End Get
        Set(value As Double)
            SetValue(TitrantVolumeProperty, value)

        End Set
    End Property

    'Tip position
    Public Shared tipPositionProperty As DependencyProperty = DependencyProperty.Register("TipPosition", GetType(Point), GetType(Titrator1))
    Public Property tipPosition As Point

        Get
            Return GetValue(tipPositionProperty)
        End Get
        Set(value As Point)
            SetValue(tipPositionProperty, value)

        End Set
    End Property

    'Titrant Molarity

    Public Shared TitrantMolarityProperty As DependencyProperty = DependencyProperty.Register("(TitrantMolarity", GetType(String), GetType(Titrator1))
    Public Property TitrantMolarity As String
        Get
            Return GetValue(TitrantMolarityProperty)
        End Get
        Set(value As String)
            SetValue(TitrantMolarityProperty, value)

        End Set
    End Property

    'TitrantType : HCl, KOH, NH3, Ce(IV), KMnO4

    Public Shared TitrantTypeProperty As DependencyProperty = DependencyProperty.Register("(TitrantType", GetType(String), GetType(Titrator1))
    Public Property TitrantType As String
        Get
            Return GetValue(TitrantTypeProperty)
        End Get
        Set(value As String)
            SetValue(TitrantTypeProperty, value)
        End Set
    End Property


    'Various Titration Statuses (Fill, Pause, Run)
    Public Shared TitrationStatusProperty As DependencyProperty = DependencyProperty.Register("TitrationStatus", GetType(String), GetType(Titrator1))
    ''' <summary>
    ''' Compared as the exact strings "Run", "Pause" and "Fill" throughout, so any other spelling
    ''' matches no branch.
    ''' </summary>
    Public Property TitrationStatus As String
        Get
            Return GetValue(TitrationStatusProperty)
        End Get
        Set(value As String)
            SetValue(TitrationStatusProperty, value)
        End Set
    End Property


    Public Shared lockedProperty As DependencyProperty = DependencyProperty.Register("locked", GetType(Boolean), GetType(Titrator1))
    Public Property locked As Boolean
        Get
            Return GetValue(lockedProperty)
        End Get
        Set(value As Boolean)
            SetValue(lockedProperty, value)
            ' Unlocking retracts the tubing, runs the drain storyboard and turns the valve red
            ' unless a run is in progress. In either case the refill count restarts, and the
            ' control can be removed but not started.
            If value = False Then
                If TitrationStatus <> "Run" Then
                    Dim sm As Storyboard = Me.FindResource("TubingUpStory")
                    sm.Begin()
                    DownStoryboard.Begin()
                    valve.Fill = Brushes.Red
                End If
                filled = 0
                StartButton.IsEnabled = False
                RemoveButton.Visibility = Windows.Visibility.Visible
            Else
                ' TubingDownStory runs only when the curve's end point is exactly (0, 100), and
                ' any other position is left as it is.
                If TubingBez.Point3 = New Point(0, 100) Then
                    Dim sm As Storyboard = Me.FindResource("TubingDownStory")
                    sm.Begin()
                End If
                StartButton.IsEnabled = True
                RemoveButton.Visibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property



    Private MousePosition As Point
    Private currentPosition As Point
    Private MousePosition1 As Point
    Private currentPosition1 As Point
    Private dragging As Boolean
    Private isdragging As Boolean
    '  End Drag Properties


    Private xx As Double
    ''' <summary>
    ''' With xx, this holds the control's Canvas Left and Top during a drag. Both keep their last
    ''' values when the attached property is unset (NaN).
    ''' </summary>
    Private yy As Double

    'Filling processor
    Private filled As Short = 0
    ''' <summary>
    ''' Set just before Molarity_TextChanged rewrites the box itself, so the TextChanged event
    ''' raised by that rewrite is passed over instead of being validated again.
    ''' </summary>
    Private ignoreTextChange As Boolean

    ''' <summary>
    ''' Order matters, because TitrantCombobox indexes and the SelectedIndex values in ChangeType
    ''' follow this list.
    ''' </summary>
    Private Titrants As New List(Of String) From {"HCl", "KOH", "NH3", "Ce(IV)", "KMnO4"}
    ''' <summary>
    ''' Created once and reused by every rerun of Titrator1_Loaded, so pause, resume and speed
    ''' changes always act on the same storyboard.
    ''' </summary>
    Private UpStoryboard As New Storyboard



    Public Sub New()
        Me.InitializeComponent()

    End Sub


    Sub Titrator1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Makes the control its own binding source, so bindings without an explicit source read
        ' its dependency properties.
        Me.DataContext = Me

        ' Every run resets Left to 0. A caller that must keep the position, such as the
        ' buret-volume handler, saves and restores it.
        Canvas.SetLeft(Me, 0)
        vb1.Width = Me.Width
        vb1.Height = Me.Height

        ' Pause stays available on load only while the control is locked.
        If locked = False Then
            PauseButton.IsEnabled = False

        End If

        ResumeButton.IsEnabled = False
        DownButton.IsEnabled = False
        StartButton.IsEnabled = False


        ' Reads the slider speed saved by StartButton_Click. An empty or unparsable value leaves
        ' the slider as it is.
        Dim savedSpeed As String = GetSetting("lab11", "Defaults", "slidervalue", "")
        Dim speed As Double
        If Double.TryParse(savedSpeed, speed) Then Slider1.Value = speed
        ' Clearing the items drops the selection to -1, which TitrantCombobox_SelectionChanged
        ' ignores. The matching titrant is selected again in the loop below.
        TitrantCombobox.Items.Clear()

        Dim titrant As String = ""
        For i As Short = 0 To Titrants.Count - 1
            Dim tb As New TextBlock
            TitrantCombobox.Items.Add(tb)

            ' The item at i was added just above, so the index is valid. Selecting it raises the
            ' selection handler, which recolours the buret and saves the type.
            If TitrantType = Titrants(i) Then
                TitrantCombobox.SelectedIndex = i
            End If

            titrant = Titrants(i)
            ' Digits are drawn as 8-point subscripts and other characters at 12 points, so "KMnO4"
            ' shows its 4 lowered and "Ce(IV)" gets no subscript.
            For j As Short = 0 To titrant.Length - 1
                Dim character As String = titrant.Substring(j, 1)
                If IsNumeric(character) Then

                    Dim ra As New Run
                    ra.Text = character
                    ra.BaselineAlignment = BaselineAlignment.Subscript
                    ra.FontSize = 8
                    tb.Inlines.Add(ra)
                Else
                    Dim ra As New Run
                    ra.Text = character
                    ra.FontSize = 12
                    ra.BaselineAlignment = BaselineAlignment.Baseline
                    tb.Inlines.Add(ra)
                End If
            Next

        Next

        Dim transprogress As New ThicknessAnimation

        ' The piston's top margin moves from -10 to -50, which is 40 units for a full stroke.
        transprogress.To = New Thickness(0, -50, 0, 0)
        transprogress.From = New Thickness(0, -10, 0, 0)

        ' Duration is 60 seconds per mL at speed ratio 1, so 5 mL takes 300 s and 20 mL takes 1200
        ' s. Other volumes set neither the duration nor the combo index.
        Select Case buretVolume
            Case 5
                BuretVolumeCombobox.SelectedIndex = 0
                transprogress.Duration = TimeSpan.FromSeconds(300)
            Case 10
                BuretVolumeCombobox.SelectedIndex = 1
                transprogress.Duration = TimeSpan.FromSeconds(600)
            Case 20
                BuretVolumeCombobox.SelectedIndex = 2
                transprogress.Duration = TimeSpan.FromSeconds(1200)
        End Select

        ' A rerun replaces the animation and handlers of the run before, so each is there once.
        UpStoryboard.Children.Clear()
        UpStoryboard.Children.Add(transprogress)
        Storyboard.SetTargetProperty(transprogress, New PropertyPath("Margin"))
        Storyboard.SetTarget(transprogress, PistonVBox)

        'Titration Up Storyboard
        RemoveHandler UpStoryboard.Completed, AddressOf UpStoryboard_Completed
        AddHandler UpStoryboard.Completed, AddressOf UpStoryboard_Completed
        RemoveHandler UpStoryboard.CurrentTimeInvalidated, AddressOf Upstoryboard_CurrentTimeInvalidated
        AddHandler UpStoryboard.CurrentTimeInvalidated, AddressOf Upstoryboard_CurrentTimeInvalidated

    End Sub

    Private Sub Upstoryboard_CurrentTimeInvalidated(sender As Object, e As EventArgs)
        ' The sender is the storyboard's clock. CurrentProgress is Nothing while the clock is
        ' inactive, and then nothing is updated.
        Dim clock As Clock = sender
        If clock.CurrentProgress IsNot Nothing Then
            ' Volume counts the whole strokes already done plus the current one. With a 10 mL
            ' buret, filled 2 and progress 0.5, it is 10 × 2.5 = 25, shown as "25.000".
            TitrantVolume = Me.buretVolume * (filled + clock.CurrentProgress)
            ' Kept so the drain handler can count down from the last dispensed amount.
            dispensedVolume = TitrantVolume

            mL.Text = dispensedVolume.ToString("00.000")
            StartButton.IsEnabled = False
            ' Past 40 mL dispensing stops and the status becomes Pause. A 20 mL buret with filled
            ' 2 starts at 40 and stops on its first tick above that.
            If TitrantVolume > 40 Then
                TitrationStatus = "Pause"
                UpStoryboard.Stop()
            End If

        End If
    End Sub

    Private Sub Molarity_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Takes the current culture's currency decimal separator as the one separator allowed.
        Dim dec As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        Dim tb As TextBox = TryCast(sender, TextBox)
        ' This event came from the handler's own rewrite of Text, so it is consumed once and the
        ' flag is cleared.
        If ignoreTextChange Then
            ignoreTextChange = False
            e.Handled = True
        Else
            ' Only the first change is examined, so at least one must be present. Its offset and
            ' added length locate the inserted text within the new Text.
            Dim tc As TextChange = e.Changes.ElementAt(0)
            Dim added = tc.AddedLength
            Dim start = tc.Offset
            Dim s = tb.Text.Split(New Char() {dec})
            ' More than two parts means a second separator, as in "0.1.5". The inserted text is
            ' removed again, and the event raised by that rewrite is skipped.
            If s.Count > 2 Then
                ignoreTextChange = True
                tb.Text = tb.Text.Remove(start, added)
                TitrantMolarity = DirectCast(sender, TextBox).Text

                Return
            End If
            ' The inserted text is kept only if it is numeric or is the separator itself. A deletion
            ' inserts nothing and is kept.
            If added > 0 And (Not IsNumeric(tb.Text.Substring(start, added))) And Not (tb.Text.Substring(start, added) = dec) Then
                ignoreTextChange = True
                tb.Text = tb.Text.Remove(start, added)


            End If
        End If
        ' Also reached after a skipped rewrite event, so the property ends up holding the
        ' corrected text.
        TitrantMolarity = DirectCast(sender, TextBox).Text
    End Sub


    Private Sub titrant_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Expects a selection between 0 and 4, since the index goes straight into Titrants.
        TitrantType = Titrants(DirectCast(sender, ComboBox).SelectedIndex)
        ChangeType()
    End Sub

    Sub ChangeType()

        ' Setting TitrantCombobox to the index it already has raises no selection change. When the
        ' index differs, the selection handler runs ChangeType once more and stops at the equal
        ' index. An unlisted type keeps the previous colours.
        Select Case TitrantType
            Case "HCl"
                Me.titType.Background = Brushes.Yellow
                Me.buret.Fill = Brushes.Yellow
                Me.titType.Foreground = Brushes.Black
                TitrantCombobox.SelectedIndex = 0
            Case "KOH"
                Me.titType.Background = Brushes.IndianRed
                Me.buret.Fill = Brushes.IndianRed
                Me.titType.Foreground = Brushes.White
                TitrantCombobox.SelectedIndex = 1
            Case "NH3"
                Me.titType.Background = Brushes.LightCoral
                Me.buret.Fill = Brushes.LightCoral
                Me.titType.Foreground = Brushes.White
                TitrantCombobox.SelectedIndex = 2
            Case "Ce(IV)"
                Me.titType.Background = Brushes.SkyBlue
                Me.buret.Fill = Brushes.SkyBlue
                Me.titType.Foreground = Brushes.Black
                TitrantCombobox.SelectedIndex = 3
            Case "KMnO4"
                Me.titType.Background = Brushes.Maroon
                Me.buret.Fill = Brushes.Maroon
                Me.titType.Foreground = Brushes.White
                TitrantCombobox.SelectedIndex = 4

        End Select
        Dim s As String = TitrantMolarity & " M " & TitrantType
        ' Clearing Text also removes the inlines from the previous call, so the label is rebuilt
        ' rather than added to.
        titType.Text = ""
        For i As Short = 0 To s.Length - 1

            Dim character As String = s.Substring(i, 1)
            ' Digits after the molarity are drawn as subscript. For example, "0.100 M NH3" keeps
            ' 0.100 on the baseline and subscripts the 3.
            If IsNumeric(character) And i >= Len(TitrantMolarity) Then
                Dim r As New Run
                r.Text = character
                r.BaselineAlignment = BaselineAlignment.Subscript
                r.FontSize = 6
                titType.Inlines.Add(r)

            Else
                Dim r As New Run
                r.Text = character
                r.FontSize = 10

                r.BaselineAlignment = BaselineAlignment.Baseline
                titType.Inlines.Add(r)

            End If
        Next

        titType.TextAlignment = TextAlignment.Center
    End Sub

    Private Sub downstoryboard_CurrentTimeInvalidated(sender As Object, e As EventArgs)
        Dim clock As Clock = sender
        If clock.CurrentProgress IsNot Nothing Then
            ' Counts down linearly from dispensedVolume to zero, so 12 mL at progress 0.25 shows
            ' 9.000.
            TitrantVolume = dispensedVolume - clock.CurrentProgress * dispensedVolume
            mL.Text = TitrantVolume.ToString("00.000")
        End If
    End Sub


    Private Sub Titrator1_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDoubleClick


        ' While the buret specification popup is open, a double-click does nothing. Otherwise help
        ' opens unless a run is in progress.
        If Me.BuretSpec.IsOpen = True Then


        ElseIf TitrationStatus <> "Run" Then
            Me.helpCanvas.IsOpen = True
        End If
    End Sub

    Private Sub Titrator1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDown

        ' No drag starts while a popup is open or during a run.
        If Me.helpCanvas.IsOpen = True Or Me.BuretSpec.IsOpen = True Then
            'Do nothing
        Else
            If TitrationStatus = "Run" Then
                Exit Sub
            End If

            isdragging = True

            ' Stores the press point relative to the control, and MouseMove measures the pointer
            ' from it.
            MousePosition1 = e.GetPosition(DirectCast(sender, Titrator1))
            ' The drag starts from where the control stands.
            If Not Double.IsNaN(Canvas.GetLeft(Me)) Then xx = Canvas.GetLeft(Me)
            If Not Double.IsNaN(Canvas.GetTop(Me)) Then yy = Canvas.GetTop(Me)
            ' Capturing keeps move and release events coming here even when the pointer leaves the
            ' control.
            Me.CaptureMouse()


        End If
    End Sub

    Private Sub Titrator1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If isdragging Then
            ' Raised to z-index 10 while dragging and set back to 3 on release.
            Panel.SetZIndex(Me, 10)
            currentPosition1 = e.GetPosition(g1)
            ' Adds the pointer's offset from the press point, measured in g1's coordinates, so the
            ' grabbed spot follows the pointer.
            xx = xx + currentPosition1.X - MousePosition1.X
            yy = yy + currentPosition1.Y - MousePosition1.Y

            ' Left is kept between 0 and 1900, while Top is not limited.
            If xx > 1900 Then
                xx = 1900
            End If
            If xx < 0 Then
                xx = 0
            End If
            Canvas.SetLeft(DirectCast(sender, Titrator1), xx)
            Canvas.SetTop(DirectCast(sender, Titrator1), yy)

        End If
    End Sub

    Private Sub Titrator1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        ' Capture is released on every button-up, even when no drag took place.
        ReleaseMouseCapture()
        If isdragging Then
            Panel.SetZIndex(Me, 3)
        End If
        isdragging = False
    End Sub


    Private Sub StartButton_Click(sender As Object, e As RoutedEventArgs) Handles StartButton.Click
        ' No new stroke starts above 35 mL, which keeps it apart from the 40 mL stop in the tick
        ' handler.
        If TitrantVolume > 35 Then Exit Sub
        PauseButton.IsEnabled = True
        TitrationStatus = "Run"
        ' Begin restarts the stroke at progress 0, so the volume resumes from buretVolume ×
        ' filled.
        UpStoryboard.Begin()
        ' The speed ratio is applied after Begin and stored for the next load.
        UpStoryboard.SetSpeedRatio(Slider1.Value)
        SaveSetting("lab11", "Defaults", "slidervalue", Slider1.Value)
    End Sub


    Private Sub PauseButton_Click(sender As Object, e As RoutedEventArgs) Handles PauseButton.Click

        TitrationStatus = "Pause"
        PauseButton.IsEnabled = False
        ResumeButton.IsEnabled = True

        ' Pause keeps the clock's progress, so Resume continues the same stroke and volume.
        UpStoryboard.Pause()
    End Sub

    Private Sub RemoveButton_Click(sender As Object, e As RoutedEventArgs) Handles RemoveButton.Click
        ' The parent must be a Panel, and the control removes itself from it.
        CType(Me.Parent, Panel).Children.Remove(Me)
    End Sub

    ''' <summary>
    ''' Runs when the piston reaches the end of its stroke, and from then on only a refill is
    ''' offered.
    ''' </summary>
    Private Sub UpStoryboard_Completed(sender As Object, e As EventArgs)

        DownButton.IsEnabled = True
        PauseButton.IsEnabled = False
        ResumeButton.IsEnabled = False
    End Sub

    Private Sub DownStoryboard_Completed(sender As Object, e As EventArgs)
        ' Ends a refill. The valve colour changes, the status returns to Fill, and Start comes
        ' back only while the control is locked.
        valve.Fill = Brushes.Bisque

        dispensedVolume = dispensedVolume - filled * buretVolume
        DownButton.IsEnabled = False
        PauseButton.IsEnabled = False
        ResumeButton.IsEnabled = False
        If locked Then StartButton.IsEnabled = True
        ' The next dispense sets dispensedVolume again from its first tick.
        dispensedVolume = 0
        TitrationStatus = "Fill"


    End Sub

    Private Sub ResumeButton_Click(sender As Object, e As RoutedEventArgs) Handles ResumeButton.Click

        TitrationStatus = "Run"

        PauseButton.IsEnabled = True
        ResumeButton.IsEnabled = False


        UpStoryboard.Resume()
    End Sub

    Private Sub tTDownStoryboard_Completed(sender As Object, e As EventArgs)

    End Sub


    Private Sub tTUpStoryboard_Completed(sender As Object, e As EventArgs)

    End Sub

    Private Sub DownButton_Click(sender As Object, e As RoutedEventArgs) Handles DownButton.Click

        TitrationStatus = "Fill"


        ' Each refill adds one whole buret to the count, so with a 5 mL buret the second stroke
        ' shows 5 to 10 mL.
        filled += 1

    End Sub

    Private Sub Slider1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider1.ValueChanged
        ' Applied to the running storyboard at once, so the speed can change mid-stroke.
        UpStoryboard.SetSpeedRatio(Slider1.Value)


    End Sub

    Private Sub StartButton_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles StartButton.PreviewMouseDown

        ' The status is already Run when the press begins, before Click fires, unless Click refuses
        ' the start past 35 mL.
        If TitrantVolume > 35 Then Exit Sub
        TitrationStatus = "Run"

    End Sub

    Private Sub btnCloseHelp_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnCloseHelp.MouseDown

        helpCanvas.IsOpen = False

        ' Marking the press handled keeps it from reaching the control's own MouseDown handler,
        ' where it would start a drag.
        e.Handled = True

    End Sub

    Private Sub TitrantCombobox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TitrantCombobox.SelectionChanged

        ' Index -1 comes from Items.Clear in Titrator1_Loaded and is ignored.
        If TitrantCombobox.SelectedIndex = -1 Then Exit Sub
        TitrantType = Titrants(TitrantCombobox.SelectedIndex)
        ChangeType()
        SaveSetting("lab11", "Defaults", "titranttype", TitrantType)
    End Sub


    Sub BuretVolumeCombobox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles BuretVolumeCombobox.SelectionChanged
        Dim combo As ComboBox = sender
        ' Saved before the rerun of Titrator1_Loaded, which sets Left to 0.
        Dim left = Canvas.GetLeft(Me)
        Select Case combo.SelectedIndex

            Case 0
                buretVolume = 5
                PistonWidth = 10
                BuretWidth = 12
            Case 1
                buretVolume = 10
                PistonWidth = 12
                BuretWidth = 14
            Case 2
                buretVolume = 20


                PistonWidth = 15
                BuretWidth = 17
        End Select
        ' Rebuilds the stroke duration for the new volume. It also sets this combo to the index it
        ' already has, which raises no further change.
        Titrator1_Loaded(sender, e)
        Canvas.SetLeft(Me, left)
        SaveSetting("lab11", "Defaults", "buretvolume", buretVolume)
    End Sub

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click

        BuretSpec.IsOpen = False
        ' Molarity is saved only when the popup is confirmed, not on each keystroke.
        SaveSetting("lab11", "Defaults", "titrantmolarity", TitrantMolarity)

    End Sub

    Private Sub buret_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles buret.MouseRightButtonDown
        ' The specification popup opens only while the control is unlocked.
        If locked Then Exit Sub
        BuretSpec.IsOpen = True

    End Sub



End Class
