''' <summary>
''' Computes water-wave properties for a given depth and period. Newton solves the linear dispersion
''' relation for kd and stores wavelength, phase speed and group speed, and Newton3 adds Stokes
''' third-order corrections to them. GetZ, GetVector and GetOvalTrace then evaluate the surface
''' elevation, particle velocity and particle displacement at a point and time, each from three
''' harmonics of the phase kx − ωt. None of the evaluators reads the instance fields: each takes k,
''' kd and speeds as arguments, so callers pass in values such as those Newton and Newton3 store,
''' and each writes its result, rounded to Integer, to a public field (retZ, Vector, Cpt).
''' </summary>
Public Class Wave


    ''' <summary>
    ''' Wavenumber 2π/L, set by Newton as kd/d.
    ''' </summary>
    Public k As Double
    ''' <summary>
    ''' Set by Newton: L = 2π/k, C = L/T and Cg = C/2·(1 + 2kd/sinh 2kd).
    ''' </summary>
    Public L, C, Cg As Double
    ''' <summary>
    ''' Written by Newton3; k3 is copied unchanged from its k argument.
    ''' </summary>
    Public k3 As Double
    Public L3, C3, Cg3 As Double
    Public kd, H3 As Double
    Public d, H, T As Double 'd水深, H波の高さ, T波の周期
    Public ep As Double '水面のｚ軸座標
    Public time As Double '時間
    ''' <summary>
    ''' Holds the elevation times ratioV, rounded to the nearest integer.
    ''' </summary>
    Public retZ As Integer '高さｚの座標を求める戻り値
    Public x As Integer 'X座標
    Public retPos As Point 'Positionの格納用

    Public pt As Point
    ''' <summary>
    ''' Written by GetVector with C3 times the dimensionless velocity sums, each component rounded
    ''' to Integer.
    ''' </summary>
    Public Vector As Point

    ''' <summary>
    ''' Written by GetOvalTrace with the particle displacement, rounded to Integer.
    ''' </summary>
    Public Cpt As Point
    Public Ipos As Point


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Solves kd·tanh(kd) = ω²d/g by Newton's method on F(x) = x − h0·coth(x), whose slope is 1 +
    ''' h0(coth²x − 1). d and T must be nonzero. The parameter d and the local h hide the fields d
    ''' and H, because VB names are case-insensitive, so those fields are not changed here.
    ''' </summary>
    Public Sub Newton(ByVal d As Double, T As Double)
        Dim twoPi As Double = 2.0 * Math.PI '2πの計算
        Dim guess As Double
        Dim f As Double
        Dim deepLimit As Integer
        Dim h0 As Double
        Dim D1 As Double '1階
        Dim D0 As Double '0階
        Dim h As Double
        Dim du As Double
        Dim tolerance As Double
        Dim sigma As Double
        Dim shallowLimit As Double

        ' deepLimit is the deep-water threshold for h0, not an iteration cap; the loops stop only on
        ' convergence.
        deepLimit = 100
        shallowLimit = 1
        tolerance = 0.00001

        ' h0 = 2πd/L0, where L0 = gT²/2π, which equals ω²d/g. Example: d = 10, T = 8 gives h0 ≈
        ' 0.629, which takes the h0 < 1 branch and converges to kd ≈ 0.887, giving L ≈ 70.8 and C
        ' ≈ 8.85.
        h0 = twoPi * d / (9.8 * T * T / twoPi) '求めるパラメータの置き換え

        ' Starting du above the tolerance makes whichever loop is chosen run at least once.
        du = 10.0

        f = 0.0

        ' Above 100, tanh(kd) is 1 in double precision, so kd = h0. Example: d = 100, T = 2 gives
        ' h0 ≈ 100.7 and L ≈ 6.24, which is gT²/2π.
        If h0 > deepLimit Then
            f = h0
        ElseIf h0 < shallowLimit Then
            guess = Math.Sqrt(d) '初期設定
            ' 近似式が成り立つときのループ
            While (Math.Abs(du) > tolerance) 'ニュートン法　工業数学公式集 Ｐ55
                D0 = (Math.Exp(guess) - Math.Exp(0.0 - guess)) / 2.0 '0階微分（写像）
                ' D1 is coth(guess); guess must stay nonzero because D0 = sinh(guess) is its
                ' divisor.
                D1 = (Math.Exp(guess) + Math.Exp(0.0 - guess)) / 2.0 / D0 '1階微分（写像）
                f = guess - (guess - h0 * D1) / (1.0 + h0 * (D1 * D1 - 1.0)) 'f(k)=y=zero
                ' du is the relative step, so the loop ends once an update changes the guess by at
                ' most 0.001 percent.
                du = 1.0 - f / guess       'f(k+1)
                guess = f      'k=k+1
            End While
        Else
            guess = h0 '初期設定
            While (Math.Abs(du) > tolerance) 'ニュートン法　工業数学公式集 Ｐ55
                D0 = (Math.Exp(guess) - Math.Exp(0.0 - guess)) / 2.0 '0階微分（写像）
                D1 = (Math.Exp(guess) + Math.Exp(0.0 - guess)) / 2.0 / D0 '1階微分（写像）
                f = guess - (guess - h0 * D1) / (1.0 + h0 * (D1 * D1 - 1.0)) 'f(k)=y=zero
                du = 1.0 - f / guess       'f(k+1)
                guess = f      'k=k+1
            End While
        End If
        ' From here h is kd, so L = 2πd/kd = 2π/k and C = L/T.
        h = f
        Me.L = twoPi * d / h
        Me.C = twoPi * d / T / h
        sigma = Math.Sinh(2.0 * h)
        ' sigma = sinh(2kd); Cg tends to C/2 in deep water and to C as kd goes to 0.
        Me.Cg = Me.C / 2.0 * (1.0 + 2.0 * h / sigma)
        Me.k = h / d
        Me.kd = h

    End Sub


    ''' <summary>
    ''' Closed-form higher-order corrections with amplitude a = H/2; no iteration. Divides by powers
    ''' of sinh(kd), so kd must be nonzero. c0 is the base phase speed.
    ''' </summary>
    Public Sub Newton3(ByVal H As Double, T As Double, ByVal kd As Double, ByVal k As Double, ByVal c0 As Double)

        Dim sinh2kd As Double
        Dim cosh4kd As Double
        Dim coshkd As Double
        Dim sinhkd As Double
        Dim tanhkd As Double
        Dim groupFactor As Double
        Dim cgCoshTerm As Double
        Dim cgKdTerm As Double
        Dim twoPi As Double = 2.0 * Math.PI '2πの計算
        Dim a As Double = H / 2.0

        sinh2kd = Math.Sinh(2.0 * kd)
        cosh4kd = Math.Cosh(4.0 * kd)
        coshkd = Math.Cosh(kd)
        sinhkd = Math.Sinh(kd)
        tanhkd = Math.Tanh(kd)
        ' groupFactor is the linear group-velocity factor, so Cg3 reduces to c0/2·groupFactor when
        ' H is 0.
        groupFactor = 1 + 2.0 * kd / sinh2kd
        cgCoshTerm = 5.0 * (8.0 * Math.Pow(coshkd, 4.0) - 8.0 * Math.Pow(coshkd, 2.0) + 9.0)
        cgKdTerm = 6.0 * kd / sinh2kd * (8.0 * Math.Pow(coshkd, 4.0) + 16.0 * Math.Pow(coshkd, 2.0) - 3.0)


        ' C3 squared is the linear g·tanh(kd)/k times 1 + (ka)²(cosh4kd + 8)/(8 sinh⁴kd). That
        ' correction is positive for every H ≠ 0, so C3 then exceeds the linear speed.
        C3 = Math.Sqrt((1.0 + Math.Pow(k * a, 2.0) * (cosh4kd + 8.0) / 8.0 / Math.Pow(sinhkd, 4.0)) * 9.8 / k * tanhkd)
        Cg3 = c0 / 2.0 * (groupFactor + Math.Pow(k * a, 2.0) / 32.0 / Math.Pow(sinhkd, 4.0) * (cgCoshTerm - cgKdTerm))
        k3 = k
        L3 = 9.81 * T * T / twoPi * tanhkd * (1.0 + Math.Pow(k * a, 2.0) * (cosh4kd + 8.0) / 8.0 / Math.Pow(sinhkd, 4.0))
        ' The factor multiplying a²k² is the same b3 that GetZ uses for its third harmonic.
        H3 = H * (1 + Math.Pow(a, 2.0) * Math.Pow(k, 2.0) * 3.0 / 16.0 * (8.0 * Math.Pow(coshkd, 6.0) + 1.0) / Math.Pow(sinhkd, 6.0))

    End Sub


    ''' <summary>
    ''' Evaluates η = a·cosθ + (ka/2)·a·b2·cos2θ + (ka/2)²·a·b3·cos3θ with θ = kx − ωt, so the wave
    ''' travels toward +x. x is scaled by ratioH and the result by ratioV, and each assignment to an
    ''' Integer rounds to nearest, ties to even.
    ''' </summary>
    Public Sub GetZ(ByVal H As Double, T As Double, ByVal time As Double, ByVal x As Integer, ratioH As Double, ratioV As Double, ByVal kd As Double, ByVal k As Double, ByVal ep As Double)
        Dim f As Double
        Dim w As Double = 2.0 * Math.PI / T
        x = x * ratioH
        Dim a As Double '波の高さ／２
        Dim kx As Double
        Dim halfKa As Double
        Dim halfKaSquared As Double 'halfKa*halfKa

        Dim theta As Double
        Dim theta2 As Double
        Dim theta3 As Double
        Dim sinhkd As Double
        Dim coshkd As Double
        Dim cosh2kd As Double
        Dim b2 As Double
        Dim b3 As Double
        Dim wt As Double


        a = H / 2.0
        kx = k * x
        wt = w * time
        theta = kx - wt
        ' halfKa is k*a/2, the steepness factor of the higher harmonics.
        halfKa = k * a / 2.0
        halfKaSquared = Math.Pow((k * a / 2.0), 2)

        theta2 = 2.0 * theta
        theta3 = 3.0 * theta

        sinhkd = Math.Sinh(kd)
        coshkd = Math.Cosh(kd)
        cosh2kd = Math.Cosh(2.0 * kd)
        ' At θ = 0 the sum is a(1 + halfKa·b2 + halfKa²·b3) and at θ = π it is a(−1 + halfKa·b2 −
        ' halfKa²·b3), so the second harmonic raises both crest and trough, sharpening crests and
        ' flattening troughs.
        b2 = coshkd * (cosh2kd + 2.0) / 2.0 / Math.Pow(sinhkd, 3.0)
        b3 = 3.0 / 16.0 * (8.0 * Math.Pow(coshkd, 6.0) + 1.0) / Math.Pow(sinhkd, 6)

        'waveHeight
        f = 0.0
        f += a * Math.Cos(theta)
        f += a * halfKa * (b2) * Math.Cos(theta2)
        f += a * halfKaSquared * (b3) * Math.Cos(theta3)

        retZ = f * ratioV

    End Sub

    ''' <summary>
    ''' Xは任意のｘ座標でおねがいします、Zはパーティクルのｚ座標、DirectionHeight=kd="k*d"、Directionlength=k="2π/L"
    ''' </summary>
    Public Sub GetVector(ByVal T As Double, ByVal H As Double, ByVal time As Double, ByVal x As Double, ByVal z As Double, ByVal kd As Double, ByVal k As Double, ByVal C3 As Double)

        Dim f As Double
        Dim g As Double
        Dim a As Double = H / 2.0
        Dim kz As Double
        Dim wt As Double
        Dim coshKzd As Double
        Dim cosh2Kzd As Double
        Dim cosh3Kzd As Double
        Dim theta As Double
        Dim theta2, theta3 As Double
        Dim velocityX As Integer
        Dim velocityY As Integer

        ' z is measured from the still water level, so kz + kd equals k*(z + d); z = -d is the
        ' bottom.
        kz = k * z
        Dim kx As Double = k * x
        wt = 2.0 * Math.PI / T * time

        coshKzd = Math.Cosh(kz + kd)
        cosh2Kzd = Math.Cosh(2.0 * (kz + kd))
        cosh3Kzd = Math.Cosh(3.0 * (kz + kd))

        Dim sinhKzd As Double = Math.Sinh(kz + kd)
        Dim sinh2Kzd As Double = Math.Sinh(2.0 * (kz + kd))
        Dim sinh3Kzd As Double = Math.Sinh(3.0 * (kz + kd))
        Dim sinhkd As Double = Math.Sinh(kd)
        Dim cosh2kd As Double = Math.Cosh(2.0 * kd)

        theta = kx - wt
        theta2 = 2.0 * theta
        theta3 = 3.0 * theta


        ' amp1 to amp3 are dimensionless harmonic amplitudes; multiplying the sums by C3 turns f
        ' into the horizontal velocity and g into the vertical velocity.
        Dim amp1 As Double = k * a / sinhkd
        Dim amp2 As Double = Math.Pow(k * a, 2) * 3.0 / 4 / Math.Pow(sinhkd, 4)
        Dim amp3 As Double = Math.Pow(k * a, 3) * 3.0 / 64 * (11.0 - 2.0 * cosh2kd) / Math.Pow(sinhkd, 7)

        f = 0.0
        f += (amp1) * coshKzd * Math.Cos(theta)
        f += amp2 * cosh2Kzd * Math.Cos(theta2)
        f += amp3 * cosh3Kzd * Math.Cos(theta3)

        g = 0.0
        ' At the bottom, z = −d, every sinh factor is 0, so the vertical velocity vanishes there
        ' while the horizontal one keeps the cosh(0) = 1 terms.
        g = g + amp1 * sinhKzd * Math.Sin(theta) + amp2 * sinh2Kzd * Math.Sin(theta2) + amp3 * sinh3Kzd * Math.Sin(theta3)

        ' Rounding to Integer makes any velocity component below 0.5 in magnitude become 0.
        velocityX = f * C3
        velocityY = g * C3

        Vector.X = velocityX
        Vector.Y = velocityY

    End Sub

    ''' <summary>
    ''' Computes a particle's horizontal and vertical displacement at (x, z) from three-harmonic
    ''' series in the same amp1 to amp3. Each sum is divided by k to turn it into a length.
    ''' </summary>
    Public Sub GetOvalTrace(ByVal T As Double, ByVal H As Double, ByVal time As Double, ByVal x As Double, ByVal z As Double, ByVal kd As Double, ByVal k As Double, ByVal C3 As Double)

        Dim a As Double = H / 2.0
        Dim kz As Double
        Dim wt As Double
        Dim coshKzd As Double
        Dim cosh2Kzd As Double
        Dim cosh3Kzd As Double
        Dim theta As Double
        Dim theta2, theta3 As Double
        Dim displacementX As Integer
        Dim displacementY As Integer
        Dim z1a As Double
        Dim z1b As Double

        kz = k * z
        Dim kx As Double = k * x
        wt = 2.0 * Math.PI / T * time

        coshKzd = Math.Cosh(kz + kd)
        cosh2Kzd = Math.Cosh(2.0 * (kz + kd))
        cosh3Kzd = Math.Cosh(3.0 * (kz + kd))

        Dim sinhKzd As Double = Math.Sinh(kz + kd)
        Dim sinh2Kzd As Double = Math.Sinh(2.0 * (kz + kd))
        Dim sinh3Kzd As Double = Math.Sinh(3.0 * (kz + kd))
        Dim sinhkd As Double = Math.Sinh(kd)
        Dim cosh2kd As Double = Math.Cosh(2.0 * kd)

        theta = kx - wt
        theta2 = 2.0 * theta
        theta3 = 3.0 * theta


        Dim amp1 As Double = k * a / sinhkd
        Dim amp2 As Double = Math.Pow(k * a, 2) * 3.0 / 4 / Math.Pow(sinhkd, 4)
        Dim amp3 As Double = Math.Pow(k * a, 3) * 3.0 / 64 * (11.0 - 2.0 * cosh2kd) / Math.Pow(sinhkd, 7)
        Dim x1a As Double = amp1 * (1.0 - 1.0 / 8.0 * amp1 * amp1) * coshKzd
        Dim x1b As Double = amp1 / 8.0 * (3.0 * amp1 * amp1 + 10.0 * amp2) * cosh3Kzd
        Dim x1 As Double = -(x1a + x1b) * Math.Sin(theta)
        Dim x2 As Double = -1.0 / 2.0 * (-1.0 / 2.0 * amp1 * amp2 + amp2 * cosh2Kzd) * Math.Sin(theta2)
        Dim x3a As Double = amp1 / 4.0 * (amp1 * amp1 - 5.0 * amp2) * coshKzd
        Dim x3b As Double = amp3 * cosh3Kzd
        Dim x3 As Double = -1.0 / 3.0 * (x3a + x3b) * Math.Sin(theta3)
        ' xTimeTerm is proportional to time, so displacementX keeps growing as time advances and
        ' the traced path does not close.
        Dim xTimeTerm As Double = k * C3 / 2.0 * amp1 * amp1 * cosh2Kzd * (1.0 - amp1 * coshKzd * Math.Cos(theta)) * time
        Dim xSum As Double = x1 + x2 + x3 + xTimeTerm
        displacementX = xSum / k


        ' At z = −d every sinh factor is 0, so the whole vertical displacement is 0 there at any
        ' time.
        z1a = amp1 * (1.0 - 3.0 / 8.0 * amp1 * amp1) * sinhKzd
        z1b = amp1 / 8.0 * (amp1 * amp1 + 6.0 * amp2) * sinh3Kzd
        Dim zSum As Double = (z1a + z1b) * Math.Cos(theta)

        Dim z2 As Double = 1.0 / 2.0 * amp2 * sinh2Kzd * Math.Cos(theta2)
        Dim z3a As Double = -3.0 / 4.0 * amp1 * amp2 * sinhKzd
        Dim z3b As Double = amp3 * sinh3Kzd
        Dim z3 As Double = 1.0 / 3.0 * (z3a + z3b) * Math.Sin(theta3)
        ' zTimeTerm also grows linearly with time, weighted by sin θ.
        Dim zTimeTerm As Double = k * C3 / 2.0 * Math.Pow(amp1, 3.0) * sinhKzd * cosh2Kzd * Math.Sin(theta) * time
        zSum = zSum + z2 + z3 + zTimeTerm
        displacementY = zSum / k


        Cpt.X = displacementX
        Cpt.Y = displacementY

    End Sub

End Class
