''' <summary>
''' Converts between UTM grid coordinates and geographic latitude and longitude on an ellipsoid
''' given by the caller's C and D, moves a position between two ellipsoids with a seven-parameter
''' transformation, and splits or joins degree values in degrees, minutes and seconds. Results come
''' back through ByRef arguments. CalculoHuso supplies the zone that GeograficasUtm needs, and
''' UtmGeograficas must get that same zone back to recover the point. CambiaSistema takes radians
''' and returns degrees.
''' </summary>
Public Module Module1
    Public ENTRADA, SALIDA As String
    Public Const pi As Double = 3.14159265358979

    Public Function SexagesimalaRadian(ByRef Sexagesimal As Double) As Double
        Return (Sexagesimal * pi / 180)
    End Function

    Public Function RadianaSexagesimal(ByRef radian As Double) As Double
        Return (radian * 180 / pi)
    End Function

    Public Function HypAtn(ByRef X As Double) As Double
        ' Inverse hyperbolic tangent, defined only for -1 < X < 1; at X = ±1 the ratio becomes
        ' infinite.
        Return (Math.Log((1 + X) / (1 - X)) / 2)
    End Function

    Public Function HypSin(ByRef X As Double) As Double
        Return ((Math.Exp(X) - Math.Exp(-X)) / 2)
    End Function

    ''' <summary>
    ''' Inverse projection: easting, northing and zone go in, and latitude and longitude in degrees
    ''' come out through LATITUD and Longitud. C and D enter the radius as N = C·0.9996/√(1 +
    ''' D·cos²a).
    ''' </summary>
    Function UtmGeograficas(ByRef Xutm As Double, ByRef Yutm As Double, ByRef Huso As Short, ByRef LATITUD As Double, ByRef Longitud As Double, ByRef C As Double, ByRef D As Double) As Double
        'Easting>0,Northing>0,Huso>1 y Huso<60
        Dim S2LAT, c2LAT, T1, T2, T3, E1, E2, E4, X1FI, N1, R1, D1, D2, D3, D4 As Double, LncmhUTM, AUX, Difere As Double, aux1 As Double, UTMN As Double
        Dim a, FactorD As Double
        UTMN = Yutm
        ' Removes the 500000 m false easting, leaving the signed distance from the central
        ' meridian.
        X1FI = Xutm - 500000.0#
        ' Central meridian of the zone in degrees: zone 30 gives -3 and zone 31 gives 3.
        LncmhUTM = 6 * (Huso - 30.5)
        ' The northing scaled by this fixed constant is the latitude a in radians, around which
        ' every later series term is expanded.
        a = UTMN / (6363651.2449104)
        Aux1 = Math.Cos(a)

        N1 = C * 0.9996 / Math.Sqrt(1 + D * Math.Cos(a) * Math.Cos(a))
        'longitud relativa
        AUX = X1FI / N1
        S2LAT = Math.Sin(2 * a)
        c2LAT = S2LAT * Math.Cos(a) * Math.Cos(a)
        E1 = a + S2LAT * 0.5
        E2 = 0.25 * (3 * E1 + c2LAT)
        E4 = (5 * E2 + c2LAT * Math.Cos(a) * Math.Cos(a)) / 3
        T1 = 3 * D / 4
        T2 = 5 * T1 * T1 / 3
        T3 = 35 * T1 * T1 * T1 / 27
        ' Meridian arc length at a, scaled by 0.9996. Difere is the northing left over after it.
        R1 = 0.9996 * C * (a - T1 * E1 + T2 * E2 - T3 * E4)
        ' dif. de radios
        Difere = (UTMN - R1) / N1
        ' determinacion de los parametros
        FactorD = D * AUX * AUX * Math.Cos(a) * Math.Cos(a) * 0.5
        D1 = AUX * (1 - FactorD / 3)
        D2 = Difere * (1 - FactorD) + a
        ' D3 is the longitude relative to the central meridian. D4 is a corrected latitude, which
        ' the latitude formula below uses through the difference D4 - a.
        D3 = Math.Atan(HypSin(D1) / Math.Cos(D2))
        D4 = Math.Atan(Math.Cos(D3) * Math.Tan(D2))
        ' determinacion de longitud y latitud
        LATITUD = a + (1 + D * Math.Cos(a) * Math.Cos(a) - 1.5 * D * Math.Sin(a) * Math.Cos(a) * (D4 - a)) * (D4 - a)
        Longitud = D3 + LncmhUTM * pi / 180
        ' de radianes a grados
        LATITUD = LATITUD * 180 / pi
        Longitud = Longitud * 180 / pi
    End Function


    Function GeograficasUtm(ByRef LATITUD As Double, ByRef Longitud As Double, ByRef Huso As Short, ByRef Xutm As Double, ByRef Yutm As Double, ByRef C As Double, ByRef D As Double)
        Dim S2LAT, c2LAT, T1, T2, T3, BETA, E1, E2, E3, E4, X1FI, N1, R1 As Double
        Dim LatitudG, LongitudG As Double
        Dim FactorD As Double

        LatitudG = LATITUD
        ' Longitude relative to the zone's central meridian, so -3.7° in zone 30 becomes -0.7°.
        LongitudG = Longitud - 6 * (Huso - 30.5)


        'paso de sexagezimales a radianes
        LatitudG = LatitudG * pi / 180
        LongitudG = LongitudG * pi / 180

        E3 = Math.Cos(LatitudG) * Math.Sin(LongitudG)
        ' At zero relative longitude this term is zero, so Xutm is exactly 500000. BETA is also
        ' zero, so Yutm equals the arc R1.
        X1FI = HypAtn(E3)
        BETA = Math.Atan((Math.Tan(LatitudG)) / (Math.Cos(LongitudG))) - LatitudG

        N1 = C * 0.9996 / Math.Sqrt(1 + D * Math.Cos(LatitudG) * Math.Cos(LatitudG))
        FactorD = 0.5 * D * X1FI * X1FI * Math.Cos(LatitudG) * Math.Cos(LatitudG)
        S2LAT = Math.Sin(2 * LatitudG)
        c2LAT = S2LAT * Math.Cos(LatitudG) * Math.Cos(LatitudG)
        E1 = LatitudG + S2LAT * 0.5
        E2 = 0.25 * (3 * E1 + c2LAT)
        E4 = (5 * E2 + c2LAT * Math.Cos(LatitudG) * Math.Cos(LatitudG)) / 3
        T1 = 3 * D / 4
        T2 = 5 * T1 * T1 / 3
        T3 = 35 * T1 * T1 * T1 / 27
        R1 = 0.9996 * C * (LatitudG - T1 * E1 + T2 * E2 - T3 * E4)
        Yutm = (BETA * N1 * (1 + FactorD)) + R1
        Xutm = ((X1FI * N1 * (1 + (FactorD / 3))) + 500000)
    End Function
    ''' <summary>
    ''' Shifts the longitude to 0..360, removes the remainder within a 6° band and counts bands from
    ''' 1. For -3.7 this gives 176.3, then a remainder of 2.3, then (176.3 - 2.3)/6 = 29, so zone
    ''' 30. Storing to Short rounds away floating-point residue.
    ''' </summary>
    Sub CalculoHuso(ByRef LongitudSexa As Double, ByRef Huso As Short)
        Dim LongitudLocal, LongitudMillonesimas, RestoMillonesimas As Double
        LongitudLocal = 180 + LongitudSexa
        LongitudMillonesimas = LongitudLocal * 1000000
        RestoMillonesimas = (LongitudMillonesimas Mod 6000000)
        Huso = 1 + ((LongitudLocal - (RestoMillonesimas / 1000000)) / 6)
    End Sub
    ''' <summary>
    ''' Input is in radians on ellipsoid a1,b1 with zero height, and output is in degrees on
    ''' ellipsoid a2,b2. e is added to 1 as a scale factor, and Rx, Ry and Rz are in arcseconds.
    ''' Because they are passed ByVal, the caller's values stay unchanged.
    ''' </summary>
    Public Sub CambiaSistema(ByRef LatitudERad As Double, ByRef LongitudERad As Double, ByRef a1 As Double, ByRef b1 As Double, ByRef IncX As Double, ByRef IncY As Double, ByRef IncZ As Double, ByVal Rx As Double, ByVal Ry As Double, ByVal Rz As Double, ByRef e As Double, ByRef a2 As Double, ByRef b2 As Double, ByRef LatitudS As Double, ByRef Longituds As Double)

        Dim N, H, SegRad, dh1, NI, C, LatS, LogS, x, y, z, X2, Y2, Z2 As Double
        Dim aElip, bElip, LatE, LonE As Double
        Dim i As Short

        aElip = a1
        bElip = b1

        LatE = LatitudERad
        LonE = LongitudERad

        H = 0


        'Factores necesario
        C = (aElip ^ 2 - bElip ^ 2) / aElip ^ 2
        N = aElip / (System.Math.Sqrt(1 - C * (Math.Sin(LatE)) * Math.Sin(LatE)))
        'Coordenadas Cartesianas
        x = (N + H) * Math.Cos(LatE) * Math.Cos(LonE)
        y = (N + H) * Math.Cos(LatE) * Math.Sin(LonE)
        z = ((1 - C) * N + H) * Math.Sin(LatE)

        'Radianes de Segundos
        SegRad = 0.000004848136811095355
        Rx = Rx * SegRad
        Ry = Ry * SegRad
        Rz = Rz * SegRad
        ' Small-angle rotation, applied before the scale and the translation.
        X2 = x + Rz * y - Ry * z
        Y2 = -Rz * x + y + Rx * z
        Z2 = Ry * x - Rx * y + z


        x = X2 * (1 + e) + IncX
        y = Y2 * (1 + e) + IncY
        z = Z2 * (1 + e) + IncZ

        aElip = a2
        'factores necesarios
        C = (aElip ^ 2 - b2 ^ 2) / aElip ^ 2
        ' The starting latitude uses the source N and latitude, and the loop then refines it on
        ' the target ellipsoid.
        LatS = Math.Atan((z + C * N * Math.Sin(LatE)) / (Math.Sqrt(x ^ 2 + y ^ 2)))
        i = 1

        ' The body runs exactly ten times, with no convergence test.
        Do
            N = aElip / Math.Sqrt(1 - C * (Math.Sin(LatS) * (Math.Sin(LatS))))
            LatS = Math.Atan((z + C * N * Math.Sin(LatS)) / (Math.Sqrt(x ^ 2 + y ^ 2)))
            i = i + 1
        Loop Until i > 10
        'Coordenadas Geograficos
        LogS = Math.Atan2(y, x)
        NI = aElip ^ 2 / (Math.Sqrt(aElip ^ 2 * Math.Cos(LatS) * Math.Cos(LatS) + bElip ^ 2 * Math.Sin(LatS) * Math.Sin(LatS)))
        H = (dh1 / (Math.Cos(LatS))) - NI

        'Paso de radianes a Sexagesimales 
        LatS = LatS * 180 / pi
        LogS = LogS * 180 / pi

        LatitudS = LatS
        Longituds = LogS
    End Sub
    ''' <summary>
    ''' Minutes and seconds stay positive and only grados carries the sign, so 40.5125 gives 40°,
    ''' 30', 45". CifraDecimal is made positive during the work and restored at the end.
    ''' </summary>
    Public Sub DecimalGrados(ByRef CifraDecimal As Double, ByRef grados As Short, ByRef minutos As Short, ByRef segundos As Double)
        Dim S As Double
        S = Math.Sign(CifraDecimal)
        CifraDecimal = Math.Sqrt((CifraDecimal ^ 2))
        grados = Int(CifraDecimal)
        minutos = Int((CifraDecimal - grados) * 60)
        segundos = ((CifraDecimal - grados) * 60 - minutos) * 60
        CifraDecimal = CifraDecimal * S
        grados = grados * S
    End Sub

    Public Sub GradosDecimal(ByRef grados As Short, ByRef minutos As Short, ByRef segundos As Double, ByRef CifraDecimal As Double)
        ' Minutes and seconds are applied in the direction of the sign of the degrees, so -3°,
        ' 30', 0" gives -3.5.
        CifraDecimal = grados + If(grados < 0, -1, 1) * (minutos + (segundos / 60)) / 60
    End Sub

End Module
