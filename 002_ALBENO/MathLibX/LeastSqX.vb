''' <summary>
''' The model that FitData fits: the expected value at x for the coefficients co(0 .. numco-1).
''' </summary>
Public Delegate Function FitFunction(ByVal x As Double, ByVal co() As Double, ByVal numco As Long) As Double

''' <summary>
''' Least-squares fits: a polynomial (linear least squares) and any model (Levenberg-Marquardt).
''' A fit that cannot be made raises an error.
''' </summary>
Public Class LeastSqX

    ''' <summary>
    ''' Fits y = coef(0) + coef(1)*x + ... + coef(order-1)*x^(order-1) to the first n points.
    ''' fit is the sum of the squared residuals, so a lower value is a closer fit.
    ''' </summary>
    Public Sub polyfit(ByVal n As Integer, ByVal order As Integer, ByVal x() As Double, ByVal y() As Double, ByVal coef() As Double, ByRef fit As Double)
        If order < 1 OrElse n < order Then Throw New ArgumentException("polyfit needs at least as many points as coefficients.")
        ' Fitted about the mean of x, which keeps the equations well conditioned for x far from 0.
        Dim xm As Double = 0
        For i As Integer = 0 To n - 1
            xm += x(i) / n
        Next
        Dim a(order - 1, order - 1) As Double, b(order - 1) As Double
        For i As Integer = 0 To n - 1
            For r As Integer = 0 To order - 1
                b(r) += y(i) * (x(i) - xm) ^ r
                For c As Integer = 0 To order - 1
                    a(r, c) += (x(i) - xm) ^ (r + c)
                Next
            Next
        Next
        Solve(a, b, order)
        fit = 0
        For i As Integer = 0 To n - 1
            Dim e As Double = y(i) - Poly(b, order, x(i) - xm)
            fit += e * e
        Next
        ' Back to powers of x: sum of b(k)*(x - xm)^k, expanded by the binomial theorem.
        For j As Integer = 0 To order - 1
            Dim s As Double = 0, binom As Double = 1
            For k As Integer = j To order - 1
                s += b(k) * binom * (-xm) ^ (k - j)
                binom = binom * (k + 1) / (k + 1 - j)
            Next
            coef(j) = s
        Next
    End Sub

    ''' <summary>
    ''' Fits model to the first n points by Levenberg-Marquardt, starting from coef(0 .. nCoef-1).
    ''' sig(i) is the standard deviation of y(i); 0 counts as 1, so all zero means unweighted.
    ''' Returns the fitted coef, their covariance in covar(0 .. nCoef-1, 0 .. nCoef-1), the
    ''' chi-square and the final damping factor lambda.
    ''' </summary>
    Public Sub FitData(ByVal n As Integer, ByVal nCoef As Integer, ByVal x() As Double, ByVal y() As Double, ByVal sig() As Double,
                       ByVal model As FitFunction, ByVal coef() As Double, ByVal covar(,) As Double, ByRef chisq As Double, ByRef lambda As Double)
        If nCoef < 1 OrElse n < nCoef Then Throw New ArgumentException("FitData needs at least as many points as coefficients.")
        Dim a(nCoef - 1) As Double
        Array.Copy(coef, a, nCoef)
        Dim alpha(,) As Double = Nothing, beta() As Double = Nothing
        Dim chi As Double = Curvature(n, nCoef, x, y, sig, model, a, alpha, beta)
        If Double.IsNaN(chi) OrElse Double.IsInfinity(chi) Then Throw New ArithmeticException("The model cannot be evaluated at the starting coefficients.")
        lambda = 0.001
        Dim small As Integer = 0
        For iter As Integer = 1 To 1000
            Dim m(nCoef - 1, nCoef - 1) As Double, da(nCoef - 1) As Double
            For r As Integer = 0 To nCoef - 1
                For c As Integer = 0 To nCoef - 1
                    m(r, c) = alpha(r, c)
                Next
                m(r, r) *= 1 + lambda
                da(r) = beta(r)
            Next
            Dim tryA(nCoef - 1) As Double
            Dim newChi As Double = Double.NaN, newAlpha(,) As Double = Nothing, newBeta() As Double = Nothing
            If Solve(m, da, nCoef, False) Then
                For j As Integer = 0 To nCoef - 1
                    tryA(j) = a(j) + da(j)
                Next
                newChi = Curvature(n, nCoef, x, y, sig, model, tryA, newAlpha, newBeta)
            End If
            If newChi < chi Then
                ' Converged after two steps in a row that gain next to nothing.
                If chi - newChi <= 0.000000001 * (chi + 0.000000001) Then small += 1 Else small = 0
                a = tryA : alpha = newAlpha : beta = newBeta : chi = newChi
                lambda /= 10
                If small >= 2 Then Exit For
            Else
                ' No step lowers chi-square however short: a minimum.
                lambda *= 10
                If lambda > 10000000000.0 Then Exit For
            End If
            If iter = 1000 Then Throw New ArithmeticException("FitData did not converge.")
        Next
        For j As Integer = 0 To nCoef - 1
            If Double.IsNaN(a(j)) OrElse Double.IsInfinity(a(j)) Then Throw New ArithmeticException("FitData diverged.")
        Next
        Invert(alpha, nCoef)
        For r As Integer = 0 To nCoef - 1
            For c As Integer = 0 To nCoef - 1
                covar(r, c) = alpha(r, c)
            Next
        Next
        Array.Copy(a, coef, nCoef)
        chisq = chi
    End Sub

    Private Shared Function Poly(ByVal c() As Double, ByVal order As Integer, ByVal x As Double) As Double
        Dim v As Double = 0
        For j As Integer = order - 1 To 0 Step -1
            v = v * x + c(j)
        Next
        Return v
    End Function

    ' Chi-square at a, with alpha = J'WJ and beta = J'W(y - f); derivatives by central differences.
    Private Shared Function Curvature(ByVal n As Integer, ByVal nCoef As Integer, ByVal x() As Double, ByVal y() As Double, ByVal sig() As Double,
                                      ByVal model As FitFunction, ByVal a() As Double, ByRef alpha(,) As Double, ByRef beta() As Double) As Double
        ReDim alpha(nCoef - 1, nCoef - 1)
        ReDim beta(nCoef - 1)
        Dim dyda(nCoef - 1) As Double, chi As Double = 0
        Dim t(nCoef - 1) As Double
        For i As Integer = 0 To n - 1
            Array.Copy(a, t, nCoef)
            For j As Integer = 0 To nCoef - 1
                Dim h As Double = 0.000001 * Math.Max(Math.Abs(a(j)), 0.001)
                t(j) = a(j) + h
                Dim up As Double = model(x(i), t, nCoef)
                t(j) = a(j) - h
                dyda(j) = (up - model(x(i), t, nCoef)) / (2 * h)
                t(j) = a(j)
            Next
            Dim w As Double = If(sig(i) = 0, 1.0, 1 / (sig(i) * sig(i)))
            Dim dy As Double = y(i) - model(x(i), a, nCoef)
            chi += dy * dy * w
            For r As Integer = 0 To nCoef - 1
                beta(r) += dyda(r) * dy * w
                For c As Integer = 0 To nCoef - 1
                    alpha(r, c) += dyda(r) * dyda(c) * w
                Next
            Next
        Next
        Return chi
    End Function

    ' Solves a*x = b in place (b becomes x) by Gaussian elimination with partial pivoting; a pivot
    ' below 1E-12 of the largest entry counts as singular.
    Private Shared Function Solve(ByVal a(,) As Double, ByVal b() As Double, ByVal m As Integer, Optional ByVal raise As Boolean = True) As Boolean
        Dim scale As Double = 0
        For Each v As Double In a
            scale = Math.Max(scale, Math.Abs(v))
        Next
        For k As Integer = 0 To m - 1
            Dim p As Integer = k
            For r As Integer = k + 1 To m - 1
                If Math.Abs(a(r, k)) > Math.Abs(a(p, k)) Then p = r
            Next
            If Not Math.Abs(a(p, k)) > scale * 0.000000000001 Then
                If raise Then Throw New ArithmeticException("Singular matrix in least squares.")
                Return False
            End If
            For c As Integer = 0 To m - 1
                Dim s As Double = a(k, c) : a(k, c) = a(p, c) : a(p, c) = s
            Next
            Dim sb As Double = b(k) : b(k) = b(p) : b(p) = sb
            For r As Integer = k + 1 To m - 1
                Dim f As Double = a(r, k) / a(k, k)
                For c As Integer = k To m - 1
                    a(r, c) -= f * a(k, c)
                Next
                b(r) -= f * b(k)
            Next
        Next
        For k As Integer = m - 1 To 0 Step -1
            For c As Integer = k + 1 To m - 1
                b(k) -= a(k, c) * b(c)
            Next
            b(k) /= a(k, k)
        Next
        Return True
    End Function

    ' Replaces a with its inverse, column by column.
    Private Shared Sub Invert(ByVal a(,) As Double, ByVal m As Integer)
        Dim inv(m - 1, m - 1) As Double
        For c As Integer = 0 To m - 1
            Dim w(m - 1, m - 1) As Double, e(m - 1) As Double
            Array.Copy(a, w, a.Length)
            e(c) = 1
            Solve(w, e, m)
            For r As Integer = 0 To m - 1
                inv(r, c) = e(r)
            Next
        Next
        Array.Copy(inv, a, a.Length)
    End Sub

End Class
