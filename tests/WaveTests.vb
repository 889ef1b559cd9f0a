''' <summary>
''' Tests Wave's solvers against closed-form wave relations. Each test makes a fresh Wave and calls
''' Newton first, then passes the kd, k and C it stores into Newton3, GetZ, GetVector or
''' GetOvalTrace, so that call order must hold. Results are read back from fields such as retZ,
''' Vector and Cpt.
''' </summary>
Public Class WaveTests

    ' One row for each branch of h0 = 4π²d/(9.8T²): below 1, from 1 to 100, above 100.
    <Theory>
    <InlineData(2.0, 10.0)>
    <InlineData(10.0, 4.0)>
    <InlineData(2000.0, 8.0)>
    Public Sub NewtonSolvesLinearDispersion(d As Double, T As Double)
        Dim w As New Wave()
        w.Newton(d, T)

        Dim h0 As Double = 4.0 * Math.PI * Math.PI * d / (9.8 * T * T)
        ' The tolerance is relative to h0 because h0 varies widely across the rows; for d=2000,
        ' T=8 it is 39.48·2000/627.2 ≈ 125.9, which is in the branch above 100.
        Assert.Equal(h0, w.kd * Math.Tanh(w.kd), h0 * 0.00001)
        Assert.Equal(w.kd / d, w.k, 1.0E-12)
        Assert.Equal(2.0 * Math.PI / w.k, w.L, 1.0E-09)
        Assert.Equal(w.L / T, w.C, 1.0E-09)
        Assert.Equal(w.C / 2.0 * (1.0 + 2.0 * w.kd / Math.Sinh(2.0 * w.kd)), w.Cg, 1.0E-09)
    End Sub

    <Fact>
    Public Sub Newton3RaisesTheLinearValues()
        Dim w As New Wave()
        w.Newton(10.0, 8.0)
        w.Newton3(4.0, 8.0, w.kd, w.k, w.C)

        Assert.True(w.C3 > w.C)
        Assert.True(w.L3 > w.L)
        Assert.True(w.H3 > 4.0)
        Assert.True(w.Cg3 > w.Cg)
        Assert.Equal(w.k, w.k3)

        ' In deep water the Stokes celerity is sqrt(g/k*(1 + (ka)^2)).
        w.Newton(2000.0, 8.0)
        w.Newton3(4.0, 8.0, w.kd, w.k, w.C)
        ' With a = H/2 = 2, tanh(kd) is close to 1 at this depth, so the deep-water formula
        ' applies.
        Assert.Equal(Math.Sqrt(9.8 / w.k * (1.0 + (w.k * 2.0) ^ 2)), w.C3, 1.0E-09)
    End Sub

    <Fact>
    Public Sub GetZGivesStokesCrestAndShallowerTrough()
        Dim w As New Wave()
        w.Newton(10.0, 8.0)
        Dim a As Double = 2.0
        Dim ka As Double = w.k * a
        Dim s As Double = Math.Sinh(w.kd)
        Dim c As Double = Math.Cosh(w.kd)
        Dim b2 As Double = c * (Math.Cosh(2.0 * w.kd) + 2.0) / (4.0 * s ^ 3)
        Dim b3 As Double = 3.0 * (8.0 * c ^ 6 + 1.0) / (64.0 * s ^ 6)

        w.GetZ(4.0, 8.0, 0.0, 0, 1.0, 100.0, w.kd, w.k, 0.0)
        Dim crest As Integer = w.retZ
        ' The expected crest is a(1 + ka·b2 + (ka)²·b3), scaled to cm by 100 and rounded by CInt
        ' in the same way as retZ.
        Assert.Equal(CInt(100.0 * (a + a * ka * b2 + a * ka * ka * b3)), crest)

        w.GetZ(4.0, 8.0, 0.0, CInt(w.L / 2.0), 1.0, 100.0, w.kd, w.k, 0.0)
        Assert.True(w.retZ < 0)
        Assert.True(-w.retZ < crest)
    End Sub

    <Fact>
    Public Sub GetVectorIsForwardUnderCrestAndLevelAtBottom()
        Dim w As New Wave()
        w.Newton(10.0, 8.0)
        w.Newton3(4.0, 8.0, w.kd, w.k, w.C)

        ' Time 0 and x 0 put the point under the crest at the surface, so the motion is purely
        ' horizontal.
        w.GetVector(8.0, 4.0, 0.0, 0.0, 0.0, w.kd, w.k, 100.0 * w.C3)
        Assert.True(w.Vector.X > 1)
        Assert.Equal(0, w.Vector.Y)

        ' A quarter period on, where the vertical speed is greatest nearer the surface.
        w.GetVector(8.0, 4.0, 2.0, 0.0, -10.0, w.kd, w.k, 100.0 * w.C3)
        ' Here z = -10 is the bottom at d = 10, so the vertical speed is zero.
        Assert.Equal(0, w.Vector.Y)
    End Sub

    <Fact>
    Public Sub GetOvalTraceClosesVerticallyAndDriftsForward()
        Dim w As New Wave()
        w.Newton(10.0, 8.0)
        w.Newton3(4.0, 8.0, w.kd, w.k, w.C)

        w.GetOvalTrace(8.0, 4.0, 0.0, 0.0, 0.0, w.kd, w.k, w.C3)
        Dim start = w.Cpt
        w.GetOvalTrace(8.0, 4.0, 5 * 8.0, 0.0, 0.0, w.kd, w.k, w.C3)
        Dim five = w.Cpt
        w.GetOvalTrace(8.0, 4.0, 10 * 8.0, 0.0, 0.0, w.kd, w.k, w.C3)
        Dim ten = w.Cpt

        ' After whole periods the vertical position returns exactly, while the horizontal drift
        ' grows with time; the ±1 range absorbs rounding.
        Assert.Equal(start.Y, five.Y)
        Assert.Equal(start.Y, ten.Y)
        Assert.True(five.X - start.X > 1)
        Assert.InRange(ten.X - start.X, 2 * (five.X - start.X) - 1, 2 * (five.X - start.X) + 1)
    End Sub

End Class
