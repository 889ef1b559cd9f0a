Module Program

    Sub Main(args As String())
        If args.Length < 3 Then
            Console.WriteLine("usage: dotnet run --project example -- d T H   (depth m, period s, height m)")
            Return
        End If
        Dim d As Double = Val(args(0))
        Dim T As Double = Val(args(1))
        Dim H As Double = Val(args(2))
        Dim w As New Wave()

        w.Newton(d, T)
        Console.WriteLine($"Newton:  kd={w.kd:F4} k={w.k:F5} 1/m L={w.L:F2} m C={w.C:F3} m/s Cg={w.Cg:F3} m/s")

        w.Newton3(H, T, w.kd, w.k, w.C)
        Console.WriteLine($"Newton3: C3={w.C3:F3} m/s Cg3={w.Cg3:F3} m/s L3={w.L3:F2} m H3={w.H3:F4} m k3={w.k3:F5} 1/m")

        ' Elevation in cm (ratioV = 100) at eighths of a wavelength, at time 0.
        For i As Integer = 0 To 8
            Dim x As Integer = CInt(w.L * i / 8.0)
            w.GetZ(H, T, 0.0, x, 1.0, 100.0, w.kd, w.k, 0.0)
            Console.WriteLine($"GetZ:    x={x} m retZ={w.retZ} cm")
        Next

        ' Under the crest at the surface, mid-depth and the bottom: velocity in cm/s (C3 handed in
        ' times 100), and displacement in m after half a period and after ten periods.
        For Each z As Double In {0.0, -d / 2.0, -d}
            w.GetVector(T, H, 0.0, 0.0, z, w.kd, w.k, 100.0 * w.C3)
            Console.WriteLine($"GetVector:    z={z} m Vector={w.Vector} cm/s")
            For Each time As Double In {T / 2.0, 10.0 * T}
                w.GetOvalTrace(T, H, time, 0.0, z, w.kd, w.k, w.C3)
                Console.WriteLine($"GetOvalTrace: z={z} m time={time} s Cpt={w.Cpt} m")
            Next
        Next
    End Sub

End Module
