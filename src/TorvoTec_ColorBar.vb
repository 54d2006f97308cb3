' Draws a horizontal value slider: a bordered gradient bar, an optional bitmap stretched over it,
' and a five-sided pointer whose horizontal position maps linearly between MinimumValue and
' MaximumValue. Left-button presses and drags move the pointer, clamped to the bar, and store its
' pixel position in pointerX. The value is only derived from that position during the next paint,
' when OnPaint calls SizeModer and then RefreshValue. Setting Value or resizing the control sets
' placeFromValue, so that paint goes the other way and places the pointer from the value.
' ValueChanged is therefore raised during a repaint, not inside the mouse handlers or the Value
' setter.
Imports System.ComponentModel

Partial Public Class TorvoTec_ColorBar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Pointer position in control pixels, kept as Single; it carries the position from the mouse
    ''' handlers to RefreshValue.
    ''' </summary>
    Private pointerX As Single
    ''' <summary>
    ''' Pointer position in value units; it can be fractional when derived from a pixel position.
    ''' </summary>
    Private pointerValue As Single
    ''' <summary>
    ''' Value last reported through ValueChanged; RefreshValue compares against it so repeated
    ''' paints raise nothing new.
    ''' </summary>
    Private raisedValue As Single

    ''' <summary>
    ''' Bitmap drawn over the gradient bar; it falls back to PictureBox1.Image when set to Nothing.
    ''' </summary>
    Private bmp As Bitmap
    Private _imageLocation As Point
    Private pointerLocation As Point
    Private _imageSize As Size
    ''' <summary>
    ''' Five vertices of the pointer outline, rewritten by draw on each paint.
    ''' </summary>
    Private pts(4) As Point

    ''' <summary>
    ''' Y of the pointer's tip; Stretch and AutoSiza set it to the bar height, so the pointer hangs
    ''' just below the bar.
    ''' </summary>
    Private _trackY As Integer

    ''' <summary>
    ''' Single so that a value read from a pixel position keeps its fraction until the Integer Value
    ''' getter converts it.
    ''' </summary>
    Private _value As Single
    Private _MinV As Integer
    Private _MaxV As Integer

    Private pointerColor As Color
    Private pointerGradientColor As Color

    Private _trackColor As Color
    Private _gradientTrackColor As Color

    Private _mouseMoveTrackColor As Color
    Private _mouseMoveGradientTrackColor As Color
    Private _mouseDownTrackColor As Color
    Private _mouseDownGradientTrackColor As Color

    Private _barBorderColor As Color
    Private _barGradientColor1 As Color
    Private _barGradientColor2 As Color

    Private _barBorderWidth As Integer

    Private placeFromValue As Boolean
    Private barStyleChanged As Boolean

    ''' <summary>
    ''' Raised only from RefreshValue, which runs during a paint.
    ''' </summary>
    Event ValueChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Chooses how SizeModer fits the bar: Normal keeps ImageSize and ImageLocation as set, Stretch
    ''' fits the bar to the control, and AutoSiza fits the control to the bitmap.
    ''' </summary>
    Enum MyReturnedValues
        Normal
        Stretch
        AutoSiza

    End Enum

    Private _sizeMode As MyReturnedValues

    Private gpSlider As System.Drawing.Drawing2D.GraphicsPath

#Region "Props"
    <Description("The image used for this trackbar."), Category("Image")> _
