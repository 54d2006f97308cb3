Imports System.ComponentModel

Partial Public Class TorvoTec_ColorBar
    Inherits System.Windows.Forms.UserControl

    Private ptx As Single
    Private VValue As Single
    Private raisedValue As Single

    Private bmp As Bitmap
    Private Pt As Point
    Private Pt2 As Point
    Private sz As Size
    Private pts(4) As Point

    Private y As Integer

    Private _value As Single
    Private _MinV As Integer
    Private _MaxV As Integer

    Private color1 As Color
    Private color2 As Color

    Private c1 As Color
    Private c2 As Color

    Private c3 As Color
    Private c4 As Color
    Private c5 As Color
    Private c6 As Color

    Private BMPboarderColor As Color
    Private BMPColor1 As Color
    Private BMPColor2 As Color

    Private BMPBoarderWidth As Integer

    Private T As Boolean
    Private CB As Boolean

    Event ValueChanged(sender As Object, e As EventArgs)

    Enum MyReturnedValues
        Normal
        Stretch
        AutoSiza

    End Enum

    Private SZMD As MyReturnedValues

    Private gpSlider As System.Drawing.Drawing2D.GraphicsPath

#Region "Props"
    <Description("The image used for this trackbar."), Category("Image")> _
Public Property BarImage() As Bitmap
        Get
            ' Nothing is replaced by the designer's PictureBox1 image, so the getter falls back to
            ' it.
            If IsNothing(bmp) Then bmp = PictureBox1.Image
            Return bmp
        End Get
        Set(ByVal value As Bitmap)
            bmp = value
            If IsNothing(bmp) Then bmp = PictureBox1.Image
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the used image as trackbar size."), Category("Image Size")> _
    Public Property ImageSize() As Size
        Get
            Return sz
        End Get
        Set(ByVal value As Size)
            sz = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the used image as trackbar Location."), Category("Image Location")> _
    Public Property ImageLocation() As Point
        Get
            Return Pt
        End Get
        Set(ByVal value As Point)
            Pt = value
            ' The pointer reaches 6 pixels left of Pt2.X, so a left edge under 6 would clip it at
            ' the control's edge.
            If Pt.X < 6 Then Pt.X = 6
            ' A pointer lying left of the new left edge is moved onto that edge.
            If Pt2.X < Pt.X Then Pt2.X = Pt.X
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the used image as track vector Y axis location."), Category("Track Y")> _
    Public Property Track_Y() As Integer
        Get
            Return y
        End Get
        Set(ByVal value As Integer)
            y = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the TrackBar Boarder Width."), Category("TrackBar Boarder Width")> _
        Public Property TrackBarBoarderWidth() As Integer
        Get
            Return BMPBoarderWidth
        End Get
        Set(ByVal value As Integer)
            BMPBoarderWidth = value
            CB = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the maximum value of the colorbar."), Category("MaximumValue")> _
    Public Property MaximumValue() As Integer
        Get
            Return _MaxV
        End Get
        Set(ByVal value As Integer)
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
            ' _value is Single, and the implicit conversion rounds to the nearest integer, with
            ' ties going to even.
            Return _value
        End Get
        Set(ByVal value As Integer)
            ' Input is clamped to MinimumValue..MaximumValue. Changing the limits later does not
            ' re-clamp a stored value.
            If _value <> value Then
                If value < _MinV Then
                    _value = _MinV
                ElseIf value > _MaxV Then
                    _value = _MaxV
                Else
                    _value = value
                End If
            End If


            VValue = _value
            ' T makes the next paint place the pointer from this value instead of reading the
            ' value from the pointer.
            T = True
            ptx = Pt2.X
            Me.Invalidate()
            Me.Invalidate()
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the color of the TrackVector."), Category("TrackColor")> _
    Public Property TrackColor() As Color
        Get
            Return c1
        End Get
        Set(ByVal value As Color)
            c1 = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Gradient TrackColor of the TrackVector."), Category("Gradient TrackColor")> _
    Public Property GradientTrackColor() As Color
        Get
            Return c2
        End Get
        Set(ByVal value As Color)
            c2 = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Boarder Color of the TrackBar."), Category("Bar Boarder Color")> _
    Public Property BarBoarderColor() As Color
        Get
            Return BMPboarderColor
        End Get
        Set(ByVal value As Color)
            BMPboarderColor = value
            CB = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Gradient Color 1 of the TrackBar."), Category("Bar Gradient Color 1")> _
        Public Property BarGradientColor1() As Color
        Get
            Return BMPColor1
        End Get
        Set(ByVal value As Color)
            BMPColor1 = value
            CB = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the Bar Gradient Color 2 of the TrackBar."), Category("Bar Gradient Color 2")> _
        Public Property BarGradientColor2() As Color
        Get
            Return BMPColor2
        End Get
        Set(ByVal value As Color)
            BMPColor2 = value
            CB = True
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseMove TrackColor of the TrackVector."), Category("MouseMove TrackColor")> _
    Public Property MouseMoveTrackColor() As Color
        Get
            Return c3
        End Get
        Set(ByVal value As Color)
            c3 = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseMoveGradientTrackColor of the TrackVector."), Category("MouseMoveGradientTrackColor")> _
        Public Property MouseMoveGradientTrackColor() As Color
        Get
            Return c4
        End Get
        Set(ByVal value As Color)
            c4 = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseDownTrackColor of the TrackVector."), Category("MouseDownTrackColor")> _
    Public Property MouseDownTrackColor() As Color
        Get
            Return c5
        End Get
        Set(ByVal value As Color)
            c5 = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Gets or sets the MouseDownGradientTrackColor of the TrackVector."), Category("MouseDownGradientTrackColor")> _
        Public Property MouseDownGradientTrackColor() As Color
        Get
            Return c6
        End Get
        Set(ByVal value As Color)
            c6 = value
            Me.Invalidate()
        End Set
    End Property
    Public Property SizeMode() As MyReturnedValues
        Get
            Return SZMD
        End Get
        Set(value As MyReturnedValues)
            SZMD = value
            Me.Invalidate()
        End Set
    End Property

