' Shows one TorvoTec_ColorBar and a label with its Value.
Module Program
    Sub Main()
        ' Stretch mode fits the bar to the control's 300-pixel width; the range runs from -50 to
        ' 50, and the colour pairs cover the idle, hover and pressed pointer states.
        Dim bar As New TorvoTec_ColorBar With {
            .SizeMode = TorvoTec_ColorBar.MyReturnedValues.Stretch, .Location = New Point(10, 10),
            .Size = New Size(300, 40), .MinimumValue = -50, .MaximumValue = 50,
            .BarGradientColor1 = Color.RoyalBlue, .BarGradientColor2 = Color.OrangeRed,
            .BarBoarderColor = Color.Black, .TrackBarBoarderWidth = 1,
            .TrackColor = Color.White, .GradientTrackColor = Color.Gray,
            .MouseMoveTrackColor = Color.LightYellow, .MouseMoveGradientTrackColor = Color.Gold,
            .MouseDownTrackColor = Color.LightGreen, .MouseDownGradientTrackColor = Color.Green}
        Dim label As New Label With {.Location = New Point(10, 60), .AutoSize = True,
            .Text = "Value: " & bar.Value}
        ' Keeps the label in step with the bar by rewriting its text on every ValueChanged.
        AddHandler bar.ValueChanged, Sub(sender, e) label.Text = "Value: " & bar.Value
        Dim form As New Form With {.Text = "SynoBex example", .ClientSize = New Size(320, 90)}
        form.Controls.AddRange({bar, label})
        ' Blocks until the form closes.
        Application.Run(form)
    End Sub
End Module
