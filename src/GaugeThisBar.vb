' Draws a progress-style gauge as a custom control: each repaint lays down a border or a stretched
' rounded-corner bitmap, fills a bar whose length is proportional to Value over MaxValue,
' optionally cuts the bar into segments by painting gaps in BackColor, and then draws an overlay
' string. Public setters store into private fields and mostly call Invalidate, so all drawing
' happens in OnPaint from the current field values. OnPaint puts the paint Graphics in g before
' calling DrawOverlay, which draws through g, so DrawOverlay only works inside a paint pass.
' Several inherited properties are shadowed by inert Object properties hidden from the designer.
Option Strict On
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' The toolbox icon comes from the embedded bitmap resource named here, looked up relative to this
''' type.
''' </summary>
<ToolboxBitmap(GetType(GaugeThisBar), "GTBar.bmp")> _
Public Class GaugeThisBar

    Public Sub New()
        InitializeComponent()
        ' With AllPaintingInWmPaint the background is not erased in a separate message; together
        ' with the DoubleBuffered override this lets OnPaint draw everything in one buffered pass.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Kept in a field so DrawOverlay can draw with the same Graphics; it is only meaningful
        ' while this paint call runs.
        g = e.Graphics

        ' The inner area is the client rectangle inset by 3 pixels on every side, e.g. a 100 x 20
        ' control gives (3, 3, 94, 14).
        Dim barRect As New Rectangle(ClientRectangle.X, _
                                     ClientRectangle.Y, _
                                     ClientRectangle.Width - 6, _
                                     ClientRectangle.Height - 6)

        barRect.X += 3
        barRect.Y += 3

        ' In rounded mode the bitmap is stretched over the whole client area, and BorderStyle,
        ' BorderSides and BackColor are not used for the frame.
        If _roundCorners Then
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBilinear
            Using roundBG As Bitmap = My.Resources.progRoundBG
                e.Graphics.DrawImage(roundBG, ClientRectangle)
            End Using
        Else
            ' Otherwise a 3D border is drawn around the full client area and the inset area is
            ' filled with BackColor, so the unfilled part of the gauge shows BackColor.
            ControlPaint.DrawBorder3D(e.Graphics, _
                                                ClientRectangle, _
                                                _borderStyleID, _borderSideID)

            Using backBrush As New SolidBrush(BackColor)
                e.Graphics.FillRectangle(backBrush, barRect)
            End Using
        End If


        ' A zero value stops here, so neither the fill nor the overlay text is drawn when Value is
        ' 0.
        If _cVal = 0 Then Exit Sub

        Dim halfHeight As Integer = CInt(Me.Height / 2)
        ' Fill length in pixels: Width 200, MaxValue 100 and Value 25 give 50, which the next
        ' lines reduce to 46.
        Dim currSize As Double = Me.Width / _maxValue * _cVal

        ' A tiny positive fraction still shows at least one pixel; lengths above 6 lose 4 pixels
        ' so a full bar (200 becomes 196) ends inside the border instead of running over it.
        If currSize < 1 Then currSize = 1
        If currSize > 6 Then currSize -= 4

        ' HighLight has no LinearGradientMode counterpart; it is drawn as two mirrored vertical
        ' gradients instead.
        If _gradMode = GradientModeEnum.HighLight Then

            ' For Height 20, halfHeight is 10: the top band covers rows 2 to 9 and the bottom band
            ' rows 10 to 17.
            Dim topBandRect As New Rectangle(2, _
                                             2, _
                                             CInt(currSize), _
                                             halfHeight - 2)

            ' The bottom band runs from colour2 back to colour1, mirroring the top band so colour2
            ' meets itself at the centre line.
            Dim bottomBandRect As New Rectangle(2, _
                                                halfHeight, _
                                                CInt(currSize), _
                                                halfHeight - 2)

            ' A 2-pixel solid strip in colour2 covers the rows where the two bands meet (rows 9
            ' and 10 for Height 20), hiding any seam between the gradients.
            Dim stripRect As New Rectangle(2, _
                                           halfHeight - 1, _
                                           CInt(currSize), _
                                           2)

            Using grad1 As New LinearGradientBrush(topBandRect, _gcolor1, _gcolor2, LinearGradientMode.Vertical), _
                  grad2 As New LinearGradientBrush(bottomBandRect, _gcolor2, _gcolor1, LinearGradientMode.Vertical), _
                  stripBrush As New SolidBrush(_gcolor2)

                e.Graphics.FillRectangle(grad1, topBandRect)
                e.Graphics.FillRectangle(grad2, bottomBandRect)
                e.Graphics.FillRectangle(stripBrush, stripRect)
            End Using


        Else

            ' Only the width changes, so the fill keeps the 3-pixel inset position and height of
            ' barRect.
            barRect.Width = CInt(currSize)
            ' The cast works because the first four GradientModeEnum members share
            ' LinearGradientMode's values 0 to 3 in the same order; HighLight never reaches this
            ' branch.
            Using gradientBrush As New LinearGradientBrush(barRect, _gcolor1, _gcolor2, CType(_gradMode, LinearGradientMode))
                e.Graphics.FillRectangle(gradientBrush, barRect)
            End Using

        End If

        ' Gaps are painted over the fill in BackColor rather than drawing separate blocks. With
        ' SegmentSize 6 and SegmentGap 1 the gaps start at x = 6, 13, 20 and stop once x reaches
        ' the fill length. With SegmentSize and SegmentGap adding up to 0 or less there is no gap to
        ' paint, and the loop would never reach the fill length.
        If _segmented AndAlso _segmentSize + _segmentGap > 0 Then
            ' The first gap starts after one full segment, so the bar always opens with a block of
            ' SegmentSize pixels.
            Dim c As Integer = CInt(_segmentSize)
            Using bkBrush As New SolidBrush(BackColor)
                Do Until c >= currSize
                    ' Each gap runs from y = 2 down through Height - 3 rows (17 rows for Height
                    ' 20), covering the whole fill height in either fill mode.
                    Dim gapRect As New Rectangle(c, _
                                                 2, _
                                                 CInt(_segmentGap), _
                                                 barRect.Height + 3)

                    e.Graphics.FillRectangle(bkBrush, gapRect)
                    ' Each step advances one segment plus one gap; the loop ends at the fill
                    ' length as computed above, after the 4-pixel reduction.
                    c = CInt(c + (_segmentSize + _segmentGap))
                Loop
            End Using

        End If

        ' The overlay is drawn last so it sits on top of both the fill and the gaps.
        DrawOverlay()

    End Sub

    ''' <summary>
    ''' Builds the overlay string for the chosen OverlayStyle, measures it with _font, centres it
    ''' vertically and places it horizontally by TextAlign, then draws it in ForeColor.
    ''' </summary>
    Private Sub DrawOverlay()

        If _overLayID = OverlayStyleEnum.None Then Exit Sub
        Dim textPos As Point
        Dim stringSize As SizeF
        Dim textY As Integer
        ' Unlike OnPaint's fill length this is not reduced by 4, so it is the raw proportional end
        ' of the bar used for Track placement.
        Dim fillEnd As Integer = CInt(Me.Width / _maxValue * _cVal)
        Dim curString As String = ""

        Select Case OverlayStyle
            Case OverlayStyleEnum.Percent
                ' FormatPercent with 0 decimal places turns 25 of 100 into a whole percent such as
                ' 25%; the exact text follows the current culture.
                stringSize = g.MeasureString(FormatPercent((_cVal / _maxValue), 0, TriState.False, TriState.False, TriState.True), _font)
                curString = FormatPercent((_cVal / _maxValue), 0, TriState.False, TriState.False, TriState.True)
            Case OverlayStyleEnum.Value
                stringSize = g.MeasureString(CStr(_cVal), _font)
                curString = CStr(_cVal)
            Case OverlayStyleEnum.Text
                stringSize = g.MeasureString(_text, _font)
                curString = _text
        End Select

        ' Vertical centring: Height 20 and a string height of 13 give 3.5, which CInt rounds to 4.
        textY = CInt((Me.Height - stringSize.Height) / 2)

        Select Case _textAlign
            Case TextAlignEnum.Left
                textPos = New Point(1, textY)
            Case TextAlignEnum.Center
                textPos = New Point(CInt((Me.Width / 2) - (stringSize.Width / 2)), textY)
            Case TextAlignEnum.Right
                textPos = New Point(CInt(Me.Width - (stringSize.Width)), textY)
            Case TextAlignEnum.Track
                ' Track mode places the text 5 pixels right of the fill end while the text fits;
                ' e.g. Width 200, MaxValue 100, Value 25 and text width 30 give x = 55, but at
                ' Value 90 the sum 180 + 30 reaches 200, so the text is right-aligned at x = 170.
                If fillEnd + stringSize.Width < Me.Width Then
                    textPos = New Point(CInt(Me.Width / _maxValue * _cVal + 5), textY)
                Else
                    textPos = New Point(CInt(Me.Width - stringSize.Width), textY)
                End If
        End Select

        Using textBrush As New SolidBrush(ForeColor)
            g.DrawString(curString, _font, textBrush, textPos)
        End Using

    End Sub

    ''' <summary>
    ''' _preset starts at None even though the starting colours match h4xGreen.
    ''' </summary>
    Private _cVal As Double = 25
    ''' <summary>
    ''' The two gradient end colours; in HighLight mode colour2 is the centre colour and colour1 the
    ''' top and bottom edges.
    ''' </summary>
    Private _gcolor1 As Color = Color.PaleGreen
    Private _gcolor2 As Color = Color.LimeGreen
    ''' <summary>
    ''' Stored as Integer and converted back to GradientModeEnum by the GradientMode property; the
    ''' default is the two-band HighLight fill.
    ''' </summary>
    Private _gradMode As Integer = GradientModeEnum.HighLight
    Private _segmented As Boolean = False
    ''' <summary>
    ''' Kept as Double while exposed as Integer so the segment loop in OnPaint can compare against
    ''' the fractional fill length.
    ''' </summary>
    Private _segmentSize As Double = 6
    Private _segmentGap As Double = 1
    Private _borderStyleID As Border3DStyle = Border3DStyle.Flat
    Private _borderSideID As Border3DSide = Border3DSide.All
    Private _overLayID As OverlayStyleEnum = OverlayStyleEnum.None
    Private _roundCorners As Boolean
    ''' <summary>
    ''' Only remembers the last chosen preset for the getter; painting reads the colour fields, not
    ''' this value.
    ''' </summary>
    Private _preset As Integer
    ''' <summary>
    ''' Never below 1 once set through MaxValue, which keeps the divisions in OnPaint and
    ''' DrawOverlay away from zero.
    ''' </summary>
    Private _maxValue As Double = 100
    Private _text As String
    Private _textAlign As TextAlignEnum = TextAlignEnum.Track
    ''' <summary>
    ''' The overlay font; the Font property replaces this instance rather than sharing the caller's.
    ''' </summary>
    Private _font As Font = New Font("Tahoma", 8, FontStyle.Regular)
    ''' <summary>
    ''' The Graphics of the paint pass in progress, set at the top of OnPaint and used by
    ''' DrawOverlay.
    ''' </summary>
    Private g As Graphics

    ''' <summary>
    ''' Always reports True and ignores assignments, so double buffering cannot be switched off.
    ''' </summary>
    Protected Overrides Property DoubleBuffered() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    <Description("Sets alignment of overlay text.")> _
    <Category("Appearance")> _
    Public Property TextAlign() As TextAlignEnum
        Get
            Return _textAlign
        End Get
        Set(ByVal value As TextAlignEnum)
            _textAlign = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Sets the control overlay's Font.")> _
    Public Overloads Property Font() As Font
        Get
            Return _font
        End Get
        Set(ByVal value As Font)
            ' A new Font is built from the given one and its Style, so the control holds its own
            ' instance; passing Nothing throws a NullReferenceException when value.Style is read.
            _font = New Font(value, value.Style)
            Invalidate()
        End Set
    End Property

    <Description("Sets the control's border style.")> _
    <Category("Appearance")> _
    Public Property BorderStyle() As Border3DStyle
        Get
            Return _borderStyleID
        End Get
        Set(ByVal value As Border3DStyle)
            _borderStyleID = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Sets the sides of the control affected by the BorderStyle property.")> _
    Public Property BorderSides() As Border3DSide
        Get
            Return _borderSideID
        End Get
        Set(ByVal value As Border3DSide)
            _borderSideID = value
            Invalidate()
        End Set
    End Property

    <Description("Draws rounded corner bitmap border similar to a standard progressbar control. Overrides BorderStyle and BorderSides.")> _
    <Category("Appearance")> _
    Public Property RoundCorners() As Boolean
        Get
            Return _roundCorners
        End Get
        Set(ByVal value As Boolean)
            ' When True, OnPaint ignores BorderStyle and BorderSides and draws the bitmap
            ' background instead.
            _roundCorners = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Pre-made Gradient themes.")> _
    Public Property GradientPreset() As GradientPresetEnum
        Get
            Return CType(_preset, GradientPresetEnum)
        End Get
        Set(ByVal value As GradientPresetEnum)
            ' Presets work by assigning both gradient colours through their properties, whose
            ' setters repaint; None leaves the current colours unchanged and triggers no repaint.
            _preset = value
            Select Case value
                Case GradientPresetEnum.None
                Case GradientPresetEnum.BlackGlass
                    ' Setting GradientColor1 or GradientColor2 later does not reset _preset, so
                    ' the getter can report a preset whose colours have since been changed.
                    GradientColor1 = Color.White
                    GradientColor2 = Color.Black
                Case GradientPresetEnum.GreenGlass
                    GradientColor1 = Color.Honeydew
                    GradientColor2 = Color.DarkGreen
                Case GradientPresetEnum.OrangeGlass
                    GradientColor1 = Color.Linen
                    GradientColor2 = Color.Orange
                Case GradientPresetEnum.Copper
                    GradientColor1 = Color.MistyRose
                    GradientColor2 = Color.Brown
                Case GradientPresetEnum.Steel
                    GradientColor1 = Color.WhiteSmoke
                    GradientColor2 = Color.LightSlateGray
                Case GradientPresetEnum.PlumGlass
                    GradientColor1 = Color.LavenderBlush
                    GradientColor2 = Color.Purple
                Case GradientPresetEnum.BlueGlass
                    GradientColor1 = Color.PowderBlue
                    GradientColor2 = Color.DodgerBlue
                Case GradientPresetEnum.RedGlass
                    GradientColor1 = Color.SeaShell
                    GradientColor2 = Color.Red
                Case GradientPresetEnum.Gold
                    GradientColor1 = Color.PapayaWhip
                    GradientColor2 = Color.DarkGoldenrod
                Case GradientPresetEnum.WindowsGreen
                    GradientColor1 = Color.MintCream
                    GradientColor2 = Color.LimeGreen
                Case GradientPresetEnum.h4xGreen
                    GradientColor1 = Color.PaleGreen
                    GradientColor2 = Color.LimeGreen
            End Select
        End Set
    End Property

    ''' <summary>
    ''' None is 0, matching the default of the _preset field.
    ''' </summary>
    Public Enum GradientPresetEnum
        None
        WindowsGreen
        BlackGlass
        BlueGlass
        Copper
        Gold
        GreenGlass
        OrangeGlass
        PlumGlass
        RedGlass
        Steel
        h4xGreen
    End Enum

    <Category("Appearance")> _
    <Description("Defines the gradient directional fill for the underlying brush.")> _
    Public Property GradientMode() As GradientModeEnum
        Get
            Return CType(_gradMode, GradientModeEnum)
        End Get
        Set(ByVal value As GradientModeEnum)
            _gradMode = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The first four members must keep the order and values of LinearGradientMode because OnPaint
    ''' casts directly between them.
    ''' </summary>
    Public Enum GradientModeEnum
        Horizontal
        Vertical
        ForwardDiagonal
        BackWardDiagonal
        HighLight
    End Enum

    <Description("Gets or Sets the top or left gradient blend color of the gauge.")> _
    <Category("Appearance")> _
    Public Property GradientColor1() As Color
        Get
            Return _gcolor1
        End Get
        Set(ByVal value As Color)
            _gcolor1 = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Gets or Sets the bottom or right gradient blend color of the gauge.")> _
    Public Property GradientColor2() As Color
        Get
            Return _gcolor2
        End Get
        Set(ByVal value As Color)
            _gcolor2 = value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets a value indicating if the control fill is continuous or segmented.")> _
    <Category("Appearance")> _
    Public Property Segmented() As Boolean
        Get
            Return _segmented
        End Get
        Set(ByVal value As Boolean)
            _segmented = value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets a value the size of the segment blocks in pixels painted on the control. Maximum value is control width.")> _
    <Category("Appearance")> _
    Public Property SegmentSize() As Integer
        Get
            Return CInt(_segmentSize)
        End Get
        Set(ByVal value As Integer)
            ' A size of Width or more is silently ignored, keeping the old size; e.g. on a
            ' 200-pixel control 250 is dropped while 199 is accepted. The repaint happens either
            ' way.
            If value < Me.Width Then _segmentSize = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Gets or Sets a value the size in pixels of the gaps seperating segment blocks painted on the control. Maximum value is 1/2 control width.")> _
    Public Property SegmentGap() As Integer
        Get
            Return CInt(_segmentGap)
        End Get
        Set(ByVal value As Integer)
            ' Uses integer division, so on a 200-pixel control gaps up to 99 are accepted and 100
            ' or more leave the old gap in place.
            If value < (Me.Width \ 2) Then _segmentGap = value
            Invalidate()
        End Set
    End Property

    <Description("Integer. Gets or Sets the current value of the gauge.")> _
    <Category("Behavior")> _
    Public Property OverlayStyle() As OverlayStyleEnum
        Get
            Return _overLayID
        End Get
        Set(ByVal value As OverlayStyleEnum)
            _overLayID = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")> _
    <Description("String. Gets or Sets the current text of the control. If OverlayStyle is set to Text, this value is drawn to the control.")> _
    Public Property OverLayText() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
            Invalidate()
        End Set
    End Property

    <Description("Integer. Gets or Sets the current value of the gauge.")> _
    <Category("Behavior")> _
    Public Property Value() As Integer
        Get
            Return CInt(_cVal)
        End Get
        Set(ByVal value As Integer)
            ' Clamps into the range 0 to MaxValue: with MaxValue 100, -5 stores 0 and 150 stores
            ' 100.
            Select Case value
                Case Is < 0 : _cVal = 0
                Case Is > CInt(_maxValue) : _cVal = _maxValue
                Case Else : _cVal = value
            End Select
            Invalidate()
        End Set
    End Property


    <Description("Integer. Gets or Sets the maximum value of the gauge.")> _
    <Category("Behavior")> _
    Public Property MaxValue() As Integer
        Get
            Return CInt(_maxValue)
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative maxima become 1 so the gauge never divides by zero. The stored
            ' value is not re-clamped, so a Value above a newly lowered maximum stays until Value
            ' is set again.
            Select Case value
                Case Is > 0 : _maxValue = value
                Case Else : _maxValue = 1
            End Select
            Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' This and the following shadowed properties hide inherited members from the property grid and
    ''' code completion; each getter returns Nothing and each setter discards its value.
    ''' </summary>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property Padding() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property BackgroundImage() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property BackgroundImageLayout() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property ContextMenuStrip() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property RightToLeft() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AllowDrop() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property Margin() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property MaximumSize() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property MinimumSize() As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Track is 0, but the field default sets it explicitly as well; OverlayStyleEnum likewise
    ''' starts at None, which draws no overlay.
    ''' </summary>
    Public Enum TextAlignEnum
        Track
        Left
        Center
        Right
    End Enum

    Public Enum OverlayStyleEnum
        None
        Value
        Percent
        Text
    End Enum

End Class
