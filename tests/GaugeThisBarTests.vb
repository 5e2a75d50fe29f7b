Option Strict On

Public Class GaugeThisBarTests

    ' Paints the gauge as its form would and returns what it drew.
    Private Shared Function Paint(ByVal gauge As GaugeThisBar) As Bitmap
        ' The tests' pixel coordinates assume a new gauge of 240 by 20 pixels, so columns run 0 to
        ' 239 and rows 0 to 19.
        Dim bmp As New Bitmap(gauge.Width, gauge.Height)
        gauge.DrawToBitmap(bmp, New Rectangle(0, 0, gauge.Width, gauge.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Only a's size is walked, so b must be at least as large; here both always come from painting
    ''' the same gauge.
    ''' </summary>
    Private Shared Function SamePixels(ByVal a As Bitmap, ByVal b As Bitmap) As Boolean
        For y As Integer = 0 To a.Height - 1
            For x As Integer = 0 To a.Width - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    ' Leftmost and rightmost columns holding blue text pixels, or Nothing when there are none.
    Private Shared Function InkColumns(ByVal gauge As GaugeThisBar) As Integer()
        Dim bmp As Bitmap = Paint(gauge)
        Dim found As Integer() = Nothing
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                Dim c As Color = bmp.GetPixel(x, y)
                ' A pixel counts as ink only when its blue exceeds both red and green by more than
                ' 60: pure blue (0, 0, 255) passes, while white and red fail.
                If CInt(c.B) - c.R > 60 AndAlso CInt(c.B) - c.G > 60 Then
                    ' The first hit records its column twice, and later hits move only the right
                    ' end; columns are scanned left to right, so found(1) ends as the rightmost.
                    If found Is Nothing Then found = New Integer() {x, x} Else found(1) = x
                End If
            Next
        Next
        Return found
    End Function

    <Fact>
    Public Sub ValueAgainstMaxValueSetsTheFillLength()
        Dim gauge As New GaugeThisBar()
        gauge.GradientMode = GaugeThisBar.GradientModeEnum.Horizontal
        gauge.BackColor = Color.Red
        gauge.Value = 25
        Dim quarter As Bitmap = Paint(gauge)
        ' 240 / 100 * 25 = 60, less 4: columns 3 to 58.
        Assert.NotEqual(quarter.GetPixel(3, 10), quarter.GetPixel(58, 10))
        Assert.NotEqual(Color.Red.ToArgb(), quarter.GetPixel(58, 10).ToArgb())
        ' Column 59 is the first past the 56-pixel fill, so BackColor shows there.
        Assert.Equal(Color.Red.ToArgb(), quarter.GetPixel(59, 10).ToArgb())

        ' With MaxValue 50 the fill doubles: 240 / 50 * 25 = 120, less 4 is 116, covering columns
        ' 3 to 118, so 119 is BackColor.
        gauge.MaxValue = 50
        Dim half As Bitmap = Paint(gauge)
        Assert.NotEqual(Color.Red.ToArgb(), half.GetPixel(118, 10).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), half.GetPixel(119, 10).ToArgb())
    End Sub

    ' Corners of the full fill, TL, TR, BL, BR: 0 is GradientColor1, 1 is GradientColor2, h a blend.
    <Theory>
    <InlineData(GaugeThisBar.GradientModeEnum.Horizontal, "0101")>
    <InlineData(GaugeThisBar.GradientModeEnum.Vertical, "0011")>
    <InlineData(GaugeThisBar.GradientModeEnum.ForwardDiagonal, "0hh1")>
    <InlineData(GaugeThisBar.GradientModeEnum.BackWardDiagonal, "h01h")>
    Public Sub GradientModesBlendInTheirDirection(ByVal mode As GaugeThisBar.GradientModeEnum, ByVal corners As String)
        Dim gauge As New GaugeThisBar()
        gauge.GradientColor1 = Color.Red
        gauge.GradientColor2 = Color.Blue
        gauge.GradientMode = mode
        gauge.Value = 100
        Dim bmp As Bitmap = Paint(gauge)
        Dim points As Point() = {New Point(3, 3), New Point(238, 3), New Point(3, 16), New Point(238, 16)}
        For i As Integer = 0 To 3
            ' Color1 is red (blue 0) and Color2 is blue (blue 255), so the blue channel alone
            ' tells where a pixel lies in the blend: 0 to 40 counts as Color1, 215 to 255 as
            ' Color2, 80 to 175 as a middle blend.
            Dim blue As Integer = bmp.GetPixel(points(i).X, points(i).Y).B
            Select Case corners(i)
                Case "0"c : Assert.InRange(blue, 0, 40)
                Case "1"c : Assert.InRange(blue, 215, 255)
                Case Else : Assert.InRange(blue, 80, 175)
            End Select
        Next
    End Sub

    <Fact>
    Public Sub HighLightDrawsMirroredBandsJoinedByAColor2Strip()
        Dim gauge As New GaugeThisBar()
        gauge.GradientColor1 = Color.Red
        gauge.GradientColor2 = Color.Blue
        gauge.GradientMode = GaugeThisBar.GradientModeEnum.HighLight
        gauge.Value = 100
        Dim bmp As Bitmap = Paint(gauge)
        ' Rows 9 and 10, the middle of the 20-pixel height, are pure GradientColor2.
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(100, 9).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(100, 10).ToArgb())
        Assert.InRange(CInt(bmp.GetPixel(100, 2).B), 0, 40)
        ' Pairs row 2 + k with row 17 - k, so rows 2 to 8 mirror rows 17 to 11 within 3 blue
        ' levels; for k = 0, rows 2 and 17 are compared.
        For k As Integer = 0 To 6
            Assert.InRange(CInt(bmp.GetPixel(100, 2 + k).B) - bmp.GetPixel(100, 17 - k).B, -3, 3)
        Next
    End Sub

    <Fact>
    Public Sub GradientPresetSetsBothColoursAndNoneKeepsThem()
        Dim gauge As New GaugeThisBar()
        gauge.GradientPreset = GaugeThisBar.GradientPresetEnum.Copper
        Assert.Equal(Color.MistyRose, gauge.GradientColor1)
        Assert.Equal(Color.Brown, gauge.GradientColor2)

        gauge.GradientColor2 = Color.Navy
        ' None writes neither colour, so a colour changed after a preset is kept too.
        gauge.GradientPreset = GaugeThisBar.GradientPresetEnum.None
        Assert.Equal(Color.MistyRose, gauge.GradientColor1)
        Assert.Equal(Color.Navy, gauge.GradientColor2)
    End Sub

    <Fact>
    Public Sub SegmentedFillHasGapsInBackColorUpToTheFillEnd()
        Dim gauge As New GaugeThisBar()
        gauge.BackColor = Color.Red
        Dim continuous As Bitmap = Paint(gauge)
        gauge.Segmented = True
        Dim segmented As Bitmap = Paint(gauge)
        ' SegmentSize 6 and SegmentGap 1; the fill length at Value 25 is 56.
        Dim gaps As Integer() = {6, 13, 20, 27, 34, 41, 48, 55}
        For x As Integer = 0 To gauge.Width - 1
            For y As Integer = 0 To gauge.Height - 1
                ' Gaps span only rows 2 to 18; every other pixel must match the continuous paint
                ' exactly.
                If Array.IndexOf(gaps, x) >= 0 AndAlso y >= 2 AndAlso y <= 18 Then
                    Assert.Equal(Color.Red.ToArgb(), segmented.GetPixel(x, y).ToArgb())
                Else
                    Assert.Equal(continuous.GetPixel(x, y), segmented.GetPixel(x, y))
                End If
            Next
        Next

        ' SegmentSize 0 and SegmentGap 0 leave no gaps, and the paint must still finish.
        gauge.SegmentSize = 0
        gauge.SegmentGap = 0
        ' With size and gap both 0 the segment step is 0; painting on a background thread with a
        ' 5-second Join makes a paint that never finishes fail the test rather than stall the run.
        Dim painter As New Threading.Thread(Sub() segmented = Paint(gauge))
        painter.IsBackground = True
        painter.Start()
        Assert.True(painter.Join(5000))
        ' Read only after Join succeeded, since the thread assigns segmented.
        Assert.True(SamePixels(continuous, segmented))
    End Sub

    <Fact>
    Public Sub BorderIsDrawnOnTheChosenSidesAroundTheBackColorArea()
        Dim gauge As New GaugeThisBar()
        ' Value 0 leaves no fill, so only border and BackColor can show.
        gauge.Value = 0
        gauge.BackColor = Color.Red
        gauge.BorderStyle = Border3DStyle.Sunken
        gauge.BorderSides = Border3DSide.Left Or Border3DSide.Top
        Dim sunken As Bitmap = Paint(gauge)
        Dim red As Integer = Color.Red.ToArgb()
        ' The chosen Left and Top sides change column 0 and row 0, while the unchosen right column
        ' 239 and bottom row 19 stay BackColor.
        Assert.NotEqual(red, sunken.GetPixel(0, 10).ToArgb())
        Assert.NotEqual(red, sunken.GetPixel(100, 0).ToArgb())
        Assert.Equal(red, sunken.GetPixel(239, 10).ToArgb())
        Assert.Equal(red, sunken.GetPixel(100, 19).ToArgb())
        Assert.Equal(red, sunken.GetPixel(100, 10).ToArgb())

        gauge.BorderStyle = Border3DStyle.Raised
        ' Raised shades the border differently from Sunken, so the inner left border column
        ' differs.
        Assert.NotEqual(sunken.GetPixel(1, 10), Paint(gauge).GetPixel(1, 10))
    End Sub

    <Fact>
    Public Sub RoundCornersPaintsTheBitmapOverTheWholeClientArea()
        Dim gauge As New GaugeThisBar()
        gauge.Value = 0
        gauge.BackColor = Color.Red
        gauge.RoundCorners = True
        Dim bmp As Bitmap = Paint(gauge)
        ' progRoundBG is a blank white placeholder: no border and no BackColor show.
        For x As Integer = 0 To gauge.Width - 1
            For y As Integer = 0 To gauge.Height - 1
                ' Every pixel is white, even though BackColor is red.
                Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(x, y).ToArgb())
            Next
        Next
    End Sub

    <Fact>
    Public Sub OverlayTextIsDrawnInForeColorWhereTextAlignPutsIt()
        Dim gauge As New GaugeThisBar()
        ' Both gradient colours white, so only the blue ForeColor text passes the ink test.
        gauge.GradientColor1 = Color.White
        gauge.GradientColor2 = Color.White
        gauge.ForeColor = Color.Blue
        gauge.OverLayText = "25%"
        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Text
        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Left
        Dim text As Bitmap = Paint(gauge)
        Assert.InRange(InkColumns(gauge)(0), 0, 4)
        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Percent
        ' At Value 25 the Percent overlay paints exactly like the text "25%", and the Value
        ' overlay below like "25".
        Assert.True(SamePixels(text, Paint(gauge)))
        gauge.OverLayText = "25"
        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Text
        text = Paint(gauge)
        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Value
        Assert.True(SamePixels(text, Paint(gauge)))

        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Center
        Dim ink As Integer() = InkColumns(gauge)
        ' Leftmost plus rightmost near 240 puts the ink's midpoint within 3 pixels of column 120.
        Assert.InRange(ink(0) + ink(1), 240 - 6, 240 + 6)
        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Right
        ' Right alignment ends the ink within the last 5 columns.
        Assert.InRange(InkColumns(gauge)(1), 235, 239)
        ' Track starts 5 pixels past the unadjusted fill end, x = 65 at Value 25.
        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Track
        Assert.InRange(InkColumns(gauge)(0), 65, 69)

        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Text
        ' At Value 98, Track would start about 240 / 100 * 98 + 5, roughly 240, off the right
        ' edge; matching the Right paint shows the text is held at the Right position instead.
        gauge.Value = 98
        Dim pinned As Bitmap = Paint(gauge)
        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Right
        Assert.True(SamePixels(pinned, Paint(gauge)))

        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.None
        ' With no overlay no pixel passes the ink test, so InkColumns returns Nothing.
        Assert.Null(InkColumns(gauge))
    End Sub

    <Fact>
    Public Sub ToolboxBitmapAttributeYieldsAnImage()
        Dim attribute As ToolboxBitmapAttribute = CType(System.Attribute.GetCustomAttribute(GetType(GaugeThisBar), _
                                                        GetType(ToolboxBitmapAttribute)), ToolboxBitmapAttribute)
        ' The image is resolved from the attribute read off GaugeThisBar itself.
        Assert.NotNull(attribute.GetImage(GetType(GaugeThisBar)))
    End Sub

    <Fact>
    Public Sub ValueIsClampedToZeroAndMaxValue()
        Dim gauge As New GaugeThisBar()
        ' Values below 0 clamp to 0 and values above the default MaxValue of 100 clamp to 100.
        gauge.Value = -5
        Assert.Equal(0, gauge.Value)
        gauge.Value = 150
        Assert.Equal(100, gauge.Value)
    End Sub

    <Fact>
    Public Sub MaxValueOfZeroOrLessBecomesOne()
        Dim gauge As New GaugeThisBar()
        ' A MaxValue of 0 or less becomes 1, keeping it usable as the divisor in the fill-length
        ' arithmetic shown above.
        gauge.MaxValue = 0
        Assert.Equal(1, gauge.MaxValue)
    End Sub

    <Fact>
    Public Sub SegmentSizeAndGapAtOrAboveTheirLimitsAreIgnored()
        Dim gauge As New GaugeThisBar()
        ' A SegmentSize of 240 is refused and the default 6 kept; a SegmentGap of 120 is refused
        ' while 119 is taken, so at this width the gap limit is 120.
        gauge.SegmentSize = 240
        Assert.Equal(6, gauge.SegmentSize)
        gauge.SegmentGap = 120
        Assert.Equal(1, gauge.SegmentGap)
        gauge.SegmentGap = 119
        Assert.Equal(119, gauge.SegmentGap)
    End Sub

    <Fact>
    Public Sub AtValueZeroOnlyBorderAndBackgroundArePainted()
        Dim gauge As New GaugeThisBar()
        gauge.ForeColor = Color.Blue
        gauge.OverlayStyle = GaugeThisBar.OverlayStyleEnum.Value
        gauge.TextAlign = GaugeThisBar.TextAlignEnum.Left
        gauge.BackColor = Color.Red
        gauge.Value = 0
        Dim bmp As Bitmap = Paint(gauge)
        ' With the Value overlay on and a blue ForeColor, the inside still stays red, so nothing
        ' is drawn for Value 0.
        For x As Integer = 3 To 236
            For y As Integer = 3 To 16
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(x, y).ToArgb())
            Next
        Next
    End Sub

End Class