Public Property BarImage() As Bitmap
        Get
            ' A read with no image set stores PictureBox1.Image in bmp, so this getter changes
            ' state.
            If IsNothing(bmp) Then bmp = PictureBox1.Image
            Return bmp
        End Get
        Set(ByVal value As Bitmap)
            bmp = value
            If IsNothing(bmp) Then bmp = PictureBox1.Image
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' In Stretch mode, and in AutoSiza mode with a bitmap, SizeModer overwrites this on the next
    ''' normal paint, so a value set here only lasts in Normal mode.
    ''' </summary>
    <Description("Gets or sets the used image as trackbar size."), Category("Image Size")> _
    Public Property ImageSize() As Size
        Get
            Return _imageSize
        End Get
        Set(ByVal value As Size)
            _imageSize = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Like ImageSize, SizeModer resets this to (6, 0) in Stretch and AutoSiza modes.
    ''' </summary>
    <Description("Gets or sets the used image as trackbar Location."), Category("Image Location")> _
    Public Property ImageLocation() As Point
        Get
            Return _imageLocation
        End Get
        Set(ByVal value As Point)
            _imageLocation = value
            ' The pointer reaches 6 pixels left of pointerLocation.X, so a left edge under 6 would
            ' clip it at the control's edge.
            If _imageLocation.X < 6 Then _imageLocation.X = 6
            ' A pointer lying left of the new left edge is moved onto that edge.
            If pointerLocation.X < _imageLocation.X Then pointerLocation.X = _imageLocation.X
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the used image as track vector Y axis location."), Category("Track Y")> _
    Public Property Track_Y() As Integer
        Get
            Return _trackY
        End Get
        Set(ByVal value As Integer)
            ' Stretch and AutoSiza reset this to the bar height in SizeModer.
            _trackY = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the TrackBar Boarder Width."), Category("TrackBar Boarder Width")> _
        Public Property TrackBarBoarderWidth() As Integer
        Get
            Return _barBorderWidth
        End Get
        Set(ByVal value As Integer)
            ' Setting this routes the next paint through the barStyleChanged branch of OnPaint, as
            ' the border color and gradient color setters below also do.
            _barBorderWidth = value
            barStyleChanged = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the maximum value of the colorbar."), Category("MaximumValue")> _
    Public Property MaximumValue() As Integer
        Get
            Return _MaxV
        End Get
        Set(ByVal value As Integer)
            ' Changing the range keeps the pointer's pixel position; the next normal paint
            ' re-reads the value from that position, which can raise ValueChanged. The current
            ' value is not re-clamped here.
            _MaxV = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the minimum value of the colorbar."), Category("MinimumValue")> _
    Public Property MinimumValue() As Integer
        Get
            Return _MinV
        End Get
        Set(ByVal value As Integer)
            _MinV = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the value of the colorbar."), Category("Value")> _
    Public Property Value() As Integer
        Get
            ' The implicit Single to Integer conversion rounds to the nearest whole number with
            ' halves to even, so a stored 0.5 reads as 0.
            Return _value
        End Get
        Set(ByVal value As Integer)
            ' Clamping happens only when the new value differs; an equal value still repositions
            ' the pointer below. With Minimum 0 and Maximum 100, setting 150 stores 100.
            If _value <> value Then
                If value < _MinV Then
                    _value = _MinV
                ElseIf value > _MaxV Then
                    _value = _MaxV
                Else
                    _value = value
                End If
            End If


            pointerValue = _value
            ' placeFromValue makes the next paint place the pointer from this value instead of
            ' reading the value from the pointer.
            placeFromValue = True
            pointerX = pointerLocation.X
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the color of the TrackVector."), Category("TrackColor")> _
    Public Property TrackColor() As Color
        Get
            Return _trackColor
        End Get
        Set(ByVal value As Color)
            _trackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Gradient TrackColor of the TrackVector."), Category("Gradient TrackColor")> _
    Public Property GradientTrackColor() As Color
        Get
            Return _gradientTrackColor
        End Get
        Set(ByVal value As Color)
            _gradientTrackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Boarder Color of the TrackBar."), Category("Bar Boarder Color")> _
    Public Property BarBoarderColor() As Color
        Get
            Return _barBorderColor
        End Get
        Set(ByVal value As Color)
            _barBorderColor = value
            barStyleChanged = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Gradient Color 1 of the TrackBar."), Category("Bar Gradient Color 1")> _
        Public Property BarGradientColor1() As Color
        Get
            Return _barGradientColor1
        End Get
        Set(ByVal value As Color)
            _barGradientColor1 = value
            barStyleChanged = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Gradient Color 2 of the TrackBar."), Category("Bar Gradient Color 2")> _
        Public Property BarGradientColor2() As Color
        Get
            Return _barGradientColor2
        End Get
        Set(ByVal value As Color)
            _barGradientColor2 = value
            barStyleChanged = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseMove TrackColor of the TrackVector."), Category("MouseMove TrackColor")> _
    Public Property MouseMoveTrackColor() As Color
        Get
            Return _mouseMoveTrackColor
        End Get
        Set(ByVal value As Color)
            _mouseMoveTrackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseMoveGradientTrackColor of the TrackVector."), Category("MouseMoveGradientTrackColor")> _
        Public Property MouseMoveGradientTrackColor() As Color
        Get
            Return _mouseMoveGradientTrackColor
        End Get
        Set(ByVal value As Color)
            _mouseMoveGradientTrackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseDownTrackColor of the TrackVector."), Category("MouseDownTrackColor")> _
    Public Property MouseDownTrackColor() As Color
        Get
            Return _mouseDownTrackColor
        End Get
        Set(ByVal value As Color)
            _mouseDownTrackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseDownGradientTrackColor of the TrackVector."), Category("MouseDownGradientTrackColor")> _
        Public Property MouseDownGradientTrackColor() As Color
        Get
            Return _mouseDownGradientTrackColor
        End Get
        Set(ByVal value As Color)
            _mouseDownGradientTrackColor = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Takes effect on the next normal paint, when OnPaint calls SizeModer.
    ''' </summary>
    Public Property SizeMode() As MyReturnedValues
        Get
            Return _sizeMode
        End Get
        Set(value As MyReturnedValues)
            _sizeMode = value
            Me.Invalidate()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Acts only while the left button is held, so plain hovering changes nothing here; MouseEnter
    ''' and MouseLeave handle the hover colors.
    ''' </summary>
    Private Sub ColorBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A cursor exactly at the bar's top-left corner leaves the pointer where it is.
            If Not _imageLocation = e.Location Then
                ' Strictly inside the bar the pointer follows the cursor, while a cursor exactly
                ' on the left or right edge matches none of the three tests and the pointer stays
                ' put. With the bar at X 6 and width 200, e.X 300 pins the pointer to 206 and e.X
                ' 2 pins it to 6.
                If e.X > _imageLocation.X And e.X < _imageSize.Width + _imageLocation.X Then
                    pointerLocation = e.Location
                    Me.Invalidate()
                End If
                If e.X > _imageSize.Width + _imageLocation.X Then
                    pointerLocation.X = _imageSize.Width + _imageLocation.X
                    Me.Invalidate()
                End If
                If e.X < _imageLocation.X Then
                    pointerLocation.X = _imageLocation.X
                    Me.Invalidate()
                End If
            End If

            ' Storing pointerX lets the next paint, with placeFromValue False, derive the value from
            ' this position.
            pointerX = pointerLocation.X

            ' While dragging, the pointer uses the mouse-down colors until MouseLeave restores the
            ' track colors.
            pointerColor = _mouseDownTrackColor
            pointerGradientColor = _mouseDownGradientTrackColor


            Me.Invalidate()
        End If
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A failing statement, such as converting a non-finite position into pointerLocation.X, is
        ' skipped and painting goes on with the next one.
        On Error Resume Next
        MyBase.OnPaint(e)


        ' barStyleChanged is set by the bar border and gradient setters. That paint places the
        ' pointer from pointerValue without calling SizeModer or RefreshValue and raises no
        ' ValueChanged, then clears barStyleChanged.
        If barStyleChanged Then


            ' Same placement as the placeFromValue branch of RefreshValue, repeated here because
            ' this branch skips that method.
            Dim total = -_MinV + _MaxV

            Dim pixelsPerUnit As Single
            Dim zeroOffset As Single


            Dim myZero = -_MinV


            pixelsPerUnit = _imageSize.Width / total
            zeroOffset = myZero * pixelsPerUnit

            ' With Minimum -50, Maximum 50, bar width 200 and bar X 6, pixelsPerUnit is 2 and
            ' zeroOffset is 100, so pointerValue 25 gives 50 + 100 + 6 = 156.
            pointerX = pointerValue * pixelsPerUnit + zeroOffset + _imageLocation.X

            pointerLocation.X = pointerX



            Dim g = e.Graphics

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias



            ' Drawn in the order bar, bitmap, pointer, so the pointer sits on top of both.
            drawRect(g)
            If Not bmp Is PictureBox1.Image Then
                drawBMP(g)
            End If
            draw(g)

            barStyleChanged = False

        Else
            ' SizeModer runs first so that RefreshValue maps with the current bar width and
            ' position.
            SizeModer()
            RefreshValue()

            Dim g = e.Graphics

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            drawRect(g)
            ' If bmp is Nothing, DrawImage throws and On Error Resume Next carries on to draw the
            ' pointer.
            drawBMP(g)
            draw(g)
        End If


    End Sub

    Public Sub SizeModer()
        If _sizeMode = MyReturnedValues.Stretch Then
            ' The 14 and 9 margins keep the pointer inside the control: it spans 6 pixels each side
            ' of pointerLocation.X and 8 pixels below _trackY. A 200 x 40 control gives a 186 x 31
            ' bar at (6, 0), with the pointer in rows 31 to 39.
            _imageSize.Width = Width - 14
            _imageSize.Height = Height - 9
            _imageLocation.X = 6
            _imageLocation.Y = 0

            _trackY = _imageSize.Height


        ElseIf _sizeMode = MyReturnedValues.Normal Then


        ElseIf _sizeMode = MyReturnedValues.AutoSiza Then
            ' Setting Width and Height below raises SizeChanged, whose handler calls SizeModer
            ' again; that second pass computes the same sizes. A 100 x 20 bitmap makes the control
            ' 114 x 29.
            If Not IsNothing(bmp) Then
                _imageSize.Width = bmp.Width
                _imageSize.Height = bmp.Height
                _imageLocation.X = 6
                _imageLocation.Y = 0
                Width = _imageSize.Width + 14
                Height = _imageSize.Height + 9

                _trackY = _imageSize.Height


            Else
                ' With no bitmap, the fallback image is loaded so that a later call can size from
                ' it.
                bmp = PictureBox1.Image
            End If
        End If

    End Sub

    Public Sub draw(ByVal g As Graphics)
        ' pts must hold at least five points. The tip sits at (pointerLocation.X, _trackY), widens
        ' to 12 pixels at _trackY + 6 and ends in an 8-pixel base at _trackY + 8.
        pts(0).X = pointerLocation.X
        pts(0).Y = _trackY

        pts(1).X = pointerLocation.X + 6
        pts(1).Y = 6 + _trackY

        pts(2).X = pointerLocation.X + 4
        pts(2).Y = 8 + _trackY

        pts(3).X = pointerLocation.X - 4
        pts(3).Y = 8 + _trackY

        pts(4).X = pointerLocation.X - 6
        pts(4).Y = 6 + _trackY

        ' The gradient runs vertically from pointerColor at the tip to pointerGradientColor 10
        ' pixels lower, past the 8-pixel-high pointer, so the base stops short of the full second
        ' color.
        Using brush As New System.Drawing.Drawing2D.LinearGradientBrush( _
              New System.Drawing.Point(0, _trackY), _
              New System.Drawing.Point(0, _trackY + 10), _
              pointerColor, pointerGradientColor), p As New Pen(Color.Black, 1)

            g.FillPolygon(brush, pts)
            g.DrawPolygon(p, pts)
        End Using
    End Sub

    ''' <summary>
    ''' Stretches bmp into the bar rectangle, whatever the bitmap's own size.
    ''' </summary>
    Public Sub drawBMP(ByVal g As Graphics)
        g.DrawImage(bmp, New Rectangle(_imageLocation, _imageSize))
    End Sub

    Public Sub drawRect(ByVal g As Graphics)
        ' Angle 0 gives a left-to-right gradient from BarGradientColor1 to BarGradientColor2. The
        ' border pen is centered on the rectangle outline, so a wide border spreads half inside
        ' and half outside the bar.
        Using brush As New System.Drawing.Drawing2D.LinearGradientBrush( _
         New Rectangle(_imageLocation, _imageSize), _
         _barGradientColor1, _barGradientColor2, 0.0F), p As New Pen(_barBorderColor, _barBorderWidth)

            g.FillRectangle(brush, New Rectangle(_imageLocation, _imageSize))
            g.DrawRectangle(p, New Rectangle(_imageLocation, _imageSize))
        End Using
    End Sub

    ''' <summary>
    ''' Called by OnPaint after SizeModer. It converts between pointerX and pointerValue in the
    ''' direction placeFromValue selects, then reports a changed value.
    ''' </summary>
    Public Sub RefreshValue()


        Dim total As Single
        Dim pixelsPerUnit As Single


        Dim myZero As Single

        Dim unitsPerPixel As Single


        Dim zeroOffset As Single

        ' placeFromValue selects the direction of the mapping. False means the pointer moved, so the
        ' value is read from pointerX; True means the value was set, so the pointer is placed from
        ' pointerValue. placeFromValue is cleared at the end either way.
        If placeFromValue = False Then


            total = -_MinV + _MaxV


            myZero = -_MinV


            unitsPerPixel = total / _imageSize.Width


            ' Inverse of the pointer mapping. With Minimum -50, Maximum 50, bar width 200 and
            ' _imageLocation.X 6, pointerX 107 gives (101 * 0.5) - 50 = 0.5, so pointerValue can be
            ' fractional.
            pointerValue = (pointerX - _imageLocation.X) * unitsPerPixel - myZero
            ' The mouse handlers keep the pointer between the bar's edges, so after a drag the
            ' result runs from MinimumValue at the left edge to MaximumValue at the right.
            _value = pointerValue


        End If
        If placeFromValue = True Then


            total = -_MinV + _MaxV


            myZero = -_MinV


            pixelsPerUnit = _imageSize.Width / total
            zeroOffset = myZero * pixelsPerUnit

            ' For the same layout as above, pointerValue -50 gives -100 + 100 + 6 = 6, the bar's
            ' left edge.
            pointerX = pointerValue * pixelsPerUnit + zeroOffset + _imageLocation.X
            pointerLocation.X = pointerX
        End If

        ' This runs on every paint outside the barStyleChanged branch, including hover and resize
        ' repaints, so the event is raised only when the value differs from the last one raised.
        If _value <> raisedValue Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        raisedValue = _value

        placeFromValue = False
    End Sub

    ''' <summary>
    ''' Restores the idle track colors, however the pointer was last colored.
    ''' </summary>
    Private Sub ColorBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        pointerColor = _trackColor
        pointerGradientColor = _gradientTrackColor
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Same clamping as ColorBar_MouseMove, so a single click jumps the pointer to the cursor
    ''' without a drag.
    ''' </summary>
    Private Sub ColorBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Not _imageLocation = e.Location Then

                If e.X > _imageLocation.X And e.X < _imageSize.Width + _imageLocation.X Then
                    pointerLocation = e.Location
                    Me.Invalidate()
                End If
                If e.X > _imageSize.Width + _imageLocation.X Then
                    pointerLocation.X = _imageSize.Width + _imageLocation.X
                    Me.Invalidate()
                End If
                If e.X < _imageLocation.X Then
                    pointerLocation.X = _imageLocation.X
                    Me.Invalidate()
                End If
            End If

            pointerX = pointerLocation.X

            pointerColor = _mouseDownTrackColor
            pointerGradientColor = _mouseDownGradientTrackColor


            Me.Invalidate()
        End If
    End Sub

    Private Sub ColorBar_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' placeFromValue keeps the value fixed across a resize, so the pointer moves to match the
        ' new bar width.
        placeFromValue = True
        ' Refits the bar to the new control size in Stretch mode before the repaint maps the value
        ' onto it.
        SizeModer()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Hover colors; a press or drag replaces them with the mouse-down colors.
    ''' </summary>
    Private Sub ColorBar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        pointerColor = _mouseMoveTrackColor
        pointerGradientColor = _mouseMoveGradientTrackColor
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Each tick repaints, and every normal paint runs SizeModer and RefreshValue, so the layout
    ''' and ValueChanged catch up even without input.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Invalidate()
    End Sub
End Class
