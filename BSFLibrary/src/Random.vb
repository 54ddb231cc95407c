''' <summary>
''' Draws pseudo-random numbers from uniform, exponential, normal, Poisson and triangular
''' distributions, each one built on Unif. Every method advances the ByRef seed, so passing the same
''' variable into successive calls continues one stream.
''' </summary>
Public NotInheritable Class Random
    Public Shared Function Unif(ByVal a As Double, ByVal b As Double, ByRef seed As Integer) As Decimal

        Dim Multiplier As Double = 3127
        Dim Modulus As Double = 32768

        If seed = 0 Then
            Throw New Exception("The seed must be a number different of zero.")
        End If

        ' Example: seed 1 gives Temp 3127, a new seed of 3127 and Unif(0,1) = 3127/32768 ≈ 0.0954.
        ' A zero seed would stay zero, hence the check above.
        Dim Temp As Double = seed * Multiplier
        If Temp < 0 Then Temp = -Temp  ' To avoid overflows
        Temp = Temp Mod Modulus
        seed = CInt(Temp)
        Unif = CDec(a + (b - a) * Temp / Modulus)
    End Function

    Public Shared Function Expo(ByVal lambda As Double, ByRef seed As Integer) As Decimal
        If lambda <> 0 Then
            ' Dividing by 1/lambda multiplies by lambda, giving −lambda·ln(1−U), so lambda sets
            ' the mean.
            Expo = CDec(-Math.Log(CDbl(1 - Unif(0, 1, seed))) / (1 / lambda))
        Else
            Throw New Exception("The Lambda must be a number different of zero.")
        End If

    End Function

    Public Shared Function Norm(ByVal mean As Double, ByVal std As Double, ByRef seed As Integer) As Decimal
        Dim U1 As Double
        Dim U2 As Double
        Do
            U1 = CDbl(Unif(0, 1, seed))
            U2 = CDbl(Unif(0, 1, seed))
        Loop Until U1 > 0
        Dim StdNorm As Double = Math.Sqrt(-2 * Math.Log(U1)) * Math.Cos(2 * Math.PI * U2)
        Norm = CDec(mean + std * StdNorm)
    End Function

    Public Shared Function Pois(ByVal lambda As Double, ByRef seed As Integer) As Decimal
        Dim X As Long = 0
        If lambda > 0 Then
            Dim B As Double = Math.Exp(-lambda)
            Dim S As Double = 1
            S = S * CDbl(Unif(0, 1, seed))
            ' Counts draws until the running product falls below e^−lambda; e.g. lambda 1 with
            ' draws 0.5 and 0.5 ends at S = 0.25 and returns 1.
            While S >= B
                S = S * CDbl(Unif(0, 1, seed))
                X = X + 1
            End While
            Pois = CDec(X)
        Else
            Throw New Exception("The seed must be a number different of zero.")
        End If

    End Function

    Public Shared Function Tria(ByVal Minimum As Double, ByVal Modus As Double, ByVal Maximum As Double, ByRef seed As Integer) As Decimal
        Dim U As Double = CDbl(Unif(0, 1, seed))
        Dim C As Double = (Maximum - Minimum)
        Dim F As Double = (Modus - Minimum) / C
        ' Inverse of the triangular distribution function; e.g. 0, 5, 10 with U = 0.5 gives F =
        ' 0.5 and returns 5.
        If U <= F Then
            Tria = CDec(Minimum + Math.Pow(U * F, 0.5) * C)
        Else
            Tria = CDec(Maximum - Math.Pow((1 - U) * (1 - F), 0.5) * C)
        End If
    End Function
End Class
