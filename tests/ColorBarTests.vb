''' <summary>
''' Drives TorvoTec_ColorBar through TestBar, which exposes mouse input and renders the control to a
''' bitmap, then checks pixels, properties and ValueChanged counts. Every test starts from Hosted,
''' whose range and geometry fix where the pointer lands: x = 6 + 200 × (Value + 50) / 100, so 0
''' gives 106 and 25 gives 156. Each change is applied by calling Painted, which runs OnPaint,
''' before the result is read back.
''' </summary>
Public Class ColorBarTests
    Private ReadOnly host As New Form()

    ' Minimum -50, Maximum 50, a 200 x 31 bar at (6, 0) and the pointer's tip on row 31. The first
    ' paint after the bar colours are set only places the pointer, so it is painted twice, as the
    ' Form shows it and as the mouse comes over it before a press.
    Private Function Hosted() As TestBar
        Dim bar As New TestBar With {.Size = New Size(220, 40)}
        host.Controls.Add(bar)
        bar.MinimumValue = -50
        bar.MaximumValue = 50
        bar.ImageLocation = New Point(6, 0)
        bar.ImageSize = New Size(200, 31)
        bar.Track_Y = 31
        bar.BarGradientColor1 = Color.Blue
        bar.BarGradientColor2 = Color.Red
        bar.BarBoarderColor = Color.Lime
        bar.TrackBarBoarderWidth = 3
        bar.TrackColor = Color.Cyan
        bar.GradientTrackColor = Color.Cyan
        bar.MouseMoveTrackColor = Color.Yellow
        bar.MouseMoveGradientTrackColor = Color.Yellow
        bar.MouseDownTrackColor = Color.Magenta
        bar.MouseDownGradientTrackColor = Color.Magenta
        bar.Painted()
        bar.Painted()
        Return bar
    End Function

    ' Whether the pointer's black outline shows within 7 pixels of x, in the rows under its tip.
    Private Shared Function PointerNear(bmp As Bitmap, x As Integer) As Boolean
        ' Scans a 15-pixel-wide band over rows 34 to 39, so small antialiasing shifts still match;
        ' a brightness under 0.2 counts as outline.
        For px = x - 7 To x + 7
            For py = 34 To 39
                If bmp.GetPixel(px, py).GetBrightness() < 0.2 Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Sub AssertColor(expected As Color, actual As Color)
        ' Compares ARGB integers because Color equality also compares names, so Color.Lime would
        ' not equal a pixel read back with the same channels.
        Assert.Equal(expected.ToArgb(), actual.ToArgb())
    End Sub

    <Fact>
    Public Sub PaintsGradientBarBorderAndPointer()
        Dim bar = Hosted()
        bar.Value = 0
        Dim bmp = bar.Painted()
        ' x 10 is just inside the bar's left edge and x 202 just inside its right edge at 206, so
        ' they should show nearly pure blue and red.
        Dim left = bmp.GetPixel(10, 15), right = bmp.GetPixel(202, 15)
        Assert.True(left.B > 200 AndAlso left.R < 30, left.ToString())
        Assert.True(right.R > 200 AndAlso right.B < 30, right.ToString())
        AssertColor(Color.Lime, bmp.GetPixel(6, 15))
        Assert.True(PointerNear(bmp, 106))
    End Sub

    <Fact>
    Public Sub NewBarFallsBackToTransparentPlaceholderImage()
        Dim bar = Hosted()
        ' With no BarImage set, the getter is expected to return a 57 × 19 placeholder whose
        ' centre pixel is fully transparent.
        Assert.Equal(New Size(57, 19), bar.BarImage.Size)
        Assert.Equal(0, bar.BarImage.GetPixel(28, 9).A)
    End Sub

    <Fact>
    Public Sub ValuePlacesPointerAndPaintRaisesValueChanged()
        Dim bar = Hosted()
        Dim seen As New List(Of Integer)
        AddHandler bar.ValueChanged, Sub(sender, e) seen.Add(bar.Value)
        bar.Value = 25
        Dim bmp = bar.Painted()
        Assert.True(PointerNear(bmp, 156))
        Assert.False(PointerNear(bmp, 106))
        bar.Hover(True)
        bar.Painted()
        ' Exactly one event carrying 25 is expected across the set, the hover and both paints, so
        ' neither hover nor repaint may raise it again.
        Assert.Equal({25}, seen)
    End Sub

    <Fact>
    Public Sub ValueIsClampedToRange()
        Dim bar = Hosted()
        bar.Value = 80
        Assert.Equal(50, bar.Value)
        bar.Value = -80
        Assert.Equal(-50, bar.Value)
    End Sub

    <Fact>
    Public Sub LeftPressSetsValueAndFillsPointerWithMouseDownColor()
        Dim bar = Hosted()
        Dim raised = 0
        AddHandler bar.ValueChanged, Sub(sender, e) raised += 1
        ' 156 = 6 + 200 × 0.75, so the press should map to -50 + 100 × 0.75 = 25.
        bar.Press(156)
        Dim bmp = bar.Painted()
        Assert.Equal(25, bar.Value)
        Assert.Equal(1, raised)
        ' Row 36 lies inside the pointer below its tip, and no release follows, so the fill is
        ' expected in the MouseDown colour.
        AssertColor(Color.Magenta, bmp.GetPixel(156, 36))
    End Sub

    <Fact>
    Public Sub DragBeyondBarEndsClampsAndRightPressIsIgnored()
        Dim bar = Hosted()
        ' x 300 is past the bar's right end at 206 and x 1 before its left end at 6, so each drag
        ' should clamp to a range end.
        bar.Drag(300)
        bar.Painted()
        Assert.Equal(50, bar.Value)
        bar.Drag(1)
        bar.Painted()
        Assert.Equal(-50, bar.Value)
        bar.Press(156, MouseButtons.Right)
        bar.Painted()
        Assert.Equal(-50, bar.Value)
    End Sub

    <Fact>
    Public Sub HoverColorsPointer()
        Dim bar = Hosted()
        bar.Hover(True)
        ' With Value untouched the pointer sits at 106, and its fill is expected to follow the
        ' hover state: the MouseMove colour inside and TrackColor after leaving.
        AssertColor(Color.Yellow, bar.Painted().GetPixel(106, 36))
        bar.Hover(False)
        AssertColor(Color.Cyan, bar.Painted().GetPixel(106, 36))
    End Sub

    <Fact>
    Public Sub BarImageIsDrawnOverBarAndNothingFallsBack()
        Dim bar = Hosted()
        Dim image As New Bitmap(10, 10)
        Graphics.FromImage(image).Clear(Color.Black)
        bar.BarImage = image
        ' A bar colour setter makes the next paint take OnPaint's barStyleChanged branch.
        bar.BarGradientColor1 = Color.Blue
        AssertColor(Color.Black, bar.Painted().GetPixel(60, 15))
        bar.BarImage = Nothing
        Assert.Equal(New Size(57, 19), bar.BarImage.Size)
        ' Clearing BarImage brings back the placeholder, and the gradient shows again; x 60 is
        ' near the blue end.
        Assert.True(bar.Painted().GetPixel(60, 15).B > 100)
    End Sub

    <Fact>
    Public Sub SizeModesFitBarAndControl()
        Dim bar = Hosted()
        bar.ImageLocation = New Point(2, 0)
        bar.Painted()
        Assert.Equal(New Point(6, 0), bar.ImageLocation)
        Assert.Equal(New Size(200, 31), bar.ImageSize)
        bar.SizeMode = TorvoTec_ColorBar.MyReturnedValues.Stretch
        bar.Size = New Size(200, 40)
        bar.Painted()
        ' Stretch fits the bar to the control: a control 200 pixels wide gives a bar 186 wide,
        ' while the location and Track_Y stay put.
        Assert.Equal(New Size(186, 31), bar.ImageSize)
        Assert.Equal(New Point(6, 0), bar.ImageLocation)
        Assert.Equal(31, bar.Track_Y)
        bar.BarImage = New Bitmap(80, 20)
        bar.SizeMode = TorvoTec_ColorBar.MyReturnedValues.AutoSiza
        bar.Painted()
        ' AutoSiza sizes the control around the 80 × 20 image, adding 14 to its width and 9 to its
        ' height.
        Assert.Equal(New Size(94, 29), bar.Size)
    End Sub

    <Fact>
    Public Sub ResizeKeepsValueAndMovesPointer()
        Dim bar = Hosted()
        bar.SizeMode = TorvoTec_ColorBar.MyReturnedValues.Stretch
        bar.Size = New Size(214, 40)
        bar.Value = 25
        Assert.True(PointerNear(bar.Painted(), 156))
        bar.Size = New Size(114, 40)
        Dim bmp = bar.Painted()
        Assert.Equal(25, bar.Value)
        ' A control 114 wide leaves a bar 100 wide starting at x 6, so Value 25 now puts the
        ' pointer at 6 + 100 × 0.75 = 81.
        Assert.True(PointerNear(bmp, 81))
    End Sub
End Class
