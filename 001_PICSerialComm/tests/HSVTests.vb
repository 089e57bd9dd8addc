''' <summary>
''' Checks the HSV to Color conversion at sector edges and midpoints, with full value, reduced value
''' and zero saturation.
''' </summary>
Public Class HSVTests

    <Fact>
    Public Sub ConvertsHueSaturationAndValueToRgb()
        Dim colour As Func(Of Integer, Integer, Integer, Integer) = Function(h, s, v) CType(New HSV(h, s, v), Color).ToArgb()
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), colour(0, 255, 255))
        Assert.Equal(Color.FromArgb(128, 255, 0).ToArgb(), colour(90, 255, 255))
        Assert.Equal(Color.FromArgb(0, 255, 255).ToArgb(), colour(180, 255, 255))
        Assert.Equal(Color.FromArgb(128, 0, 255).ToArgb(), colour(270, 255, 255))
        Assert.Equal(Color.FromArgb(255, 0, 128).ToArgb(), colour(330, 255, 255))
        ' Hue 210 is halfway through sector 3 at value 128. So q is 128 * 0.5 = 64, and blue is
        ' 128.
        Assert.Equal(Color.FromArgb(0, 64, 128).ToArgb(), colour(210, 255, 128))
        Assert.Equal(Color.FromArgb(100, 100, 100).ToArgb(), colour(45, 0, 100))
    End Sub

End Class