#End Region

    Private Sub ColorBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A press at the bar's top-left corner itself is ignored.
            If Not Pt = e.Location Then
                ' Only a press strictly inside the bar moves the pointer to it. Beyond either edge
                ' the pointer is clamped to that edge, and a press exactly on an edge leaves it
                ' where it was.
                If e.X > Pt.X And e.X < sz.Width + Pt.X Then
                    Pt2 = e.Location
                    Me.Invalidate()
                End If
                If e.X > sz.Width + Pt.X Then
                    Pt2.X = sz.Width + Pt.X
                    Me.Invalidate()
                End If
                If e.X < Pt.X Then
                    Pt2.X = Pt.X
                    Me.Invalidate()
                End If
            End If

            ' Storing ptx lets the next paint, with T False, derive the value from this position.
            ptx = Pt2.X

            color1 = c5
            color2 = c6


            Me.Invalidate()
        End If
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A failing statement, such as converting a non-finite position into Pt2.X, is skipped and
        ' painting goes on with the next one.
        On Error Resume Next
        MyBase.OnPaint(e)


        ' CB is set by the bar border and gradient setters. That paint places the pointer from
        ' VValue without calling SizeModer or RefreshValue and raises no ValueChanged, then clears
        ' CB.
        If CB Then


            Dim total = -_MinV + _MaxV

            Dim d As Single
            Dim quint As Single


            Dim myZero = -_MinV


            ' When Minimum equals Maximum, total is zero and these divisions yield a non-finite
            ' position.
            d = sz.Width / total
            quint = myZero * d

            ptx = VValue * d + quint + Pt.X

            Pt2.X = ptx



            Dim g = e.Graphics

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias



            drawRect(g)
            ' The designer's default image is not drawn on this path; only an image assigned
            ' through BarImage is.
            If bmp Is PictureBox1.Image Then
            Else

                If Not bmp Is PictureBox1.Image Then
                    drawBMP(g)
                End If
            End If
            draw(g)

            CB = False

        Else
            SizeModer()
            RefreshValue()

            Dim g = e.Graphics

            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            drawRect(g)
            ' Order matters: the gradient bar goes first, the image over it, and the pointer last
            ' so it stays on top.
            drawBMP(g)
            draw(g)
        End If


    End Sub

    Public Sub SizeModer()
        ' Normal keeps ImageSize and ImageLocation as set, Stretch fits the bar to the control,
        ' and AutoSiza fits the control to the image.
        If SZMD = MyReturnedValues.Stretch Then
            ' The 14 and 9 margins keep the pointer inside the control: it spans 6 pixels each
            ' side of Pt2.X and 8 pixels below y. A 200 x 40 control gives a 186 x 31 bar at (6,
            ' 0), with the pointer in rows 31 to 39.
            sz.Width = Width - 14
            sz.Height = Height - 9
            Pt.X = 6
            Pt.Y = 0

            y = sz.Height


        ElseIf SZMD = MyReturnedValues.Normal Then


        ElseIf SZMD = MyReturnedValues.AutoSiza Then
            If Not IsNothing(bmp) Then
                sz.Width = bmp.Width
                sz.Height = bmp.Height
                Pt.X = 6
                Pt.Y = 0
                ' Assigning Width and Height raises SizeChanged, which runs SizeModer again. The
                ' second pass computes the same sizes, so it stops there.
                Width = sz.Width + 14
                Height = sz.Height + 9

                y = sz.Height


            Else
                ' With no image the size is left alone and only the fallback image is stored for
                ' the next pass.
                bmp = PictureBox1.Image
            End If
        End If

    End Sub

    Public Sub draw(ByVal g As Graphics)
        ' pts must hold at least five points. The tip sits at (Pt2.X, y), widens to 12 pixels at y
        ' + 6 and ends in an 8-pixel base at y + 8.
        pts(0).X = Pt2.X
        pts(0).Y = 0 + y

        pts(1).X = Pt2.X + 6
        pts(1).Y = 6 + y

        pts(2).X = Pt2.X + 4
        pts(2).Y = 8 + y

        pts(3).X = Pt2.X - 4
        pts(3).Y = 8 + y

        pts(4).X = Pt2.X - 6
        pts(4).Y = 6 + y

        Using a As New System.Drawing.Drawing2D.LinearGradientBrush( _
              New System.Drawing.Point(0, y + 0), _
              New System.Drawing.Point(0, y + 10), _
              color1, color2), p As New Pen(Color.Black, 1I)

            g.FillPolygon(a, pts)
            g.DrawPolygon(p, pts)
        End Using
    End Sub

    Public Sub drawBMP(ByVal g As Graphics)
        g.DrawImage(bmp, New Rectangle(Pt, sz))
    End Sub

    Public Sub drawRect(ByVal g As Graphics)
        ' Angle 0 runs the gradient left to right, from BarGradientColor1 to BarGradientColor2.
        Using gbmp As New System.Drawing.Drawing2D.LinearGradientBrush( _
         New Rectangle(Pt, sz), _
         BMPColor1, BMPColor2, 0.0F), p As New Pen(BMPboarderColor, BMPBoarderWidth)

            g.FillRectangle(gbmp, New Rectangle(Pt, sz))
            g.DrawRectangle(p, New Rectangle(Pt, sz))
        End Using
    End Sub

    Public Sub RefreshValue()


        Dim total As Single
        Dim quint As Single


        Dim myZero As Single

        Dim d As Single


        Dim T1 As Single
        Dim T2 As Single
        Dim T3 As Single
        Dim T4 As Single

        ' T selects the direction of the mapping. False means the pointer moved, so the value is
        ' read from ptx; True means the value was set, so the pointer is placed from VValue. T is
        ' cleared at the end either way.
        If T = False Then


            total = -_MinV + _MaxV


            myZero = -_MinV


            d = total / sz.Width
            quint = sz.Width / total


            ' Inverse of the pointer mapping. With Minimum -50, Maximum 50, bar width 200 and Pt.X
            ' 6, ptx 107 gives (101 * 0.5) - 50 = 0.5, so VValue can be fractional.
            VValue = (ptx - Pt.X) * d - myZero
            _value = VValue


        End If
        If T = True Then


            T1 = -_MinV + _MaxV


            T2 = -_MinV


            T3 = sz.Width / T1
            T4 = T2 * T3

            ' Same mapping as in OnPaint. Value 0 in the range above gives 0 * 2 + 100 + 6 = 106,
            ' the middle of the bar.
            ptx = VValue * T3 + T4 + Pt.X
            Pt2.X = ptx
        End If

        ' This runs on every paint that takes the non-CB branch, including hover and resize
        ' repaints, so the event is raised only when the value differs from the last one raised.
        If _value <> raisedValue Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        raisedValue = _value

        T = False
    End Sub

    Private Sub ColorBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        color1 = c1
        color2 = c2
        Me.Invalidate()
    End Sub

    Private Sub ColorBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Not Pt = e.Location Then

                If e.X > Pt.X And e.X < sz.Width + Pt.X Then
                    Pt2 = e.Location
                    Me.Invalidate()
                End If
                If e.X > sz.Width + Pt.X Then
                    Pt2.X = sz.Width + Pt.X
                    Me.Invalidate()
                End If
                If e.X < Pt.X Then
                    Pt2.X = Pt.X
                    Me.Invalidate()
                End If
            End If

            ptx = Pt2.X

            color1 = c5
            color2 = c6


            Me.Invalidate()
        End If
    End Sub

    Private Sub ColorBar_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' T keeps the value fixed across a resize, so the pointer moves to match the new bar
        ' width.
        T = True
        SizeModer()
        Me.Invalidate()
    End Sub

    Private Sub ColorBar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        color1 = c3
        color2 = c4
        Me.Invalidate()
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Invalidate()
    End Sub
End Class
