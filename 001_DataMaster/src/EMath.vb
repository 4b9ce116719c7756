''' <summary>
''' Compares Single and Double values within a tolerance, interpolates linearly and bilinearly, and
''' computes normal-distribution probabilities from an error-function approximation.
''' LinearInterpolation relies on IsEqual to avoid a zero divisor, and both CDF methods scale their
''' input by Sigma times the square root of 2 before calling NormalErf.
''' </summary>
Public Class EMath
  Public Const mk_fEpsilon As Single = 0.000001
  ''' <summary>
  ''' Although the Double overloads use this tolerance, it is a Single and is widened to Double when
  ''' passed on.
  ''' </summary>
  Public Const mk_dEpsilon As Single = 0.000001F

  Public Shared Function IsEqual(fA As Single, fB As Single, fEpsilon As Single) As Boolean
    Return Math.Abs(fA - fB) <= fEpsilon
  End Function

  Public Shared Function IsEqual(fA As Single, fB As Single) As Boolean
    Return IsEqual(fA, fB, mk_fEpsilon)
  End Function

  Public Shared Function IsEqual(dA As Double, dB As Double, dEpsilon As Double) As Boolean
    Return Math.Abs(dA - dB) <= dEpsilon
  End Function

  Public Shared Function IsEqual(dA As Double, dB As Double) As Boolean
    Return IsEqual(dA, dB, mk_dEpsilon)
  End Function

  Public Shared Function LinearInterpolation(dX0 As Double, dY0 As Double, dX1 As Double, dY1 As Double, dX As Double) As Double
    ' Near-equal Y values return their average at once; near-equal X values also return the
    ' average, so the division below never uses a zero width.
    If IsEqual(dY0, dY1) Then Return (dY0 + dY1) / 2

    If IsEqual(dX0, dX1) Then Return (dY0 + dY1) / 2

    ' Points outside X0..X1 are extrapolated along the same line; e.g. (0,10),(10,20) at X=5 gives
    ' 10+5*10/10=15.
    Return dY0 + (dX - dX0) * (dY1 - dY0) / (dX1 - dX0)
  End Function

  Public Shared Function BilinearInterpolation(dX1 As Double, dX2 As Double, dY1 As Double, dY2 As Double, dZ1 As Double, dZ2 As Double, dZ3 As Double, dZ4 As Double, dX As Double, dY As Double) As Double
    ' Z1..Z4 belong to the corners (X1,Y1),(X2,Y1),(X2,Y2),(X1,Y2). Equal X1 and X2, or equal Y1
    ' and Y2, make a zero divisor, which gives Infinity or NaN rather than an exception.
    Dim dA As Double = (dX - dX1) / (dX2 - dX1), dB As Double = (dY - dY1) / (dY2 - dY1)
    Return (1 - dA) * (1 - dB) * dZ1 + dA * (1 - dB) * dZ2 + dA * dB * dZ3 + (1 - dA) * dB * dZ4
  End Function

  Public Shared Function NormalErf(ByVal z As Double) As Double
    Dim result As Double = 0
    Dim t As Double = 1 / (1 + 0.5 * Math.Abs(z))
    Dim e As Double = 1 - t * Math.Exp(-z * z - 1.26551223 + t * (1.00002368 + t * (0.37409196 + t * _
            (0.09678418 + t * (-0.18628806 + t * (0.27886807 + t * (-1.13520398 + _
            t * (1.48851587 + t * (-0.82215223 + t * 0.17087277)))))))))
    ' The approximation above uses only |z|, so the sign is mirrored here because erf is odd.
    If z >= 0 Then
      result = e
    Else
      result = -e
    End If
    Return result
  End Function

  Public Shared Function NormalCdf(ByVal x As Double, ByVal u As Double, ByVal Sigma As Double) As Double
    Dim z As Double = (x - u) / (Sigma * Math.Sqrt(2))
    Return 0.5 * (1 + NormalErf(z))
  End Function

  Public Shared Function NormalCdfInterval(ByVal a As Double, ByVal b As Double, ByVal u As Double, ByVal Sigma As Double) As Double
    Dim za As Double = (a - u) / (Sigma * Math.Sqrt(2))
    Dim zb As Double = (b - u) / (Sigma * Math.Sqrt(2))
    Dim HA As Double = 0.5 * (1 + NormalErf(za))
    Dim HB As Double = 0.5 * (1 + NormalErf(zb))
    ' The difference is negative when b lies below a.
    Return HB - HA
  End Function

End Class
