''' <summary>
''' A colour as hue, saturation and value. H is a hue in degrees (0 red, 120 green, 240 blue), and
''' S and V run from 0 to 255. It converts to a Color for drawing.
''' </summary>
Public Class HSV

    Public Property H As Integer
    Private S, V As Integer

    Public Sub New(ByVal hue As Integer, ByVal saturation As Integer, ByVal value As Integer)
        H = hue
        S = saturation
        V = value
    End Sub

    Public Shared Widening Operator CType(ByVal hsvcolor As HSV) As Color
        Dim hue, fraction, saturation, value, p, q, t As Double
        Dim sector As Integer

        value = hsvcolor.V
        saturation = hsvcolor.S / 255
        ' The hue circle is six sectors of 60 degrees, each between a primary and a secondary.
        hue = (((hsvcolor.H Mod 360) + 360) Mod 360) / 60
        sector = CInt(Math.Floor(hue))
        fraction = hue - sector
        p = value * (1 - saturation)
        q = value * (1 - saturation * fraction)
        t = value * (1 - saturation * (1 - fraction))
        Select Case sector
            Case 0 : Return Color.FromArgb(CInt(value), CInt(t), CInt(p))
            Case 1 : Return Color.FromArgb(CInt(q), CInt(value), CInt(p))
            Case 2 : Return Color.FromArgb(CInt(p), CInt(value), CInt(t))
            Case 3 : Return Color.FromArgb(CInt(p), CInt(q), CInt(value))
            Case 4 : Return Color.FromArgb(CInt(t), CInt(p), CInt(value))
            Case Else : Return Color.FromArgb(CInt(value), CInt(p), CInt(q))
        End Select
    End Operator

End Class
