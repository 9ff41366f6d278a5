Module modNLFit

    'This module contains a collection of routines for calculating a non-linear least square fit (NLFIT) of a set of data point pairs (X, Y) to a 
    'user supplied functional form represented by the USERFUNC subroutine. The NLFIT subroutine has been designed to ensure return of SOME 
    'estimate to the calculated solution, though on occasion the solution can fail even with valid input. Similarly, the USERFUNC subroutine can 
    'sometimes cause the solution to diverge if improperly written. This version of NLFIT subsumes two older versions, and has been tested with 
    'various Nth-order polynomial, as well as logarithmic and exponential functional representations and found to work well. The IMSL routine ZXSSQ 
    'has also been used to test alternate formulations of the USERFUNC subroutine with good results in many cases. 
    'Dimensions for the variables below are : N>=number of parameters, M>=number of X,Y data points.

    Friend MaxIterations As Integer = 100 ' (Maximum times to search for solution)
    Friend SineCurvePeriod As Double

    Friend Function ComputeSineCurve(ByRef Date_Time() As Double, ByVal Value() As Double, ByRef CM As Double, ByRef CA As Double, ByRef CC As Double, ByRef Period As Double, ByRef StdDev As Double, ByRef Description As String) As Boolean

        Try
            Dim xData(), yData() As Double
            Dim minY As Double
            Dim maxY As Double
            Dim YInitialGuess(3) As Double
            Dim YLowBound(3) As Double
            Dim YUpperBound(3) As Double
            Dim YFitBest(3) As Double
            Dim YFitFinal(3) As Double
            Dim NLFitN As Integer
            Dim NLFitM As Integer
            Dim TotalFit As Double
            Dim SumOfSqs As Double
            Dim YFit As Double
            Dim TestStr As String
            Dim DStr As String
            Dim nlfitIter As Integer

            NLFitN = 3 ' Number of no-linear fit parameters to process.
            NLFitM = Date_Time.Length ' Number of data points in the x() and y() arrays.
            minY = Double.MaxValue
            maxY = Double.MinValue
            'Finding the minimum and maximum values from the already prepared y() array
            ReDim xData(Date_Time.Length)
            ' Arrays are 1-based throughout the module; element 0 is not used.
            ReDim yData(Value.Length)

            For cnt As Integer = 1 To NLFitM
                xData(cnt) = Date_Time(cnt - 1)
                yData(cnt) = Value(cnt - 1)
                minY = Math.Min(minY, yData(cnt))
                maxY = Math.Max(maxY, yData(cnt))
            Next
            ' Example: values from 10 to 30 give mean 20 in [10, 30], amplitude 10 in [0, 10] and
            ' phase pi in [0, 2*pi].
            YInitialGuess(1) = (minY + maxY) / 2 ' Set initial mean.
            YLowBound(1) = minY
            YUpperBound(1) = maxY
            YInitialGuess(2) = (maxY - minY) / 2 ' Set initial amp.
            YLowBound(2) = 0
            YUpperBound(2) = (maxY - minY) / 2
            YInitialGuess(3) = Math.PI
            YLowBound(3) = 0
            YUpperBound(3) = Math.PI * 2
            ' The fit sees the period through SineCurvePeriod, as the residuals below do.
            ' USERFUNC reads it, so it must be set before NLFIT.
            SineCurvePeriod = Period
            Call NLFIT(NLFitN, NLFitM, xData, yData, YInitialGuess, YUpperBound, YLowBound, YFitFinal, YFitBest, nlfitIter)

            TestStr = "\n\nTry the following approaches to achieve an acceptable curve fit:\n\n\t\b Adjust or delete outlier data points\n\t\b Try a different curve fit (fewer parameters are easier to fit)\n\t\b Adjust your seed, minimum and maximum values.\n\t\b Try to get a good starting 'eye-ball' fit before recalculating."

            'Verify that the fit converged
            If nlfitIter = MaxIterations Then
                MessageBox.Show(StringFormat("The non-linear curve-fit algorithm was unable to converge on a solution in the maximum number of iterations ({0}).{1}", MaxIterations, TestStr), "Non-Linear Curve Fit Non-Convergence Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Dim FitError As Boolean = False
            For i As Integer = 1 To 3
                ' A parameter ending within 0.0001 of a bound counts as a failed fit. The
                ' amplitude starts exactly at its upper bound, so a fit that never moves it is
                ' reported as a failure.
                If Math.Abs(YFitFinal(i) - YLowBound(i)) < 0.0001 Or Math.Abs(YFitFinal(i) - YUpperBound(i)) < 0.0001 Then
                    FitError = True
                End If
            Next

            ' nlfitIter = 1 means the search stopped after its first pass.
            If FitError = True Or nlfitIter = 1 Then
                MessageBox.Show(StringFormat("The non-linear curve-fit algorithm stopped after {0} iterations with one or more parameters set to the minimum or maximum allowable value, indicating that an acceptable solution could not be found.{1}", nlfitIter, TestStr), "Non-Linear Curve Fit Non-Convergence Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Else
                For ic As Integer = 1 To NLFitM
                    ' Residual is fitted minus measured value.
                    YFit = YFitFinal(1) + YFitFinal(2) * Math.Sin((2 * Math.PI / Period * xData(ic)) + YFitFinal(3)) - yData(ic)
                    TotalFit += YFit
                    SumOfSqs += YFit * YFit
                Next
                ' Sample standard deviation of the residuals, which needs at least two points.
                ' Residuals 1 and -1 give (2*2 - 0) / (2*1) = 2, so the result is sqrt(2).
                StdDev = Math.Sqrt(((NLFitM * SumOfSqs) - (TotalFit * TotalFit)) / (NLFitM * (NLFitM - 1.0)))
                ' YFitBest holds the parameter standard deviations from NLFIT; they stay zero when
                ' NLFIT could not compute them.
                Description = String.Format("Iterations: {0}\nNo. of points: {1}\nPeriod: {2}\nMean = {3:N4}\nAmplitude = {4:N4}\nPhase Angle = {5:N4}\nStd Dev Mean = {6:N4}\nStd Dev Amp. = {7:N4}\nStd Dev Phase = {8:N4}\nStd Dev Residuals = {9:N4}", nlfitIter, NLFitM, Period, YFitFinal(1), YFitFinal(2), YFitFinal(3), YFitBest(1), YFitBest(2), YFitBest(3), StdDev)

                DStr = String.Format("Form of the equation is:\n\n\tY = M + A * sin(2*Pi/{0} * T + C)\n\nwhere:\tM = mean value\n\tA = amplitude\n\tC = phase angle\n\tY = predicted value\n\tT = Julian date (1/1/1900 00:00 = 1.00).\n\nResults of non-linear solution fit:\n\n{1}", Period, Description)
                MessageBox.Show(StringFormat(DStr), "Fit Sine Curve Results", MessageBoxButtons.OK, MessageBoxIcon.Information)
                CM = YFitFinal(1)
                CA = YFitFinal(2)
                CC = YFitFinal(3)
                Return True
            End If
        Catch ex As Exception
            ' Any exception ends here with False, leaving CM, CA and CC unchanged.
            ErrorMsg("", ex)
            Return False
        End Try
    End Function

    'Set these variables before the call and then read them from within the function 'USERFUNC'

    Private Sub USERFUNC(ByRef k As Integer, ByRef X() As Double, ByRef p() As Double, ByRef Y As Double)

        Static mean As Double
        Static amp As Double
        Static pha As Double
        Static fr As Double

        mean = p(1)
        amp = p(2)
        pha = p(3)
        ' The Static locals are overwritten on every call, so no state carries between calls; k
        ' indexes X from 1.
        fr = (2 * Math.PI) / SineCurvePeriod

        Y = mean + amp * (Math.Sin(fr * X(k) + pha)) 'SineFit

    End Sub

    ''' <summary>
    ''' One-sided Jacobi: rotates column pairs of BMATRIX until all are orthogonal, then takes the
    ''' column lengths as eigenvalues. For the symmetric positive semi-definite matrix EXPLORE
    ''' passes in, these are its eigenvalues and the normalized columns its eigenvectors. BMATRIX is
    ''' overwritten.
    ''' </summary>
    Public Sub DECOMPOSE(ByRef N As Integer, ByRef EMATRIX() As Double, ByRef BMATRIX(,) As Double)

        'Constants
        Dim eps As Double = 10 ^ -8
        Dim ITMax As Integer = 10

        Dim ITNum As Integer     '   iteration counter
        Dim NOTRDY As Integer        '   demaining items to be diagonalized
        Dim CHECK As Double
        Dim qC As Double
        Dim AS1 As Double
        Dim AS2 As Double
        Dim C As Double
        Dim ST As Double
        Dim BS1 As Double
        Dim C1 As Double
        Dim CS1 As Double
        Dim S1 As Double = 0
        Dim qI As Integer
        Dim qJ As Integer
        Dim qKJ As Integer

        ITNum = 0
        ' Counts pairs that must pass in a row, and any rotation restarts the count. The exit is
        ' tested after each full sweep, so the loop ends only once all N*(N-1)/2 pairs (3 for N =
        ' 3) have passed consecutively, or after ITMax sweeps.
        NOTRDY = CInt(N * (N - 1) / 2)

        While (True)
            ITNum = ITNum + 1
            For qI = 1 To N - 1
                For qJ = qI + 1 To N
                    C = 0.0
                    S1 = 0.0
                    ST = 0.0
                    For qKJ = 1 To N
                        AS1 = BMATRIX(qKJ, qI)
                        AS2 = BMATRIX(qKJ, CInt(qJ))
                        C = C + AS1 * AS2
                        S1 = S1 + AS1 * AS1
                        ST = ST + AS2 * AS2
                    Next
                    BS1 = System.Math.Sqrt(ST * S1)
                    If BS1 > 0.0 Then
                        CHECK = System.Math.Abs(C / BS1)
                    Else
                        CHECK = 0.0
                    End If
                    ' Doubled for the half-angle formulas of the rotation below.
                    C = C + C
                    C1 = S1 - ST
                    ' Columns are also rotated when column qI is shorter than column qJ. For
                    ' orthogonal columns this only swaps them, with a sign change, so once
                    ' converged the columns are in non-increasing length order and the eigenvalues
                    ' come out descending.
                    If ((CHECK > eps) Or C1 < 0.0) Then
                        'go to compute the Jacobi rotation matrix
                        If System.Math.Abs(C1) >= System.Math.Abs(C) Then
                            qC = System.Math.Abs(C / C1)
                            S1 = 1.0 / System.Math.Sqrt(1.0 + qC * qC)
                            CS1 = qC * S1
                        Else
                            qC = System.Math.Abs(C1 / C)
                            CS1 = 1.0 / System.Math.Sqrt(1.0 + qC * qC)
                            S1 = CS1 * qC
                        End If

                        'perform the Jacobi rotations for the demanded eigenvalue
                        S1 = System.Math.Sqrt((1.0 + S1) / 2.0)
                        CS1 = CS1 / (S1 + S1)
                        If (C1 < 0) Then
                            ST = S1
                            S1 = CS1
                            CS1 = ST
                        End If
                        If C < 0.0 Then CS1 = -CS1
                        For qKJ = 1 To N
                            ST = BMATRIX(qKJ, qI)
                            BMATRIX(qKJ, qI) = BMATRIX(qKJ, CInt(qJ)) * CS1 + ST * S1
                            BMATRIX(qKJ, CInt(qJ)) = BMATRIX(qKJ, CInt(qJ)) * S1 - ST * CS1
                        Next
                        NOTRDY = CInt(N * (N - 1) / 2)
                    Else
                        NOTRDY = NOTRDY - 1
                    End If
                Next
            Next
            If (NOTRDY <= 0) Then Exit While
            If (ITNum = ITMax) Then Exit While
        End While

        ' Compute eigenvalues and eignvectors and store eigenvalues in EMATRIX(I) and eigenvectors in BMATRIX(I,J)
        For qJ = 1 To N
            EMATRIX(qJ) = 0
            For qKJ = 1 To N
                EMATRIX(qJ) = EMATRIX(qJ) + (BMATRIX(qKJ, qJ) * BMATRIX(qKJ, qJ))
            Next
            EMATRIX(qJ) = System.Math.Sqrt(EMATRIX(qJ))
        Next

        ' Normalize eigenvectors
        For qI = 1 To N
            ' A zero column is left as zero rather than divided by zero.
            If (EMATRIX(qI) <> 0) Then
                For qKJ = 1 To N
                    BMATRIX(qKJ, qI) = BMATRIX(qKJ, qI) / EMATRIX(qI)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Skips the decomposition when FILL reports a zero derivative column, leaving EMATRIX and
    ''' BMATRIX as they were.
    ''' </summary>
    Public Sub EXPLORE(ByRef N As Integer, ByRef M As Integer, ByRef x() As Double, _
                       ByRef y() As Double, ByRef p() As Double, ByRef GMATRIX() As Double, ByRef d() As Double, ByRef XINFO(,) As Double, _
                       ByRef EMATRIX() As Double, ByRef CMATRIX(,) As Double, ByRef BMATRIX(,) As Double, _
                       ByRef IRESP As Integer)

        '*** Subroutine EXPLORE
        '
        '       Evaluate the covariance matrix, eigenvalues, and eigenvectors.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL EXPLORE(N, M, x, y, p, GMATRIX, d, XINFO, EMATRIX, CMATRIX, BMATRIX, IRESP)

        Dim I2 As Integer
        Dim I As Integer

        ' Evaluate the information and covariance matrices CMATRIX(I,J).
        FILL(N, M, x, y1:=y, p:=p, _
             GMATRIX:=GMATRIX, d:=d, _
             XINFO:=XINFO, IRESP:=IRESP)
        If (IRESP <> 0) Then

            For I = 1 To N
                For I2 = I To N
                    ' Scales to a unit diagonal. Example: XINFO(1,1) = 4, XINFO(2,2) = 9 and
                    ' XINFO(1,2) = 3 give d = 2 and 3, so CMATRIX(1,2) = 3/6 = 0.5.
                    CMATRIX(I, I2) = XINFO(I, I2) / d(I) / d(I2)
                    CMATRIX(I2, I) = CMATRIX(I, I2)
                Next
            Next
            For I = 1 To N
                For I2 = 1 To N
                    ' DECOMPOSE overwrites its matrix, so it works on a copy and CMATRIX is kept.
                    BMATRIX(I, I2) = CMATRIX(I, I2)
                Next
            Next

            ' Solve the eigenvalue problem CMATRIX(I,J) B = E B to get
            ' the diagonal eigenvalue matrix EMATRIX(I) and the eigenvector
            ' matrix BMATRIX(I,J).
            DECOMPOSE(N:=N, EMATRIX:=EMATRIX, BMATRIX:=BMATRIX)
        End If
    End Sub

    ''' <summary>
    ''' XINFO accumulates J'J and GMATRIX accumulates J'r over all points, where J holds the numeric
    ''' derivatives and r the residuals. DIF is filled up to index N, so M must be at least N.
    ''' </summary>
    Public Sub FILL(ByRef N As Integer, ByRef M As Integer, ByRef x() As Double, ByRef y1() As Double, ByRef p() As Double, _
                    ByRef GMATRIX() As Double, ByRef d() As Double, ByRef XINFO(,) As Double, ByRef IRESP As Integer)

        '  Subroutine FILL
        '
        '       Evaluate the expectation error vector, the first derivatives of the
        '       nonlinear expectation function with respect to the fit parameters,
        '       and the X covariance matrix.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL FILL(N, M, x, y1, p, GMATRIX, d, XINFO, IRESP)

        '  Definition of variables:

        Dim I1 As Integer
        Dim I As Integer
        Dim I2 As Integer
        Dim I3 As Integer
        Dim YI As Double
        Dim DIFI As Double

        Dim DIF(M) As Double
        IRESP = 1

        ' Initialize the matrix XINFO(I,J) and vector GMATRIX(I)
        For I = 1 To N
            For I2 = I To N
                XINFO(I, I2) = 0.0
            Next
            GMATRIX(I) = 0.0
        Next

        For I1 = 1 To M
            PARDIF(N, I1, x, p, DIF)
            ' ******** User function entry point ********
            USERFUNC(I1, x, p, YI)
            ' ******** End user function entry point ****
            DIFI = YI - y1(I1)
            For I = 1 To N
                For I2 = I To N
                    XINFO(I, I2) = XINFO(I, I2) + (DIF(I) * DIF(I2)) 'Fit information matrix
                Next
                GMATRIX(I) = GMATRIX(I) + (DIF(I) * DIFI) 'Fit value error matrix
            Next
        Next

        ' Normalize the matrix XINFO(I,J) using the diagonal elements.

        For I = 1 To N
            d(I) = System.Math.Sqrt(XINFO(I, I))
            ' A parameter whose derivative is zero at every point leaves the scaled matrix
            ' undefined, so IRESP = 0 tells the caller to skip this pass.
            If (d(I) = 0.0) Then IRESP = 0
            ' Only the upper triangle was summed; it is mirrored into the lower one here.
            For I3 = 1 To I - 1
                XINFO(I, I3) = XINFO(I3, I)
            Next
        Next
        Array.Clear(DIF, 0, DIF.Length)
    End Sub

    ''' <summary>
    ''' Damped Gauss-Newton step: P1 = p - XINV * GMATRIX. A larger XMY gives a shorter step.
    ''' </summary>
    Public Sub FIND(ByRef N As Integer, ByRef EMATRIX() As Double, ByRef BMATRIX(,) As Double, ByRef d() As Double, ByRef XINV(,) As Double, ByRef GMATRIX() As Double, ByRef p() As Double, ByRef P1() As Double, ByRef XMY As Double)

        '  SUBROUTINE FIND
        '
        '       Find the revised parameter values for a given value of X^Y.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL FIND(N, EMATRIX, BMATRIX, d, XINV, GMATRIX, p, P1, XMY)
        '

        Dim XSUM As Double
        Dim K1 As Integer
        Dim I As Integer
        Dim J As Integer

        ' Find inverse matrix XINV(I,J).
        For i = 1 To N
            For j = i To N
                XSUM = 0.0
                For K1 = 1 To N
                    ' With a positive damping term every eigen-direction is used. With zero
                    ' damping, directions whose eigenvalue is 1.0E-6 or less are dropped, so a
                    ' near-singular matrix is not inverted. XINV is then (XINFO + XMY *
                    ' diag(d)^2)^-1.
                    If (XMY > 0.0) Or (XMY = 0.0 And EMATRIX(K1) > 1.0E-6) Then
                        XSUM = XSUM + (BMATRIX(i, K1) * BMATRIX(j, K1) / d(i) / d(j) / (EMATRIX(K1) + XMY))
                    End If
                Next
                XINV(i, j) = XSUM
                XINV(j, i) = XSUM
            Next
        Next

        'Calculate new parameters
        For I = 1 To N
            XSUM = 0.0
            For J = 1 To N
                XSUM = XSUM - (XINV(I, J) * GMATRIX(J))
            Next
            P1(I) = p(I) + XSUM
        Next

    End Sub

    ''' <summary>
    ''' Levenberg-Marquardt style search. Each pass rebuilds the matrices at p, then raises the
    ''' damping HK from its current value by factors of 10, up to HL, until a candidate inside the
    ''' bounds lowers the sum. POPT always gets the last accepted parameters, so an estimate is
    ''' returned even when the fit fails.
    ''' </summary>
    Public Sub NLFIT(ByRef N As Integer, ByRef M As Integer, ByRef x() As Double, ByRef y() As Double, ByRef Pi() As Double, _
                     ByRef PU() As Double, ByRef PL() As Double, ByRef POPT() As Double, ByRef SDev() As Double, ByRef NITER As Integer)

        ' SUBROUTINE NLFIT(N,M,X,Y,PI,PU,PL,POPT,SDEV,NITER)
        '
        ' CALLING SEQUENCE:
        '    CALL NLFIT(N,M,X,Y,PI,PU,PL,POPT,SDEV,NITER)
        '
        '

        Dim CMATRIX(N, N) As Double
        Dim BMATRIX(N, N) As Double
        Dim XINFO(N, N) As Double
        Dim XINV(N, N) As Double
        Dim P1(N) As Double
        Dim p(N) As Double
        Dim PPREV(N) As Double
        Dim GMATRIX(N) As Double
        Dim d(N) As Double
        Dim EMATRIX(N) As Double

        Dim ITMAX As Integer
        Dim EPS As Double
        Dim SUMIN As Double
        Dim HK As Double
        Dim I As Integer
        Dim IEXPLO As Integer
        Dim IMARK As Integer
        Dim HL As Double
        Dim IFLAG As Integer
        Dim ICHECK As Integer
        Dim SUM As Double
        Dim SUM1 As Double
        Dim ISIGN As Integer

        ' set maximum iterations, convergence limit.
        ITMAX = MaxIterations
        EPS = 1.0E-04

        ' initialize input to NLFIT.
        HL = 1.0E+06
        HK = 0.01
        NITER = 0            ' initialize the iteration flag.

        ' copy Pi values to local array p

        For I = 1 To N
            p(I) = Pi(I)
            PPREV(I) = p(I)
        Next

        ' compute the starting sum of the squares, SUMIN.
        SQUARESUM(M:=M, p:=p, x:=x, y1:=y, SQRSUM:=SUMIN)
        SUM = SUMIN

        ' begin the major search loop.

        While (True)
            IMARK = 0
            EXPLORE(N:=N, M:=M, x:=x, y:=y, p:=p, GMATRIX:=GMATRIX, d:=d, XINFO:=XINFO, _
                    EMATRIX:=EMATRIX, CMATRIX:=CMATRIX, BMATRIX:=BMATRIX, IRESP:=IEXPLO)
            NITER = NITER + 1
            ' Proceed only if IRSP (= IEXPLO) is non-zero
            If (IEXPLO <> 0) Then

                ' step in the eigenvector directions to search for a
                ' lower valued sum of squares.

                While (HK <= HL And IMARK = 0)
                    FIND(N:=N, EMATRIX:=EMATRIX, BMATRIX:=BMATRIX, d:=d, XINV:=XINV, _
                         GMATRIX:=GMATRIX, p:=p, P1:=P1, XMY:=HK)
                    IFLAG = 1
                    For I = 1 To N
                        ' A candidate touching or crossing either bound is rejected outright, so
                        ' accepted parameters stay strictly inside (PL, PU).
                        If (P1(I) >= PU(I) Or P1(I) <= PL(I)) Then
                            IFLAG = 0
                        End If
                    Next
                    If (IFLAG = 1) Then
                        SQUARESUM(M:=M, p:=P1, x:=x, y1:=y, SQRSUM:=SUM1)

                        ' A step is accepted even if it raises the sum by less than EPS. After
                        ' acceptance HK is divided by 100 and then multiplied by 10 below, so the
                        ' next pass starts one decade lower (0.01 becomes 0.001).
                        If (SUM1 < (SUM + EPS)) Then
                            IMARK = 1
                            SUMIN = SUM
                            SUM = SUM1
                            HK = HK / 100.0

                            ' a lower value of the sum of squares was found
                            For I = 1 To N
                                PPREV(I) = p(I)
                                p(I) = P1(I)
                            Next

                        End If
                    End If
                    HK = HK * 10.0
                End While

            End If       ' Jump to here if IRESP = 0
            SCHECK(N:=N, Q1:=p, Q2:=PPREV, FQ1:=SUM, FQ2:=SUMIN, ISIG:=ICHECK)
            ' Stops at the iteration limit, when no damping value gave an acceptable step, or when
            ' SCHECK finds the parameters and the sum unchanged. NITER counts the final pass too.
            If (NITER = ITMAX Or IMARK = 0 Or ICHECK = 0) Then Exit While
        End While

        ' compute and store the standard deviations of the parameters.
        If (IMARK = 1) Then
            ' Only needed after an accepted step; otherwise the matrices from the last pass
            ' already describe p.
            EXPLORE(N:=N, M:=M, x:=x, y:=y, p:=p, GMATRIX:=GMATRIX, d:=d, XINFO:=XINFO, _
                    EMATRIX:=EMATRIX, CMATRIX:=CMATRIX, BMATRIX:=BMATRIX, IRESP:=IEXPLO)
        End If

        If (IEXPLO = 0) Then
            ISIGN = 0
        Else
            IFLAG = 0
            For I = 1 To N
                If (EMATRIX(I) < EPS) Then IFLAG = 1
            Next

            FIND(N:=N, EMATRIX:=EMATRIX, BMATRIX:=BMATRIX, d:=d, XINV:=XINV, GMATRIX:=GMATRIX, p:=p, P1:=P1, XMY:=HK)

            If (M > N) Then
                For I = 1 To N
                    ' Standard deviation from the damped inverse, scaled by the residual variance.
                    ' Example: M = 10, N = 3 and SUM = 14 give a variance of 2, and XINV(I,I) =
                    ' 0.5 then gives SDev = 1. With M <= N, SDev is left untouched.
                    SDev(I) = System.Math.Sqrt(((XINV(I, I) * SUM) / (M - N)))
                Next
                SCHECK(N:=N, Q1:=P1, Q2:=p, FQ1:=SUM, FQ2:=SUM1, ISIG:=ICHECK)
                ISIGN = ICHECK
            End If
        End If
        ' set the last iteration result to be returned to the main program.
        For I = 1 To N
            POPT(I) = p(I)
        Next

        Array.Clear(p, 0, p.Length)
        Array.Clear(PPREV, 0, PPREV.Length)
        Array.Clear(P1, 0, P1.Length)
        Array.Clear(EMATRIX, 0, EMATRIX.Length)
        Array.Clear(GMATRIX, 0, GMATRIX.Length)
        Array.Clear(d, 0, d.Length)
        Array.Clear(BMATRIX, 0, BMATRIX.Length)
        Array.Clear(XINV, 0, XINV.Length)
        Array.Clear(CMATRIX, 0, CMATRIX.Length)
        Array.Clear(XINFO, 0, XINFO.Length)

    End Sub

    ''' <summary>
    ''' Central differences, one parameter at a time. The step is 1% of the parameter: p = 20 gives
    ''' H = 0.2, with evaluations at 20.2 and 19.8. A negative parameter gives a negative H, which
    ''' cancels in the quotient.
    ''' </summary>
    Public Sub PARDIF(ByRef N As Integer, ByRef k As Integer, ByRef x() As Double, ByRef p() As Double, ByRef DIF() As Double)

        '  Subroutine PARDIF
        '
        '       Provide a numerical estimate of the derivatives of a function
        '       with respect to the fit parameters.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL PARDIF(N, k, x, p, DIF)
        '
        '  Definition of variables:
        '    N - the number of parameters

        Dim I As Integer
        Dim H As Double
        Dim XH As Double
        Dim Y2 As Double
        Dim Y1 As Double

        Dim par2(N) As Double
        Dim par1(N) As Double
        Dim [STEP] As Double

        [STEP] = 0.01

        ' copy the parameter array p(I) to two dummy variables par2 and par1.
        For I = 1 To N
            par2(I) = p(I)
            par1(I) = p(I)
        Next

        For I = 1 To N

            ' differences are calculated by the formula:
            '    df/dp = (f(p+h)-f(p-h))/2h

            XH = p(I)
            H = [STEP] * XH

            ' reset the zero case
            If (XH = 0.0) Then H = [STEP]

            ' store the differences and reset the parameter array to
            ' its original state.
            par2(I) = XH + H
            par1(I) = XH - H

            ' ******** User function entry point ********
            USERFUNC(k, x, par2, Y2)
            ' ******** End user function entry point ****

            ' ******** User function entry point ********
            USERFUNC(k, x, par1, Y1)
            ' ******** End user function entry point ****

            DIF(I) = (Y2 - Y1) / 2.0 / H

            ' Restored so only one parameter is perturbed per derivative.
            par2(I) = XH
            par1(I) = XH
        Next
        Array.Clear(par2, 0, par2.Length)
        Array.Clear(par1, 0, par1.Length)
    End Sub

    ''' <summary>
    ''' ISIG = 1 when any nonzero parameter or the sum changes by more than 1 part in 100000.
    ''' </summary>
    Public Sub SCHECK(ByRef N As Integer, ByRef Q1() As Double, ByRef Q2() As Double, ByRef FQ1 As Double, ByRef FQ2 As Double, ByRef ISIG As Integer)

        '  Subroutine SCHECK
        '
        '       Checks to see if a parameter and the sum of the squares
        '       computed have changed significantly over two iterations.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL SCHECK(N,Q1,Q2,FQ1,FQ2,ISIG)
        '
        '  Definition of variables:
        '    N       - the number of parameters
        '    Q1(N)   - parameter array of dimension N from the most recent iteration.
        '    Q2(N)   - parameter array of dimension N from the previous iteration.
        '    FQ1     - sum of squares from the most recent iteration.
        '    FQ2     - sum of squares from the previous iteration.
        '    ISIG    - flag indicating whether FQ1 and FQ2 should be considered the same.
        '          Returned as 0 is considered the same and 1 otherwise.
        '

        Dim sumCheck As Double = 0.00001

        ISIG = 0

        For QJ As Integer = 1 To N
            ' A zero parameter has no relative change and is skipped.
            If (Q1(QJ) = 0) Then Continue For
            If (System.Math.Abs(1.0 - Q2(QJ) / Q1(QJ)) > sumCheck) Then ISIG = 1
        Next

        ' A previous sum near zero forces ISIG = 0, overriding the parameter test.
        If (System.Math.Abs(FQ2) < 1.0E-16) Then
            ISIG = 0
        ElseIf (Math.Abs(1.0 - FQ2 / FQ1) > sumCheck) Then
            ISIG = 1
        End If

    End Sub

    ''' <summary>
    ''' Unweighted sum over points 1 to M.
    ''' </summary>
    Public Sub SQUARESUM(ByRef M As Integer, ByRef p() As Double, ByRef x() As Double, ByRef y1() As Double, ByRef SQRSUM As Double)

        '  Subroutine SQUARESUM
        '
        '       Computes the sum of the squares at each point.
        '
        '  CALLING SEQUENCE:
        '
        '       CALL SQUARESUM(M, p, x, y1, SQRSUM)
        '

        Dim Y As Double
        Dim K As Integer

        ' Compute the sum of the squares
        SQRSUM = 0.0
        For K = 1 To M
            ' ******** User function entry point ********
            USERFUNC(k:=K, x:=x, p:=p, Y:=Y)
            ' ******** End user function entry point ****
            SQRSUM = SQRSUM + System.Math.Pow((Y - y1(K)), 2.0)
        Next
    End Sub

End Module
