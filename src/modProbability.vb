' Statistical helpers for sample summaries, outlier fences, percentiles, least-squares curve fits
' with error measures, and normal and log-Pearson III distribution values. NaN entries are treated
' as missing data and skipped throughout. NormalInv drives both the fence calculation and LP3, ERF
' underlies Normal, and Normal_density feeds Normal_Cumulative. Most routines catch exceptions,
' pass them to ErrorMsg, and return zero or leave their outputs partly set, so callers get a value
' rather than an exception.
Option Strict Off
Option Explicit On

Module modProbability

    ''' <summary>
    ''' Selects how X and Y are transformed before the straight-line fit: Power fits ln Y against ln
    ''' X, Exponential fits ln Y against X, and Linear and OneToOne use the raw values.
    ''' </summary>
    Friend Enum enumCurveFit
        Linear
        Power
        Exponential
        OneToOne
    End Enum

    ''' <summary>
    ''' Results of ComputeLeastSquares. The min, max and point count describe the untransformed
    ''' input, while slope, intercept and correlation refer to the transformed fit space.
    ''' </summary>
    Friend Structure structFitStats
        Dim XMin As Double
        Dim XMax As Double
        Dim YMin As Double
        Dim YMax As Double
        Dim NumPoints As Integer
        Dim Slope As Double
        Dim Intercept As Double
        Dim CorrCoef As Double
        Dim MeanAbsError As Double
        Dim RMSError As Double
        Dim NormRMSError As Double
        Dim IndexOfAgreement As Double
    End Structure

    ''' <summary>
    ''' Single pass accumulating the sum and sum of squares, so the standard deviation uses the
    ''' one-pass form sqrt((n*Σx² - (Σx)²)/(n(n-1))). For example, values 2, 4 and 6 give sqrt((3*56
    ''' - 144)/6) = 2.
    ''' </summary>
    Friend Sub CalcStats(Values() As Double, ByRef Sum As Double, ByRef Mean As Double, ByRef StdDev As Double, ByRef Count As Integer, ByRef MinValue As Double, ByRef MaxValue As Double, ByRef ContainsNAN As Boolean)

        'Purpose: Computes the mean and std dev of a sample

        Try

            Dim I As Integer
            Dim SumSquare As Double

            Sum = 0.0
            SumSquare = 0.0
            ' Min starts at the largest double and max at the most negative one, so the first
            ' non-NaN value replaces both.
            MinValue = Double.MaxValue
            MaxValue = Double.MinValue
            Count = 0
            ContainsNAN = False
            For I = 0 To Values.Length - 1
                If Not Double.IsNaN(Values(I)) Then
                    Count += 1
                    Sum += Values(I)
                    SumSquare += Values(I) ^ 2
                    MinValue = Math.Min(MinValue, Values(I))
                    MaxValue = Math.Max(MaxValue, Values(I))
                Else
                    ContainsNAN = True
                End If
            Next I

            ' With no usable values, every output is zeroed so the sentinel extremes are not
            ' returned. With one value, the deviation is defined as 0 to avoid dividing by n-1 =
            ' 0.
            If Count = 0 Then
                Mean = 0
                StdDev = 0
                MinValue = 0
                MaxValue = 0
            ElseIf Count = 1 Then
                Mean = Sum
                StdDev = 0
            Else
                Mean = Sum / Count
                StdDev = Math.Sqrt((Count * SumSquare - Sum ^ 2) / (Count * (Count - 1.0)))
            End If

            Return

        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assumes the values are normally distributed and places the quartiles at mean ± 0.6745σ,
    ''' giving a fourth spread of about 1.349σ. Each fence therefore sits about 2.698σ from the
    ''' mean.
    ''' </summary>
    Friend Sub CalcStats(Values() As Double, ByRef Mean As Double, ByRef StdDev As Double, ByRef LowerFence As Double, ByRef UpperFence As Double)

        'Purpose: Computes the mean and std dev of a LP3 transformed sample

        Try

            Dim I As Integer
            Dim Sum As Double
            Dim SumSquare As Double
            Dim FirstQuant As Double
            Dim LastQuant As Double
            Dim Fourthspread As Double
            Dim Count As Integer

            Sum = 0.0
            SumSquare = 0.0
            Count = 0
            For I = 0 To Values.Length - 1
                If Not Double.IsNaN(Values(I)) Then
                    Count += 1
                    Sum += Values(I)
                    SumSquare += Values(I) ^ 2
                End If
            Next I

            ' With fewer than two values the fences are opened to the full double range, so
            ' nothing is flagged. Mean and StdDev are not assigned on this path.
            If Count <= 1 Then
                LowerFence = Double.MinValue
                UpperFence = Double.MaxValue
                Return
            End If

            Mean = Sum / Count
            StdDev = Math.Sqrt((Count * SumSquare - Sum ^ 2) / (Count * (Count - 1.0)))

            FirstQuant = NormalInv(0.25) * StdDev + Mean
            LastQuant = NormalInv(0.75) * StdDev + Mean
            Fourthspread = LastQuant - FirstQuant
            LowerFence = FirstQuant - 1.5 * Fourthspread
            UpperFence = LastQuant + 1.5 * Fourthspread

            Return

        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 19 percentiles, from the 5th to the 95th in steps of 5, using rank p(n+1) and linear
    ''' interpolation between neighbouring sorted values.
    ''' </summary>
    Friend Sub CalcStats(Values() As Double, ByRef Percentiles() As Double)

        'Purpose: Computes percentiles

        Dim D As New List(Of Double)
        For Each Value As Double In Values
            If Not Double.IsNaN(Value) Then D.Add(Value)
        Next Value
        D.Sort()

        ReDim Percentiles(18)
        For I As Integer = 1 To 19
            Dim J As Double
            ' With nine values and I = 10, J = 5, so the 50th percentile is exactly the fifth
            ' sorted value. With I = 1, J = 0.5 falls below the first rank and is reported as 0.
            J = I * 5.0 * (D.Count + 1) / 100
            If J < 1 Or J > D.Count Then
                Percentiles(I - 1) = 0
            Else
                Dim K As Integer
                Dim X As Double
                K = Math.Truncate(J)
                X = D(K - 1)
                If K = D.Count Then
                    Percentiles(I - 1) = X
                Else
                    ' Interpolates by the fractional part of the rank. For example, J = 2.5 lies
                    ' halfway between the second and third sorted values.
                    Percentiles(I - 1) = X + (J - K) * (D(K) - X)
                End If
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Values holds X in row 0 and Y in row 1. The first pass gathers sums and error totals. When
    ''' at least two points exist and both X and Y vary, a second pass computes centred sums for the
    ''' correlation and index of agreement. The function returns True only when that second pass
    ''' completes.
    ''' </summary>
    Public Function ComputeLeastSquares(Values(,) As Double, FitType As enumCurveFit, ByRef Stats As structFitStats) As Boolean

        'Purpose: Compute least squares parameters

        Try

            Dim I As Integer
            Dim SumX As Double, SumX2 As Double
            Dim SumY As Double, SumY2 As Double
            Dim SumXY As Double
            Dim SumAbs As Double, SumError2 As Double
            Dim SumSSQ As Double

            Stats.XMin = Double.MaxValue
            Stats.XMax = Double.MinValue
            Stats.YMin = Double.MaxValue
            Stats.YMax = Double.MinValue
            Stats.NumPoints = 0
            SumX = 0.0
            SumX2 = 0.0
            SumY = 0.0
            SumY2 = 0.0
            SumXY = 0.0
            SumAbs = 0.0
            SumError2 = 0.0
            SumSSQ = 0.0
            For I = 0 To Values.GetLength(1) - 1
                If Not Double.IsNaN(Values(0, I)) AndAlso Not Double.IsNaN(Values(1, I)) Then
                    Stats.NumPoints += 1
                    Dim X As Double = Values(0, I)
                    Dim Y As Double = Values(1, I)
                    Stats.XMin = Math.Min(Stats.XMin, X)
                    Stats.XMax = Math.Max(Stats.XMax, X)
                    Stats.YMin = Math.Min(Stats.YMin, Y)
                    Stats.YMax = Math.Max(Stats.YMax, Y)
                    Select Case FitType
                        Case enumCurveFit.Linear, enumCurveFit.OneToOne
                        Case enumCurveFit.Power
                            ' Logarithms need positive inputs, so a single non-positive value
                            ' aborts the whole fit. Stats is then left partly filled.
                            If X <= 0 Or Y <= 0 Then
                                ErrorMsg("Cannot fit logarithmic data to non-positive data", Nothing)
                                Return False
                            End If
                            X = Math.Log(X)
                            Y = Math.Log(Y)
                        Case enumCurveFit.Exponential
                            If Y <= 0 Then
                                ErrorMsg("Cannot fit logarithmic data to non-positive data", Nothing)
                                Return False
                            End If
                            Y = Math.Log(Y)
                    End Select
                    SumX += X
                    SumX2 += X ^ 2
                    SumY += Y
                    SumY2 += Y ^ 2
                    SumXY += X * Y
                    ' The absolute and squared errors compare each Y directly with its X, treating
                    ' X as the prediction of Y rather than using the fitted line.
                    SumAbs += Math.Abs(Y - X)
                    SumError2 += (Y - X) ^ 2
                    ' Keeps the user interface responsive during long loops.
                    Application.DoEvents()
                End If
            Next I

            Stats.MeanAbsError = SumAbs / Stats.NumPoints
            Stats.RMSError = Math.Sqrt(SumError2 / Stats.NumPoints)
            Stats.NormRMSError = Stats.RMSError / Math.Sqrt(SumXY / Stats.NumPoints)
            If Stats.NumPoints > 1 And Stats.YMax - Stats.YMin > 0 And Stats.XMax - Stats.XMin > 0 Then
                ' Standard least-squares slope (Σxy - ΣxΣy/n)/(Σx² - (Σx)²/n). For the points
                ' (1,2), (2,4) and (3,6), this gives (28 - 24)/(14 - 12) = 2 and an intercept of
                ' (12 - 2*6)/3 = 0.
                Stats.Slope = (SumXY - SumX * SumY / Stats.NumPoints) / (SumX2 - SumX ^ 2 / Stats.NumPoints)
                Stats.Intercept = (SumY - Stats.Slope * SumX) / Stats.NumPoints

                Dim MeanX As Double = SumX / Stats.NumPoints
                Dim MeanY As Double = SumY / Stats.NumPoints
                ' The raw sums are reset and reused for squared deviations about the means, which
                ' avoids the cancellation of the one-pass form.
                SumX2 = 0.0
                SumY2 = 0.0
                SumXY = 0.0
                For I = 0 To Values.GetLength(1) - 1
                    If Double.IsNaN(Values(0, I)) OrElse Double.IsNaN(Values(1, I)) Then Continue For
                    Dim X As Double = Values(0, I)
                    Dim Y As Double = Values(1, I)
                    ' No positivity check is needed here because the first pass has already
                    ' rejected non-positive data for the log fits.
                    Select Case FitType
                        Case enumCurveFit.Linear, enumCurveFit.OneToOne
                        Case enumCurveFit.Power
                            X = Math.Log(X)
                            Y = Math.Log(Y)
                        Case enumCurveFit.Exponential
                            Y = Math.Log(Y)
                    End Select
                    SumX2 += (X - MeanX) ^ 2
                    SumY2 += (Y - MeanY) ^ 2
                    SumXY += (X - MeanX) * (Y - MeanY)
                    SumSSQ += (Math.Abs(X - MeanY) + Math.Abs(Y - MeanY)) ^ 2
                Next I
                ' The absolute value of Pearson's r, so a perfect negative relation also reports
                ' 1.
                Stats.CorrCoef = Math.Abs(SumXY / Math.Sqrt(SumX2 * SumY2))
                Stats.IndexOfAgreement = 1 - SumError2 / SumSSQ
                Return True
            End If

            Return False

        Catch ex As Exception
            ErrorMsg("", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Frequency factor for a log-Pearson III distribution, using the Wilson-Hilferty
    ''' transformation of the standard normal deviate for probability Prob and skew coefficient
    ''' Skew.
    ''' </summary>
    Friend Function LP3(Prob As Double, Skew As Double) As Double

        Try

            Dim X As Double

            X = NormalInv(Prob)

            ' Zero skew reduces the distribution to the normal one. Returning X here also avoids
            ' dividing by zero in the formula below.
            If Skew = 0.0 Then
                LP3 = X
                Exit Function
            End If

            LP3 = 2 / Skew * (1 + Skew * X / 6 - Skew ^ 2 / 36) ^ 3 - 2 / Skew

        Catch ex As Exception
            ErrorMsg("", ex)
            LP3 = 0.0
        End Try
    End Function

    ''' <summary>
    ''' Uses Φ(z) = ½(1 + erf(z/√2)) on |Z| and reflects negative Z as 1 - Φ(|Z|), so both tails
    ''' rely on the same ERF evaluation.
    ''' </summary>
    Friend Function Normal(Z As Double) As Double

        ' Normal Cumulative Distribution Function

        Try

            If Z < 0 Then
                Normal = 1 - 0.5 * (1 + ERF(Math.Abs(Z) * Math.Sqrt(0.5)))
            Else
                Normal = 0.5 * (1 + ERF(Math.Abs(Z) * Math.Sqrt(0.5)))
            End If

        Catch ex As Exception
            ErrorMsg("", ex)
            Normal = 0.0
        End Try
    End Function

    ''' <summary>
    ''' Rational approximation of the inverse standard normal CDF in T = -ln(2p), where p is the
    ''' smaller tail. For example, Prob = 0.25 gives T ≈ 0.693 and a result of about -0.675.
    ''' </summary>
    Friend Function NormalInv(Prob As Double) As Double

        Try

            Dim T As Double
            Dim X As Double

            ' Probabilities of 0 or 1 or beyond have no finite quantile and return 0 rather than
            ' an infinity.
            If Prob <= 0 Or Prob >= 1 Then
                NormalInv = 0
                Exit Function
            End If

            If Prob = 0.5 Then
                NormalInv = 0
                Exit Function
            End If

            If Prob < 0.5 Then
                T = -Math.Log(2 * Prob)
            Else
                T = -Math.Log(2 * (1 - Prob))
            End If
            X = -Math.Sqrt(T * T * ((4 * T + 100) * T + 205) / (((2 * T + 56) * T + 192) * T + 131))
            ' The approximation yields the lower-tail deviate, so the sign is flipped for
            ' probabilities above one half.
            If Prob > 0.5 Then X = -X
            NormalInv = X

        Catch ex As Exception
            ErrorMsg("", ex)
            NormalInv = 0.0
        End Try
    End Function

    ''' <summary>
    ''' Uses a power series for |X| &lt; 3.5 and an asymptotic expansion beyond that.
    ''' </summary>
    Public Function ERF(X As Double) As Double
        'Returns error function evaluated at X.

        Dim TOL As Double = 0.00000000001
        Dim X2 As Double
        Dim ReturnValue As Double
        Dim SumK As Double
        Dim Current As Double
        Dim K As Short
        Dim Constant As Double

        X2 = X * X

        If Math.Abs(X) < 3.5 Then
            SumK = 1.0
            Current = 1.0
            For K = 1 To 50
                ' Each term multiplies the previous one by 2x²/(2k+1). The loop stops once a term
                ' drops below TOL relative to the running sum, or after 50 terms.
                Current = Current * X2 / (K + 0.5)
                SumK = SumK + Current
                If Math.Abs(Current) <= Math.Abs(SumK) * TOL Then Exit For
            Next K
            Constant = 2.0 / Math.Sqrt(Math.PI) * X * Math.Exp(-X2)
            ReturnValue = Constant * SumK
        Else
            SumK = 1.0
            Current = 1.0
            For K = 1 To 12
                ' Asymptotic series for erfc. Each term scales by -(2k-1)/(2x²), and the series is
                ' cut at 12 terms because it diverges if carried too far.
                Current = (-1) * Current * (K - 0.5) / X2
                SumK = SumK + Current
            Next K
            Constant = Math.Exp(-X2) / (Math.Abs(X) * Math.Sqrt(Math.PI))
            ReturnValue = 1.0 - Constant * SumK
            ' The series uses |X|, so odd symmetry, erf(-x) = -erf(x), restores the sign.
            If X < 0 Then ReturnValue = -ReturnValue
        End If

        Return ReturnValue

    End Function

    Public Function Normal_Cumulative(Z As Double) As Double

        'Purpose: Computes cumulative area under standard normal curve
        'Source:  M.C. Lewis, Statistical Analysis for Management
        '         also can be found in Schaeffer p.485

        Try

            Dim W As Double

            ' W is the polynomial approximation of the upper tail beyond |Z|. At Z = 0 the
            ' polynomial sums to about 1.2533, and multiplying by the density 0.3989 gives about
            ' 0.5.
            W = 1 / (1 + (0.2316419 * Math.Abs(Z)))
            W = Normal_density(Math.Abs(Z)) * (0.31938153 * W - 0.356563781 * W ^ 2 + 1.781477937 * W ^ 3 - 1.821255978 * W ^ 4 + 1.330274429 * W ^ 5)

            ' For positive Z the upper-tail area is subtracted from 1. Otherwise the tail area is
            ' already the left-side cumulative value.
            If Z > 0 Then
                Normal_Cumulative = 1 - W
            Else
                Normal_Cumulative = W
            End If

        Catch ex As Exception
            ErrorMsg("", ex)
            Normal_Cumulative = 0
        End Try
    End Function

    Public Function Normal_density(Z As Double) As Double

        'Purpose: Computes density function for standard normal distribution
        'Source:  Schaeffer and McClave, Probability and Statistics for Engineers

        Try

            Normal_density = Math.Exp(-(Z ^ 2) / 2) / Math.Sqrt(2 * Math.PI)

        Catch ex As Exception
            ErrorMsg("", ex)
            Normal_density = 0
        End Try
    End Function

End Module
