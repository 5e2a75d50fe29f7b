Option Strict On

''' <summary>
''' Hosts a few GaugeThisBar controls in different styles; the TrackBar sets their Value.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' The four gauges in creation order; SliderMoved walks this array, so a gauge not placed in it
    ''' does not follow the slider.
    ''' </summary>
    Private ReadOnly _gauges As GaugeThisBar()
    Private ReadOnly _slider As New TrackBar()

    Public Sub New()
        Me.Text = "GaugeThisBar example"
        Me.ClientSize = New Size(280, 190)

        Dim highLight As New GaugeThisBar()
        highLight.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Percent

        Dim segmented As New GaugeThisBar()
        segmented.GradientMode = GaugeThisBar.GradientModeEnum.Horizontal
        segmented.Segmented = True

        Dim round As New GaugeThisBar()
        round.RoundCorners = True
        round.GradientPreset = GaugeThisBar.GradientPresetEnum.BlueGlass

        Dim text As New GaugeThisBar()
        text.GradientPreset = GaugeThisBar.GradientPresetEnum.OrangeGlass
        text.OverLayText = "Loading"
        text.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Text
        text.TextAlign = GaugeThisBar.TextAlignEnum.Center

        Me._gauges = New GaugeThisBar() {highLight, segmented, round, text}
        For i As Integer = 0 To Me._gauges.Length - 1
            ' Each gauge sits 30 pixels below the previous one from y = 15, so the fourth is at y
            ' = 105 and the one below it would reach the slider at y = 135.
            Me._gauges(i).Location = New Point(20, 15 + i * 30)
            Me.Controls.Add(Me._gauges(i))
        Next

        Me._slider.Maximum = 100
        Me._slider.TickFrequency = 10
        ' The ValueChanged handler is attached only after this, so this starting value of 25 does
        ' not reach the gauges through SliderMoved.
        Me._slider.Value = 25
        Me._slider.SetBounds(15, 135, 250, 45)
        AddHandler Me._slider.ValueChanged, AddressOf Me.SliderMoved
        Me.Controls.Add(Me._slider)
    End Sub

    ''' <summary>
    ''' Copies the slider position to every gauge; the slider's Maximum of 100 matches the MaxValue
    ''' of 100 that the tests show a new gauge clamps to.
    ''' </summary>
    Private Sub SliderMoved(ByVal sender As Object, ByVal e As EventArgs)
        For Each gauge As GaugeThisBar In Me._gauges
            gauge.Value = Me._slider.Value
        Next
    End Sub

    ''' <summary>
    ''' Windows Forms needs the UI thread in a single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ExampleForm())
    End Sub

End Class
