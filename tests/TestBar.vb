' The control as a Form hosts it, with its protected mouse handlers reachable from the tests.
Public Class TestBar
    Inherits SynoBex.TorvoTec_ColorBar

    Public Sub Press(x As Integer, Optional button As MouseButtons = MouseButtons.Left)
        OnMouseDown(New MouseEventArgs(button, 1, x, 10, 0))
    End Sub

    Public Sub Drag(x As Integer)
        OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x, 10, 0))
    End Sub

    Public Sub Hover(inside As Boolean)
        If inside Then OnMouseEnter(EventArgs.Empty) Else OnMouseLeave(EventArgs.Empty)
    End Sub

    ' Paints the control as the screen would (DrawToBitmap runs OnPaint).
    Public Function Painted() As Bitmap
        Dim bmp As New Bitmap(Width, Height)
        DrawToBitmap(bmp, New Rectangle(Point.Empty, Size))
        Return bmp
    End Function
End Class
