' Converts Transverse Mercator grid coordinates (an easting and a northing in a given zone) into
' latitude and longitude in degrees, which are returned through the ByRef phi and lamda. to_geo
' first chooses the ellipsoid, scale factor and false origin from the map system name, and takes
' the central meridian from the zone number. It then finds the footpoint latitude and applies
' series corrections in powers of the easting. The APP button handler only shows a message.
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    Public Sub to_geo(ByRef phi As Double, ByRef lamda As Double, ByVal zone As Integer, _
                      ByVal Mapsystem As String, ByVal east As Double, ByVal north As Double)
        Dim a, b, c, d, r2d, e, f, g, h, i, j, k, l, m, fe, fn, t As Double
        ' r2d is the radians-to-degrees factor (45/atan(1) = 57.2958), and b is its inverse,
        ' degrees to radians.
        r2d = 45 / Math.Atan(1.0#)
        b = Math.Atan(1.0#) / 45
        h = 0.9996      's(Kruger)
        a = 6378137.0#  'GRS80:Radius
        d = 1 / 298.257222101    '  GRS80 Abplattung
        c = 2 * d - d * d
        j = d / (2 - d)
        g = a * (1 - j) * (1 - j * j) * (1 + 9 * j * j / 4 + 225 * j ^ 4 / 64) * b
        e = 500000
        f = 10000000

        ' AMG keeps the default scale factor and false origin but switches to the 6378160 m
        ' ellipsoid with flattening 1/298.25; any name other than AMG or ISG keeps GRS80.
        If Mapsystem = "AMG" Then
            h = 0.9996     's(Kruger)
            a = 6378160.0
            d = 1 / 298.25   '  Abplattung
            c = 2 * d - d * d
            j = d / (2 - d)
            g = a * (1 - j) * (1 - j * j) * (1 + 9 * j * j / 4 + 225 * j ^ 4 / 64) * b
            e = 500000
            f = 10000000
        End If
        ' ISG uses the same ellipsoid as AMG, with scale 0.99994 and a false origin of 300000 E,
        ' 5000000 N.
        If Mapsystem = "ISG" Then
            h = 0.99994          's(Kruger)
            a = 6378160.0
            d = 1 / 298.25   '  Abplattung
            c = 2 * d - d * d
            j = d / (2 - d)
            g = a * (1 - j) * (1 - j * j) * (1 + 9 * j * j / 4 + 225 * j ^ 4 / 64) * b
            e = 300000
            f = 5000000
        End If
        ' i is the central meridian in degrees. Two-digit zones are 6 degrees apart (55 gives
        ' 147), three-digit zones 2 degrees apart (551 gives 145); an unknown zone exits with phi
        ' and lamda left unchanged.
        Select Case zone
            Case 49
                i = 111
            Case 50
                i = 117
            Case 51
                i = 123
            Case 52
                i = 129
            Case 53
                i = 135
            Case 54
                i = 141
            Case 55
                i = 147
            Case 56
                i = 153
            Case 542
                i = 141
            Case 543
                i = 143
            Case 551
                i = 145
            Case 552
                i = 147
            Case 553
                i = 149
            Case 561
                i = 151
            Case 562
                i = 153
            Case Else
                Exit Sub
        End Select
        east = east - e
        ' g is the rectifying arc per degree, so dividing the scaled northing by it gives degrees,
        ' which are turned into radians.
        fn = (north - f) * Math.PI / (h * g * 180)
        ' The footpoint series constants are taken from j, the n of the chosen ellipsoid.
        fn = fn + ((3 * j / 2 - 27 * j ^ 3 / 32) * Math.Sin(2 * fn)) + ((21 * j * j / 16 - 55 * j ^ 4 / 32) * Math.Sin(4 * fn)) + (151 * j ^ 3 / 96 * Math.Sin(6 * fn)) + (1097 * j ^ 4 / 512 * Math.Sin(8 * fn))
        l = a / (Math.Sqrt(1 - c * Math.Sin(fn) * Math.Sin(fn)))
        fe = a * (1 - c) / (1 - c * Math.Sin(fn) * Math.Sin(fn)) ^ 1.5
        m = l / fe
        t = Math.Tan(fn)
        k = t * t
        ' j, k, f and g are reused from here on: j now holds tan^4 and no longer holds the
        ' ellipsoid's n.
        j = k * k
        ' f, the easting over the scaled prime-vertical radius, is the power variable for both
        ' series below.
        f = east / (h * l)
        g = t / h / fe
        phi = fn
        phi = phi - (g * f * east / 2)
        phi = phi + (g * ((f ^ 3) * east / 24) * ((-4 * (m ^ 2)) + (9 * m * (1 - k)) + (12 * k)))
        phi = phi - (g * ((f ^ 5) * east / 720) *
             ((8 * (m ^ 4) * (11 - 24 * k)) - (12 * (m ^ 3) * (21 - 71 * k)) +
             (15 * (m ^ 2) * (15 - 98 * k + 15 * j)) + (180 * m * (5 * k - 3 * j)) + (360 * j)))
        phi = phi + (g * ((f ^ 7) * east / 40320) *
             ((1385 + 3633 * k + 4095 * j + 1575 * (t ^ 6))))
        phi = phi * r2d
        ' k becomes the longitude offset from the central meridian in radians; it is negative west
        ' of it.
        k = (1 / Math.Cos(fn) * f) - (1 / Math.Cos(fn) * (f ^ 3) / 6 * (m + 2 * k)) + ((f ^ 5) / Math.Cos(fn) / 120) * ((-4 * (m ^ 3) * (1 - 6 * k) + ((m ^ 2) * (9 - 68 * k)) + (72 * m * k) + (24 * j))) -
               (((f ^ 7) / Math.Cos(fn) / 5040) * (61 + 662 * k + 1320 * j + 720 * (t ^ 6)))

        k = k * r2d
        lamda = i + k
    End Sub

    Private Sub btnAppCoords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppCoords.Click
        MessageBox.Show("this APP button is not active now, simply use an APP code line in the input file")

    End Sub

End Class
