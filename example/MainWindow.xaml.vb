''' <summary>
''' The bench: lays out the controls, reads their saved defaults back and joins them as a host must.
''' </summary>
Class MainWindow

    ''' <summary>
    ''' The beaker that the titrator stirs while it runs.
    ''' </summary>
    Private stirred As Beaker3.Beaker1

    Public Sub New()
        InitializeComponent()
        ' Only the titrator reads a setting back itself; the bench does it for the rest before they load.
        sample.component1 = Saved("component")
        sample.Molarity1 = Saved("molarity1")
        sample.SolutionVolume = Saved("solutionvolume")
        If Saved("solutioncolor") IsNot Nothing Then sample.solutionColor = Saved("solutioncolor")
        titrator.TitrantType = Saved("titranttype", "KOH")
        titrator.TitrantMolarity = Saved("titrantmolarity", "0.1")
        titrator.buretVolume = CInt(Saved("buretvolume", "10"))

        DependencyPropertyDescriptor.FromProperty(pHMeter.pHMeter1.electrodeDownProperty, GetType(pHMeter.pHMeter1)).AddValueChanged(meter, AddressOf ElectrodeDownChanged)
        DependencyPropertyDescriptor.FromProperty(Global.Titrator.Titrator1.TitrationStatusProperty, GetType(Global.Titrator.Titrator1)).AddValueChanged(titrator, AddressOf TitrationStatusChanged)
        DependencyPropertyDescriptor.FromProperty(Global.Titrator.Titrator1.TitrantVolumeProperty, GetType(Global.Titrator.Titrator1)).AddValueChanged(titrator, AddressOf TitrantVolumeChanged)
    End Sub

    Private Shared Function Saved(name As String, Optional fallback As String = Nothing) As String
        Dim value As String = GetSetting("lab11", "Defaults", name, "")
        Return If(value = "", fallback, value)
    End Function

    ''' <summary>
    ''' The beaker on the bench whose span holds x, or Nothing.
    ''' </summary>
    Private Function BeakerAt(x As Double) As Beaker3.Beaker1
        For Each b In bench.Children.OfType(Of Beaker3.Beaker1)()
            If x >= Canvas.GetLeft(b) AndAlso x <= Canvas.GetLeft(b) + b.Width Then Return b
        Next
        Return Nothing
    End Function

    Private Sub meter_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles meter.MouseUp
        ' A locked meter was not dragged, so it was not dropped.
        If meter.locked Then Return
        ' The electrode hangs where ElecButton_Click places the electrode list: 0.85 of the width.
        Dim b = BeakerAt(Canvas.GetLeft(meter) + 0.85 * meter.Width)
        If b Is Nothing Then Return
        meter.component1 = b.component1
        meter.component2 = b.component2
        meter.molarity1 = b.Molarity1
        meter.molarity2 = b.Molarity2
        meter.SolutionVolume = b.SolutionVolume
        meter.ExcessVolume = b.ExcessVolume
        meter.MeterReading = b.pHValue
        meter.ComponentType = b.FullName
        meter.locked = True
        ' While calibrating the up/down switch stays hidden, so the bench lowers the electrode.
        If meter.IsCalibrating Then meter.DownClick()
    End Sub

    Private Sub ElectrodeDownChanged(sender As Object, e As EventArgs)
        If Not meter.electrodeDown Then meter.locked = False
    End Sub

    Private Sub titrator_Loaded(sender As Object, e As RoutedEventArgs) Handles titrator.Loaded
        ' Titrator1_Loaded has just put the titrator at Left 0: its tubing's end, its left edge, goes over the sample.
        Canvas.SetLeft(titrator, Canvas.GetLeft(sample) + sample.Width / 2)
        TitratorDropped()
    End Sub

    Private Sub titrator_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles titrator.MouseUp
        TitratorDropped()
    End Sub

    Private Sub TitratorDropped()
        If BeakerAt(Canvas.GetLeft(titrator)) IsNot Nothing Then
            titrator.locked = True
            meter.titratorLocked = True
        Else
            titrator.locked = False
            ' A meter standing free has no titration to end.
            If meter.locked Then
                meter.titratorLocked = False
                meter.IsTitrating = False
            End If
            If stirred IsNot Nothing Then stirred.stirSolution = False
        End If
    End Sub

    Private Sub TitrationStatusChanged(sender As Object, e As EventArgs)
        If titrator.TitrationStatus <> "Run" OrElse meter.IsTitrating Then Return
        ' Only a meter locked in the beaker under the titrator's tubing takes the titration.
        Dim b = BeakerAt(Canvas.GetLeft(titrator))
        If Not meter.locked OrElse b Is Nothing OrElse BeakerAt(Canvas.GetLeft(meter) + 0.85 * meter.Width) IsNot b Then Return
        meter.TitrantType = titrator.TitrantType
        meter.TitrantMolarity = titrator.TitrantMolarity
        meter.IsTitrating = True
        ' The run starts from the titrator's count, so each later rise is measured from there.
        meter.TitrantVolume = titrator.TitrantVolume
        stirred = b
        stirred.stirSolution = True
    End Sub

    Private Sub TitrantVolumeChanged(sender As Object, e As EventArgs)
        ' Setting the meter's TitrantVolume runs TitCalc: a reading, a log row and a segment of the curve.
        If titrator.TitrationStatus = "Run" AndAlso meter.IsTitrating AndAlso titrator.TitrantVolume - meter.TitrantVolume >= 0.05 Then
            meter.TitrantVolume = titrator.TitrantVolume
        End If
    End Sub
End Class
