' Takes one point on the International 1924 ellipsoid to UTM and back, and prints it.
Module Program
    ''' <summary>
    ''' The example converts to UTM and back through the same huso, c and d, so the two printed
    ''' latitude and longitude values can be compared directly.
    ''' </summary>
    Sub Main()
        Dim a As Double = 6378388
        ' Semi-minor axis from the International 1924 flattening of 1/297, so 6378388 − 21476.054
        ' ≈ 6356911.946 m.
        Dim b As Double = a * (1 - 1 / 297)
        Dim c As Double = a ^ 2 / b
        ' c is the polar radius of curvature a²/b, and d is the second eccentricity squared.
        Dim d As Double = (a ^ 2 - b ^ 2) / b ^ 2
        Dim latitud As Double = 40.4168, longitud As Double = -3.7038
        Dim huso As Short, x, y, latitudVuelta, longitudVuelta As Double
        Dim grados, minutos As Short, segundos As Double

        ' huso is filled from the longitude.
        CalculoHuso(longitud, huso)
        GeograficasUtm(latitud, longitud, huso, x, y, c, d)
        UtmGeograficas(x, y, huso, latitudVuelta, longitudVuelta, c, d)
        DecimalGrados(latitud, grados, minutos, segundos)

        Console.WriteLine($"Zone: {huso}")
        Console.WriteLine($"UTM X: {x:F4}  Y: {y:F4}")
        Console.WriteLine($"Back from UTM: latitude {latitudVuelta:F9}, longitude {longitudVuelta:F9}")
        Console.WriteLine($"Latitude: {grados} {minutos}' {segundos:F4}""")
    End Sub
End Module
