''' <summary>
''' Checks the geodesy routines against fixed values, each within a stated tolerance. The checks
''' cover degree/radian and hyperbolic helpers, zone choice, forward and inverse UTM on the
''' International 1924 ellipsoid against cs2cs figures, an ED50 to WGS84 datum shift, and splitting
''' and joining degrees, minutes and seconds. The shared ellipsoid fields give C and D to the UTM
''' routines and the raw axes to CambiaSistema. Except for the angle and hyperbolic helpers, the
''' routines return their results through arguments declared before the call.
''' </summary>
Public Class Module1Tests
    ' International 1924 ellipsoid; C and D as the UTM routines take them.
    Private Shared ReadOnly SemiejeA As Double = 6378388
    Private Shared ReadOnly SemiejeB As Double = SemiejeA * (1 - 1 / 297)
    Private Shared ReadOnly C As Double = SemiejeA ^ 2 / SemiejeB
    ''' <summary>
    ''' This is the second eccentricity squared, about 0.006768.
    ''' </summary>
    Private Shared ReadOnly D As Double = (SemiejeA ^ 2 - SemiejeB ^ 2) / SemiejeB ^ 2

    <Fact>
    Public Sub DegreesToRadiansAndBack()
        ' An integer third argument is a count of decimal places, not a tolerance.
        Assert.Equal(Math.PI / 2, SexagesimalaRadian(90), 12)
        Assert.Equal(90, RadianaSexagesimal(Math.PI / 2), 9)
    End Sub

    <Fact>
    Public Sub HyperbolicHelpers()
        Assert.Equal(0.5, HypAtn(Math.Tanh(0.5)), 12)
        Assert.Equal(Math.Sinh(0.5), HypSin(0.5), 12)
    End Sub

    ''' <summary>
    ''' Zones are 6° wide counting from 180°W: (−3.5 + 180) / 6 = 29.4 gives 30, 2.5 gives 31, and
    ''' −8.2 gives 29.
    ''' </summary>
    <Theory>
    <InlineData(-3.5, 30)>
    <InlineData(2.5, 31)>
    <InlineData(-8.2, 29)>
    Public Sub CalculoHusoGivesZone(longitud As Double, esperado As Integer)
        Dim huso As Short
        CalculoHuso(longitud, huso)
        ' huso is a Short, so it is widened to match the Integer expectation.
        Assert.Equal(esperado, CInt(huso))
    End Sub

    <Fact>
    Public Sub GeograficasUtmMatchesCs2cs()
        Dim x, y As Double
        GeograficasUtm(40.4168, -3.7038, 30, x, y, C, D)
        ' A Double third argument is an absolute tolerance, here 5 cm.
        Assert.Equal(440287.7522, x, 0.05)
        Assert.Equal(4474334.6145, y, 0.05)
    End Sub

    <Fact>
    Public Sub UtmGeograficasMatchesCs2cs()
        Dim latitud, longitud As Double
        UtmGeograficas(440000, 4474000, 30, latitud, longitud, C, D)
        ' 0.000001° of latitude is about 0.11 m.
        Assert.Equal(40.413765028, latitud, 0.000001)
        Assert.Equal(-3.707159797, longitud, 0.000001)
    End Sub

    <Fact>
    Public Sub CambiaSistemaEd50ToWgs84MatchesCs2csWithOneSetOfVariables()
        ' WGS84 target axes, with b2 derived from the WGS84 flattening.
        Dim a2 As Double = 6378137, b2 As Double = a2 * (1 - 1 / 298.257223563)
        Dim incX As Double = -131.032, incY As Double = -100.251, incZ As Double = -163.354
        Dim rx As Double = 1.2438, ry As Double = 0.0195, rz As Double = 1.1436, e As Double = -0.00000939
        ' Latitude and longitude in, then cs2cs's latitude and longitude out, in degrees.
        Dim puntos(,) As Double = {{40.4168, -3.7038, 40.415623287, -3.705104782},
                                   {43, -8, 42.998870538, -8.00144258},
                                   {39.47, -0.3763, 39.46881295, -0.377510103}}
        For i = 0 To 2
            Dim latitud, longitud As Double
            ' Inputs go in as radians, but the outputs are compared in degrees.
            CambiaSistema(SexagesimalaRadian(puntos(i, 0)), SexagesimalaRadian(puntos(i, 1)), SemiejeA, SemiejeB,
                          incX, incY, incZ, rx, ry, rz, e, a2, b2, latitud, longitud)
            ' 0.0000001° is about 1 cm.
            Assert.Equal(puntos(i, 2), latitud, 0.0000001)
            Assert.Equal(puntos(i, 3), longitud, 0.0000001)
        Next
    End Sub

    <Fact>
    Public Sub DecimalGradosSplitsBothSigns()
        Dim grados, minutos As Short, segundos As Double
        DecimalGrados(40.5125, grados, minutos, segundos)
        Assert.Equal({40, 30}, {CInt(grados), CInt(minutos)})
        Assert.Equal(45, segundos, 0.000001)

        ' This is a variable rather than a literal, so the last assertion can show that the call
        ' leaves the input unchanged.
        Dim negativo As Double = -40.5125
        DecimalGrados(negativo, grados, minutos, segundos)
        ' Only the degrees carry the sign, while minutes and seconds stay positive.
        Assert.Equal({-40, 30}, {CInt(grados), CInt(minutos)})
        Assert.Equal(45, segundos, 0.000001)
        Assert.Equal(-40.5125, negativo)
    End Sub

    <Fact>
    Public Sub GradosDecimalJoinsDegreesMinutesSeconds()
        Dim cifra As Double
        GradosDecimal(40, 30, 45, cifra)
        Assert.Equal(40.5125, cifra, 12)
        ' The sign of the degrees applies to the whole value: −(40 + 30/60 + 45/3600) = −40.5125.
        GradosDecimal(-40, 30, 45, cifra)
        Assert.Equal(-40.5125, cifra, 12)
    End Sub
End Class
