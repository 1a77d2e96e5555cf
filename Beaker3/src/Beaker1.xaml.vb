' A beaker control that sits on a canvas and holds one solution. Its settings are dependency
' properties, and the control is its own DataContext, so the XAML binds straight to them. On load
' it reads the compounds in AcidBase.xml into a compound list grouped under disabled Acids, Bases
' and Cations header rows, and it fills a colour list from the Colors class. Choosing a compound,
' pressing OK or loading with no stored reading sets pHValue: CalculatemV is used for rows whose
' type is "redox", and CalculatepH is used otherwise. CalculatepH reads the compound's K constants
' and scans pH 0..14 for a sign change. Mouse handlers drag the beaker and open its popups unless
' Locked is set, and two text handlers filter the numbers typed into the popup.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Xml

Public Class Beaker1
    Inherits UserControl

    ''' <summary>
    ''' Set by MouseDown and cleared by MouseUp. MouseMove moves the beaker only while it is set.
    ''' </summary>
    Dim isdragging As Boolean
    ''' <summary>
    ''' The grab point relative to the sender at MouseDown. Each move adds the pointer's offset from
    ''' this point to xx and yy.
    ''' </summary>
    Dim MousePosition As Point
    Dim currentPosition As Point
    ''' <summary>
    ''' The left and top edges the beaker is placed at while dragging. They build up across
    ''' MouseMove events.
    ''' </summary>
    Dim xx, yy As Double

    ''' <summary>
    ''' compType, comps and tTips are parallel lists: index i in each describes row i of
    ''' compCombobox. Header rows have "" in compType and tTips. compType holds the XML Name text,
    ''' which is checked against "redox"; tTips holds the Valance text.
    ''' </summary>
    Dim compType As New List(Of String)
    Dim ignoreTextChange As Boolean
    Dim btnClose As New TextBlock
    ''' <summary>
    ''' The last enabled compound row that was chosen. Selecting a header row puts the selection
    ''' back to this index.
    ''' </summary>
    Dim indx As Short
    Dim comps As New List(Of String)
    Dim tTips As New List(Of String)

    ''' <summary>
    ''' The Y position of the table surface. A drag starts with the top edge at TableTop minus
    ''' Height, so the beaker begins on the table.
    ''' </summary>
    Public Shared TableTopProperty As DependencyProperty = _
    DependencyProperty.Register("TableTop", GetType(Double), GetType(Beaker1))

    Public Property TableTop() As Double
        Get
            Return GetValue(TableTopProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(TableTopProperty, value)
        End Set
    End Property

    Public Shared scaleProperty As DependencyProperty = _
    DependencyProperty.Register("Scale", GetType(Double), GetType(Beaker1))

    ''' <summary>
    ''' Setting the scale resizes the control to a 30 by 30 square times the scale, so 4 gives 120
    ''' by 120. It then reruns Beaker_Loaded, which rebuilds every list and combo box at the new
    ''' size.
    ''' </summary>
    Public Property scale() As Double
        Get
            Return GetValue(scaleProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(scaleProperty, value)
            Me.Width = 30 * scale
            Me.Height = 30 * scale
            Beaker_Loaded(Beaker, Nothing)
        End Set
    End Property
    Public Shared SolutionVolumeProperty As DependencyProperty = _
   DependencyProperty.Register("SolutionVolume", GetType(String), GetType(Beaker1))

    ''' <summary>
    ''' Stored as text but multiplied with Molarity1 in both calculations through implicit
    ''' conversion, so it must hold a number in the current culture's format. The volume box stores
    ''' "0" when it is emptied.
    ''' </summary>
    Public Property SolutionVolume() As String
        Get
            Return GetValue(SolutionVolumeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(SolutionVolumeProperty, value)

        End Set
    End Property

    Public Shared LockedProperty As DependencyProperty = _
   DependencyProperty.Register("locked", GetType(Boolean), GetType(Beaker1))
    Public Property Locked() As Boolean
        Get
            Return Me.GetValue(LockedProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(LockedProperty, value)
            ' Locked also blocks dragging, double-clicks and right-clicks. Here it only hides the
            ' remove button.
            RemoveBeaker.Visibility = If(value, Windows.Visibility.Hidden, Windows.Visibility.Visible)
        End Set
    End Property

    Public Shared ElectrodeTypeProperty As DependencyProperty = _
   DependencyProperty.Register("ElectrodeType", GetType(Integer), GetType(Beaker1))
    Public Property electrodeType() As Integer
        Get
            Return Me.GetValue(ElectrodeTypeProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(ElectrodeTypeProperty, value)
        End Set
    End Property

    Public Shared stirSolutionProperty As DependencyProperty = _
   DependencyProperty.Register("stirSolution", GetType(Boolean), GetType(Beaker1))

    Public Property stirSolution() As Boolean
        Get
            Return Me.GetValue(stirSolutionProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(stirSolutionProperty, value)
            ' The still and stirred solution shapes are swapped rather than restyled, and the
            ' stirring bar is shown only while stirring.
            If stirSolution = True Then
                Sol.Visibility = Windows.Visibility.Hidden
                stirredSol.Visibility = Windows.Visibility.Visible
                stirringBar.Visibility = Windows.Visibility.Visible
            Else
                Sol.Visibility = Windows.Visibility.Visible
                stirredSol.Visibility = Windows.Visibility.Hidden
                stirringBar.Visibility = Windows.Visibility.Hidden
            End If

        End Set
    End Property
    Public Shared SolutionProperty As DependencyProperty = _
DependencyProperty.Register("Solution", GetType(Boolean), GetType(Beaker1))

    Public Property Solution() As Boolean
        Get
            Return Me.GetValue(SolutionProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(SolutionProperty, value)
        End Set
    End Property

    Public Shared pHValueProperty As DependencyProperty = _
    DependencyProperty.Register("pHValue", GetType(String), GetType(Beaker1))

    Public Property pHValue() As String
        Get
            Return GetValue(pHValueProperty)
        End Get
        Set(ByVal value As String)
            SetValue(pHValueProperty, value)
        End Set
    End Property

    Public Shared ComponentBaseProperty As DependencyProperty = _
    DependencyProperty.Register("ComponentBase", GetType(String), GetType(Beaker1))

    Public Property ComponentBase() As String
        Get
            Return GetValue(ComponentBaseProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ComponentBaseProperty, value)
        End Set
    End Property

    Public Shared BaseTypeProperty As DependencyProperty = _
    DependencyProperty.Register("BaseType", GetType(String), GetType(Beaker1))

    Public Property BaseType() As String
        Get
            Return GetValue(BaseTypeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(BaseTypeProperty, value)
        End Set
    End Property

    Public Shared solutionColorProperty As DependencyProperty = _
DependencyProperty.Register("solutionColor", GetType(String), GetType(Beaker1))

    Public Property solutionColor() As String
        Get
            Return GetValue(solutionColorProperty)
        End Get
        Set(ByVal value As String)
            SetValue(solutionColorProperty, value)
            ' Accepts any string ColorConverter can parse, such as a Colors name. An unparseable
            ' string throws. Both shapes are filled so that the colour stays the same when
            ' stirring is toggled.
            stirredSol.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(value))
            Sol.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(value))
        End Set
    End Property

    Public Shared Molarity1Property As DependencyProperty = _
DependencyProperty.Register("Molarity1", GetType(String), GetType(Beaker1))

    Public Property Molarity1() As String
        Get
            Return GetValue(Molarity1Property)
        End Get
        Set(ByVal value As String)
            SetValue(Molarity1Property, value)
        End Set
    End Property
    Public Shared Molarity2Property As DependencyProperty = _
DependencyProperty.Register("Molarity2", GetType(String), GetType(Beaker1))

    Public Property Molarity2() As String
        Get
            Return GetValue(Molarity2Property)

        End Get
        Set(ByVal value As String)
            SetValue(Molarity2Property, value)
        End Set
    End Property

    Public Shared component1Property As DependencyProperty = _
DependencyProperty.Register("Component1", GetType(String), GetType(Beaker1))

    ''' <summary>
    ''' Matched against AbbreviatedName in AbbreviatedName in AcidBase.xml by CalculatepH. The
    ''' values "Buffer7.00" and "Buffer4.01" mark buffer beakers, which have a fixed pH, their own
    ''' popup and a fixed colour, and cannot be removed.
    ''' </summary>
    Public Property component1() As String
        Get
            Return GetValue(component1Property)
        End Get
        Set(ByVal value As String)
            SetValue(component1Property, value)
        End Set
    End Property
    Public Shared component2Property As DependencyProperty = _
DependencyProperty.Register("Component2", GetType(String), GetType(Beaker1))

    Public Property component2() As String
        Get
            Return GetValue(component2Property)
        End Get
        Set(ByVal value As String)
            SetValue(component2Property, value)
        End Set
    End Property

    Public Shared ExcessVolumeProperty As DependencyProperty = _
DependencyProperty.Register("ExcessVolume", GetType(String), GetType(Beaker1))

    Public Property ExcessVolume() As String
        Get
            Return GetValue(ExcessVolumeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ExcessVolumeProperty, value)
        End Set
    End Property

    Public Shared ComponentTypeProperty As DependencyProperty = _
DependencyProperty.Register("ComponentType", GetType(String), GetType(Beaker1))

    ''' <summary>
    ''' Written by CalculatepH with the Valance text of the matched compound, such as A1, A2, A3 or
    ''' B1. That text decides how many K constants are read.
    ''' </summary>
    Public Property ComponentType() As String
        Get
            Return GetValue(ComponentTypeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ComponentTypeProperty, value)
        End Set
    End Property
    Public Shared FullNameProperty As DependencyProperty = _
DependencyProperty.Register("FullName", GetType(String), GetType(Beaker1))

    Public Property FullName() As String
        Get
            Return GetValue(FullNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(FullNameProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Runs on Loaded and again on every scale change, so it clears the shared lists before
    ''' refilling them. It saves pHValue and ExcessVolume and puts them back after the compound list
    ''' is built.
    ''' </summary>
    Public Sub Beaker_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DataContext = Me
        vb3.Width = Width
        vb3.Height = Height

        comps.Clear()
        compType.Clear()
        tTips.Clear()
        Dim acids As New List(Of String)
        Dim bases As New List(Of String)
        Dim cations As New List(Of String)
        Dim acidTypes As New List(Of String)
        Dim baseTypes As New List(Of String)
        Dim cationTypes As New List(Of String)
        Dim ttipA As New List(Of String)
        Dim ttipB As New List(Of String)
        Dim ttipCat As New List(Of String)
        ' ReadToFollowing only moves forward. Each Compound must therefore list AbbreviatedName,
        ' Name, Charge and Valance in that order, or the reads run on into the next compound.
        Dim reader As XmlReader = New XmlTextReader("AcidBase.xml")
        While reader.ReadToFollowing("Compound")
            reader.ReadToFollowing("AbbreviatedName")

            Dim abbreviation As String = reader.ReadString()
            reader.ReadToFollowing("Name")
            Dim name As String = reader.ReadString()
            reader.ReadToFollowing("Charge")
            Dim charge As String = reader.ReadString()
            reader.ReadToFollowing("Valance")
            Dim valence As String = reader.ReadString()
            ' Charges "-", "2-" and "3-" go to acids, "+" goes to bases and "cat" goes to cations.
            ' A compound with any other charge text gets no row.
            Select Case charge
                Case "-", "2-", "3-"
                    acids.Add(abbreviation)
                    acidTypes.Add(name)
                    ttipA.Add(valence)
                Case "+"
                    bases.Add(abbreviation)
                    baseTypes.Add(name)
                    ttipB.Add(valence)
                Case "cat"
                    cations.Add(abbreviation)
                    cationTypes.Add(name)
                    ttipCat.Add(valence)
            End Select
        End While
        reader.Close()
        If Me.component1 = "Buffer7.00" Or Me.component1 = "Buffer4.01" Then
            RemoveBeaker.IsEnabled = False
        End If
        ' Row layout: "Acids" is row 0, then the acids, then "Bases", then the bases, then
        ' "Cations", then the cations. With 3 acids and 2 bases, the bases are rows 5 and 6 and
        ' "Cations" is row 7.
        comps.Add("Acids")
        compType.Add("")
        tTips.Add("")
        comps.AddRange(acids)
        compType.AddRange(acidTypes)
        tTips.AddRange(ttipA)
        comps.Add("Bases")
        compType.Add("")
        tTips.Add("")
        comps.AddRange(bases)
        compType.AddRange(baseTypes)
        tTips.AddRange(ttipB)
        comps.Add("Cations")
        compType.Add("")
        tTips.Add("")
        comps.AddRange(cations)
        compType.AddRange(cationTypes)
        tTips.AddRange(ttipCat)
        ' Taking btnClose off canvas1 keeps the remove handle from being added twice when this
        ' method runs again.
        canvas1.Children.Remove(btnClose)
        AddHandler btnClose.MouseDown, AddressOf btnClose_MouseDown
        ' Selecting component1's row below runs compCombobox_SelectionChanged, which resets
        ' ExcessVolume and recomputes pHValue; both are put back once the list is filled.
        Dim reading As String = pHValue
        Dim excess As String = ExcessVolume
        If compCombobox.Items.Count > 0 Then compCombobox.Items.Clear()
        Dim s As String = ""
        For i As Short = 0 To comps.Count - 1
            Dim txtbx As New TextBlock
            compCombobox.Items.Add(txtbx)
            txtbx.ToolTip = tTips.Item(i)
            ' Header rows are disabled, and compCombobox_SelectionChanged uses that flag to refuse
            ' them as a choice.
            If comps.Item(i) = "Acids" Or comps.Item(i) = "Bases" Or comps.Item(i) = "Cations" Then
                txtbx.Text = comps.Item(i)
                txtbx.Background = Brushes.Pink
                txtbx.FontSize = 12
                txtbx.IsEnabled = False
                txtbx.Width = compCombobox.Width
                txtbx.Margin = New Thickness(0)
            Else
                ' The row whose abbreviation equals component1 becomes the selection. A buffer
                ' matches no row, so the index stays -1.
                If component1 = comps.Item(i) Then compCombobox.SelectedIndex = i
                s = comps.Item(i)

                ' Each character becomes its own Run, and digits are lowered as 8-point
                ' subscripts. "H2SO4" shows as H, subscript 2, S, O, subscript 4.
                For k As Short = 0 To s.Length - 1
                    Dim str1 As String = s.Substring(k, 1)
                    If IsNumeric(str1) Then
                        Dim rnx As New Run
                        rnx.Text = str1
                        rnx.BaselineAlignment = BaselineAlignment.Subscript
                        rnx.FontSize = 8
                        txtbx.Inlines.Add(rnx)
                    Else
                        Dim rnx As New Run
                        rnx.Text = str1
                        rnx.FontSize = 12
                        rnx.BaselineAlignment = BaselineAlignment.Baseline
                        txtbx.Inlines.Add(rnx)
                    End If
                Next
            End If

        Next
        pHValue = reading
        ExcessVolume = excess
        Dim n As Integer = 0
        colorCombobox.Items.Clear()
        ' Each public property of the Colors class is one named colour. Each one gets an item
        ' painted in that colour, and the item whose name equals solutionColor is chosen.
        For Each p As System.Reflection.PropertyInfo In GetType(System.Windows.Media.Colors).GetProperties()
            Dim m As New ComboBoxItem
            m.Background = New SolidColorBrush(ColorConverter.ConvertFromString(p.Name))
            m.Content = p.Name
            If Me.solutionColor = p.Name Then
                colorCombobox.SelectedIndex = n
            End If
            colorCombobox.Items.Add(m)
            n = n + 1
        Next
        ' The handler is attached after the list is filled, so on first load the initial selection
        ' doesn't write a setting. A rerun detaches it first, so it is attached once.
        RemoveHandler colorCombobox.SelectionChanged, AddressOf colorComboboxSelectionChanged
        AddHandler colorCombobox.SelectionChanged, AddressOf colorComboboxSelectionChanged
        Me.Sol.Visibility = Windows.Visibility.Visible

        ' No row is selected for a buffer or an unknown compound, so only the two buffers get a
        ' reading: a fixed pH. Otherwise a reading is computed only when none was kept, meaning an
        ' empty value or "-".
        If Me.compCombobox.SelectedIndex = -1 Then
            If component1 = "Buffer4.01" Then
                pHValue = 4.01
            End If
            If component1 = "Buffer7.00" Then
                pHValue = 7
            End If
        Else
            If Me.compType(Me.compCombobox.SelectedIndex) = "redox" Then
                If pHValue = vbNullString Or pHValue = "-" Then
                    pHValue = CalculatemV()
                End If
            Else
                If pHValue = vbNullString Or pHValue = "-" Then
                    pHValue = CalculatepH(0.0)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Dragging can't start while the properties popup is open. xx keeps its last value while
    ''' Canvas.Left is still unset (NaN). yy always restarts at table height. The mouse is captured
    ''' so that moves outside the control still arrive.
    ''' </summary>
    Private Sub Beaker_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDown
        If BeakerProp.IsOpen = True Then Exit Sub
        Me.isdragging = True
        MousePosition = e.GetPosition(sender)
        If Not Double.IsNaN(Canvas.GetLeft(Me)) Then xx = Canvas.GetLeft(Me)
        yy = TableTop - Me.Height
        Me.CaptureMouse()
    End Sub
    Private Sub Beaker_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        ' A locked beaker still captures the mouse on MouseDown but never moves.
        If Me.Locked = True Then Exit Sub
        If Me.isdragging = True Then
            ' The beaker is raised to Z index 10 while it is dragged and dropped back to 5 by
            ' MouseUp.
            Panel.SetZIndex(Me, 10)
            currentPosition = e.GetPosition(Me.canvas1)
            ' The position moves by the pointer's offset from the grab point. X is clamped to
            ' 0..1900 but Y is not. xx starts from where the drag began.
            xx = xx + currentPosition.X - MousePosition.X
            yy = yy + currentPosition.Y - MousePosition.Y
            ' With xx at 1890 and the pointer 20 to the right of the grab point, xx becomes 1910
            ' and is held at 1900.
            If xx > 1900 Then xx = 1900
            If xx < 0 Then xx = 0
            Canvas.SetLeft(sender, xx)
            Canvas.SetTop(sender, yy)
        End If
    End Sub
    Private Sub Beaker_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        Me.ReleaseMouseCapture()
        If Me.isdragging = True Then
            Panel.SetZIndex(sender, 5)
        End If
        Me.isdragging = False
    End Sub
    ''' <summary>
    ''' Returns the pH at which a proton balance for component1 first turns positive. addedmmol is
    ''' added to that balance.
    ''' </summary>
    Public Function CalculatepH(ByVal addedmmol As Double) As Double
        Dim Kw As Double = 1 * 10 ^ -14
        Dim startpH As Double = 0.0
        Dim endpH As Double = 14.0
        Dim i As Double = 0.001
        Dim a1, a2, a3 As Double
        Dim a4 As Double
        ' Computed before the culture switch below, so Molarity1 and SolutionVolume are parsed in
        ' the user's culture.
        Dim molehydrogen As Double = Molarity1 * SolutionVolume
        Dim monofunctional As Boolean = False
        ' n is 3 for every compound, which allows up to three K constants. Constants that are not
        ' read stay 0 and drop the matching terms. For A1 the fractions become [H]/([H]+K1) and
        ' K1/([H]+K1), and the others become 0.
        Dim n As Double = 3
        Dim cultureName As String
        Dim constant1, constant2, constant3, constant4, denominator, hydroniumconc, newHydroniumconc, dissociationfraction1, dissociationfraction2, dissociationfraction3, dissociationfraction4 As Double
        Dim reader As XmlReader = New XmlTextReader("AcidBase.xml")
        cultureName = System.Globalization.CultureInfo.CurrentCulture.Name

        ' The thread culture is set to en-US only while the K values are read and converted to
        ' Double, and it is put back after the reader closes.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo("en-US")
        While reader.ReadToFollowing("Compound")
            reader.ReadToFollowing("AbbreviatedName")

            ' For a Valance outside A1, A2, A3 and B1, BaseName is stored in ComponentBase and the
            ' scan goes on through later compounds. The constants stay 0.
            If reader.ReadString() = Me.component1 Then
                reader.ReadToFollowing("Valance")
                ComponentType = reader.ReadString()

                Select Case ComponentType
                    Case "A1"
                        reader.ReadToFollowing("K1")
                        constant1 = reader.ReadString()
                        Exit While
                    Case "A2"
                        reader.ReadToFollowing("K1")
                        constant1 = reader.ReadString()
                        reader.ReadToFollowing("K2")
                        constant2 = reader.ReadString()
                        Exit While
                    Case "A3"
                        reader.ReadToFollowing("K1")
                        constant1 = reader.ReadString()
                        reader.ReadToFollowing("K2")
                        constant2 = reader.ReadString()
                        reader.ReadToFollowing("K3")
                        constant3 = reader.ReadString()
                        Exit While
                    Case "B1"
                        reader.ReadToFollowing("K1")
                        constant1 = reader.ReadString()

                        monofunctional = True
                        Exit While
                    Case Else
                        reader.ReadToFollowing("BaseName")
                        Me.ComponentBase = reader.ReadString
                End Select
            End If
        End While
        reader.Close()
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(cultureName)

        ' Coarse scan from pH 0 to 14 in steps of 0.001. a2 adds addedmmol, the protons given up
        ' (n minus the weighted fractions, times molehydrogen), the water term (Kw/[H] minus [H])
        ' times volume, and a4.
        For testpH As Double = startpH To endpH Step i
            newHydroniumconc = 10 ^ -testpH
            denominator = newHydroniumconc ^ n + _
                            constant1 * newHydroniumconc ^ (n - 1) + _
                            constant1 * constant2 * newHydroniumconc ^ (n - 2) + _
                            constant1 * constant2 * constant3

            dissociationfraction1 = newHydroniumconc ^ n / denominator
            dissociationfraction2 = constant1 * newHydroniumconc ^ (n - 1) / denominator
            dissociationfraction3 = constant1 * constant2 * newHydroniumconc ^ (n - 2) / denominator
            dissociationfraction4 = constant1 * constant2 * constant3 / denominator

            hydroniumconc = newHydroniumconc + constant4
            a1 = newHydroniumconc / hydroniumconc
            a4 = -a1 * a3

            ' With Molarity1 at 0 and addedmmol at 0, only the water term is left. It turns
            ' positive once [H] falls below 1e-7, so the result comes out at about pH 7.
            a2 = a4 + addedmmol + n * molehydrogen _
                                        - (n * dissociationfraction1 + (n - 1) * dissociationfraction2 + dissociationfraction3) * molehydrogen + _
                        (Kw / newHydroniumconc - newHydroniumconc) * SolutionVolume

            If a2 > 0 Then
                ' After the first positive coarse step, the scan goes back one step and refines in
                ' steps of 0.0001. It returns the first fine point that is positive.
                For j As Double = testpH - i To endpH Step i / 10
                    newHydroniumconc = 10 ^ -j
                    denominator = newHydroniumconc ^ n + _
                                    constant1 * newHydroniumconc ^ (n - 1) + _
                                    constant1 * constant2 * newHydroniumconc ^ (n - 2) + _
                                    constant1 * constant2 * constant3
                    dissociationfraction1 = newHydroniumconc ^ n / denominator
                    dissociationfraction2 = constant1 * newHydroniumconc ^ (n - 1) / denominator
                    dissociationfraction3 = constant1 * constant2 * newHydroniumconc ^ (n - 2) / denominator
                    dissociationfraction4 = constant1 * constant2 * constant3 / denominator

                    hydroniumconc = newHydroniumconc + constant4
                    a1 = newHydroniumconc / hydroniumconc
                    a4 = -a1 * a3
                    a2 = a4 + addedmmol + n * molehydrogen _
                                        - (n * dissociationfraction1 + (n - 1) * dissociationfraction2 + dissociationfraction3) * molehydrogen + _
                        (Kw / newHydroniumconc - newHydroniumconc) * SolutionVolume
                    If a2 > 0 Then
                        ' For B1 the refined result is mirrored to 14 - pH.
                        If monofunctional = True Then Return (14 - j)
                        Return j
                    End If
                Next
            End If
        Next
        ' When no pH from 0 to 14 makes a2 positive, the result is 0.
        Return "0"
    End Function
    Public Function CalculatemV() As Double
        ' The potential is 0.68 minus 0.0591 times log10((V·M − 0.01)/0.01). At V·M = 0.02 the
        ' ratio is 1 and the result is 0.68. At V·M = 0.11 the ratio is 10 and the result is
        ' 0.6209. At V·M = 0.01 the log is negative infinity, and below that the result is NaN.
        Return 0.68 - 0.0591 * Math.Log10(((SolutionVolume * Molarity1 - 0.01) / 0.01))
    End Function
    ''' <summary>
    ''' A buffer beaker opens the buffer popup, with text naming its pH. Any other beaker opens the
    ''' properties popup. A locked beaker opens neither.
    ''' </summary>
    Private Sub Beaker_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDoubleClick

        If Me.component1 = "Buffer7.00" Or Me.component1 = "Buffer4.01" Then
            If Me.Locked = False Then
                If component1 = "Buffer7.00" Then Buffertxb.Text = "Buffer pH 7.00" Else Buffertxb.Text = "Buffer pH 4.01"
                BufferPopUp.IsOpen = True
            Else
                Exit Sub
            End If
        Else
            If Me.Locked = False Then
                BeakerProp.IsOpen = True
            End If
        End If

    End Sub
    Private Sub btnClose_MouseDown(sender As Object, e As RoutedEventArgs)
        ' The beaker removes itself from its container, which must be a Panel for the cast to
        ' succeed.
        CType(Me.Parent, Panel).Children.Remove(Me)
    End Sub

    Private Sub colorComboboxSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim item As ComboBoxItem = CType(CType(sender, ComboBox).SelectedValue, ComboBoxItem)
        If item Is Nothing = False Then
            ' Buffer beakers keep their colour. For any other beaker the choice is applied and
            ' stored as the default colour for later beakers.
            If Me.component1 <> "Buffer7.00" And Me.component1 <> "Buffer4.01" Then
                Me.solutionColor = CStr(item.Content)
                SaveSetting("Lab11", "Defaults", "solutioncolor", CStr(item.Content))
            End If

        End If
    End Sub

    ''' <summary>
    ''' With no compound selected (SelectedIndex -1) the defaults are saved and no reading is computed.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        ' Volume and molarity are stored as defaults before the reading is recomputed. The
        ' compound is already set by compCombobox_SelectionChanged.
        BeakerProp.IsOpen = False
        SaveSetting("lab11", "Defaults", "solutionvolume", Me.SolutionVolume)
        SaveSetting("lab11", "Defaults", "molarity1", Me.Molarity1)
        If compCombobox.SelectedIndex = -1 Then Exit Sub
        If Me.compType(compCombobox.SelectedIndex) = "redox" Then
            pHValue = CalculatemV()
        Else
            pHValue = CalculatepH(0.0)
        End If
    End Sub

    Private Sub compCombobox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles compCombobox.SelectionChanged
        Dim txtbx As TextBlock = CType(TryCast(sender, ComboBox).SelectedValue, TextBlock)
        If txtbx Is Nothing = False Then
            ' A new compound resets ExcessVolume to 0 and becomes the index that a header click
            ' falls back to.
            If txtbx.IsEnabled = True Then
                Me.ExcessVolume = 0
                Me.indx = compCombobox.SelectedIndex
                ' Row 13, chosen by position alone, is set up as Fe(II) paired with 1 M HCl and is
                ' not saved as the default compound. Which compound sits at row 13 depends on the
                ' order of AcidBase.xml.
                If compCombobox.SelectedIndex = 13 Then
                    component1 = "Fe(II)"
                    component2 = "HCl"
                    Molarity2 = 1
                    FullName = tTips(compCombobox.SelectedIndex)
                Else
                    Me.component1 = comps(compCombobox.SelectedIndex)

                    SaveSetting("lab11", "Defaults", "component", component1)
                    component2 = ""
                    FullName = tTips(compCombobox.SelectedIndex)
                End If

            Else
                ' Putting the index back raises SelectionChanged again for the restored row. This
                ' pass then goes on to recompute with that row.
                compCombobox.SelectedIndex = indx
            End If
            ' The reading is recomputed on every accepted or restored selection, using the row's
            ' type from compType.
            If Me.compType(compCombobox.SelectedIndex) = "redox" Then
                pHValue = CalculatemV()
            Else
                pHValue = CalculatepH(0.0)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Filters each edit to digits or the decimal separator. ignoreTextChange skips the TextChanged
    ''' raised by this handler's own Text assignment. The flag is shared with the volume box.
    ''' </summary>
    Private Sub molarityTextbox_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        Dim separator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

        Dim box As TextBox = TryCast(sender, System.Windows.Controls.TextBox)

        Dim added As Integer
        Dim startOffset As Integer

        If ignoreTextChange = True Then
            ignoreTextChange = False
            e.Handled = True
        Else
            ' Offset and AddedLength locate the inserted text, so it can be cut back out of the
            ' box.
            Dim change As TextChange = e.Changes.ElementAt(0)
            added = change.AddedLength
            startOffset = change.Offset

            Dim parts = box.Text.Split(separator)
            ' More than two parts means a second separator was typed. For example, "0.1" plus "."
            ' splits into three parts, and the insertion is removed.
            If parts.Count > 2 Then
                ignoreTextChange = True
                box.Text = box.Text.Remove(startOffset, added)
                ' Molarity1 is written here because the early exit skips the assignment at the
                ' end.
                Me.Molarity1 = CType(sender, TextBox).Text
                Exit Sub
            End If
            ' Only the first change is checked. A deletion adds nothing and passes. A paste is
            ' removed as a whole unless all of it passes IsNumeric.
            If added = 0 Or IsNumeric(box.Text.Substring(startOffset, added)) Or box.Text.Substring(startOffset, added) = separator Then
            Else
                ignoreTextChange = True
                box.Text = box.Text.Remove(startOffset, added)
            End If
        End If
        ' An emptied molarity box is stored as "0", as the volume box is.
        If molarityTextbox.Text = "" Then Molarity1 = "0" Else _
               Me.Molarity1 = CType(sender, TextBox).Text
    End Sub

    Private Sub volumeTextbox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim separator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        Dim box As TextBox = TryCast(sender, System.Windows.Controls.TextBox)
        If ignoreTextChange = True Then
            ignoreTextChange = False
            e.Handled = True
        Else
            ' Same filter as the molarity box, but writing to SolutionVolume. Because both boxes
            ' share ignoreTextChange, the flag must be cleared by the echo of the edit that set
            ' it.
            Dim change As TextChange = e.Changes.ElementAt(0)
            Dim added = change.AddedLength
            Dim startOffset As Integer = change.Offset

            Dim parts = box.Text.Split(separator)
            If parts.Count > 2 Then
                ignoreTextChange = True
                box.Text = box.Text.Remove(startOffset, added)
                Me.SolutionVolume = CType(sender, TextBox).Text
                Exit Sub
            End If
            ' A deletion or an insertion made only of digits or the separator is kept. Anything
            ' else is cut back out.
            If added = 0 Or IsNumeric(box.Text.Substring(startOffset, added)) Or box.Text.Substring(startOffset, added) = separator Then
            Else
                ignoreTextChange = True
                box.Text = box.Text.Remove(startOffset, added)
            End If
        End If
        ' An empty volume box stores "0", so the calculations still get a number.
        If volumeTextbox.Text = "" Then SolutionVolume = "0" Else _
               Me.SolutionVolume = CType(sender, TextBox).Text
    End Sub

    ''' <summary>
    ''' Only the unstirred Sol path handles right-clicks. While stirring, right-clicks on stirredSol
    ''' don't open the popup. A buffer beaker opens its own popup, as on a double-click.
    ''' </summary>
    Private Sub Sol_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Sol.MouseRightButtonDown
        If Me.Locked = True Then Exit Sub
        ' Reuses the double-click handler, so the buffer and lock rules are the same for both.
        Beaker_MouseDoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' Only closes the buffer popup. A buffer has no settings to save.
    ''' </summary>
    Private Sub OKButtonBuf_Click(sender As Object, e As RoutedEventArgs) Handles OKButtonBuf.Click
        BufferPopUp.IsOpen = False
    End Sub
End Class
