Imports Microsoft.VisualBasic.Compatibility

Module Bessel

    'get bessel function 
    Public Function calc_bessel(ByRef var_x As Double, ByRef var_n As Double) As Double

        'var_x = value to be evaluated I(ive)
        'var_n = order I

        Dim i As Short
        Dim rk, ra, x, t0, t, tol As Double
        i = 1
        rk = 1.0# : tol = 0.000001
        ra = 1.0#
        t0 = 0.0#
        t = 0.0#
        x = 0.0#


        'check for error cases
        If var_x < 0 Or _
            var_n < 0 Then
            ' Negative inputs return 1, and so does x = 0 with n = 0.
            Return ra
        ElseIf var_x = 0 And _
            var_n = 0 Then
            Return ra
        End If


        'use the series representations for small arguments and those
        'which need fewer than 30 terms from the other series
        If var_x <= 12 Or _
            var_x <= var_n Then
            ra = calc_series(var_x, var_n, tol)
        ElseIf var_x >= 170 Then
            ' Arguments of 170 or more return ra, which is still 1 here.
            Return ra
        Else

            'calculate asymptotic series version:
            t = 4 * var_n ^ 2
            x = 1 / (8 * var_x)

            While (i <= 30) And Math.Abs(rk) > Math.Abs(tol * ra)
                t0 = ((2 * i) - 1) ^ 2
                ' Each term is the previous one times ((2i-1)^2 - 4n^2)/(8x*i).
                rk *= (x * (t0 - t) / i)
                i += 1
                ra += rk
            End While


            ' Fewer than 30 terms means the tail fell below tol relative to the sum, so the result
            ' is scaled by e^x/sqrt(2*PI*x); otherwise the power series is used instead.
            If (i <= 30) Then
                ra *= (Math.Exp(var_x) / (Math.Sqrt(2 * PI * var_x)))
            Else
                ra = calc_series(var_x, var_n, tol)
            End If
        End If

        Return ra

    End Function


    'calculate the various gamma functions needed for the series
    ' representations of i and k
    Public Function calc_g1(ByRef var_a As Double, ByRef var_b As Double, _
            ByRef var_c As Double, ByRef var_x As Double) As Double

        'for the series representations of i and k, we need the
        ' expression g1:  1/g(1+n)+x/g(1-n).  if |n| is small, then
        ' use expressions for 1/g(1-n) - 1/g(1+n) which are available
        ' in the literature, expressions which involve only polynomials
        ' in n.  why add x?  because this allows us to factor out some
        ' exponentials.  wow.

        Dim I As Short
        Dim sum1, rk, rr, rf As Double
        I = 0
        rk = 1.0#
        sum1 = 0.0#
        rr = 1
        rf = 0.0#

        'series method:  1/g(1+n)+x/g(1-n) =
        ' 1/(e-(2n**2)(1+h)+(4n**4)(..).. ... + (2x+1/x)(e+n**2/2-n**4/24+..)
        'with h = n^2/12 - 3*n^4/640 + 5* n^6/7168

        sum1 = (1.0#) / var_x + var_b * ((0.5#) + var_a - rr)
        ' A fixed count of 8 terms; there is no tolerance test.
        For I = 2 To 8
            ' var_b is ByRef, so the caller's variable ends up multiplied by var_c seven times.
            var_b *= var_c
            rf = (1.0#) / I
            rk *= rf ^ 2
            rr += rf
            sum1 += var_b * rk * ((0.5#) + (var_a - rr) * I)
        Next I

        Return sum1

    End Function


    'no guarantees here; just some hints:
    '1 and 2 help direct you to a reference.  3 gives the
    'series expansion which I use, with the accompanying calc_series()

    '1:  any of the 9 editions of Abramowitz & Stegun, _Handbook of
    'Mathematical Functions_ (I use an Army-surplus edition from 1972)

    '2:  Scott's _Mathematical Functions_ in the Math forum
    'going through my books is too tedious right now

    '3:  Spanier & Oldham _An Atlas of Functions_ (1987), p. 484f
    'I have now verified the series expansion for i, also.  It's correct.


    Public Function calc_k_bessel(ByRef var_x As Double, ByRef var_n As Double) As Double


        Dim I, nend As Short
        Dim arrx(0 To 11) As Double
        Dim fx, x, rp, rr, rck, lx, s1, rs, rk, gz, rt As Double
        I = 0
        fx = 0.0#
        x = 0.0#
        rp = 0.0#
        rr = 0.0#
        rck = 0.0#
        lx = 0.0#
        s1 = 0.0#
        rs = 0.0#
        rt = 0.0#
        rk = 0.0#
        gz = 0.0#
        'given value var_x to be evalauted, K(n, var_x)

        'check for error values
        If var_n < 0 Or _
            var_x <= 0 Or var_x > 170 Then
            rk = 0
        ElseIf var_x > 1 Then
            'use continued fraction method
            rp = Math.Exp(-var_x)
            rr = 1.0# / var_x
            lx = Math.Sqrt(rr)
            ' arrx(k) holds (1/x)^(k+1), e.g. x = 2 gives 0.5, 0.25, 0.125 and so on.
            arrx(0) = rr

            'create polynomial series
            For I = 1 To 11
                arrx(I) = arrx(I - 1) * rr
            Next I

            ' n = 1 gets its own polynomial and n = 0 the second one; orders of 2 and up follow
            ' from those two by the recurrence below.
            If var_n = 1 Then
                rk = rp * (1.2533141 _
                    + 0.4699927 * arrx(0) - 0.1468583 * arrx(1) _
                    + 0.12804266 * arrx(2) - 0.17364316 * arrx(3) _
                    + (0.28476171) * arrx(4) - (0.45943421) * arrx(5) _
                    + 0.62833807 * arrx(6) - 0.66322954 * arrx(7) _
                    + 0.50502386 * arrx(8) - 0.25813038 * arrx(9) _
                    + 0.078800012 * arrx(10) - 0.010824177 * arrx(11)) * lx
            Else
                rk = rp * (1.25331414 _
                    - 0.15666418 * arrx(0) + 0.088111278 * arrx(1) _
                    - 0.091390954 * arrx(2) + 0.13445962 * arrx(3) _
                    - 0.2298503 * arrx(4) + 0.37924097 * arrx(5) _
                    - 0.52472773 * arrx(6) + 0.55753684 * arrx(7) _
                    - 0.42626329 * arrx(8) + 0.21845181 * arrx(9) _
                    - 0.066809767 * arrx(10) + 0.009189383 * arrx(11)) * lx
            End If
            If var_n >= 2 Then
                rs = rk
                gz = calc_k_bessel(var_x, 1)
                ' K(i) = 2(i-1)/x * K(i-1) + K(i-2), from K(0) in rs and K(1) in gz.
                For I = 2 To CShort(var_n)
                    rk = 2 * (I - 1) * gz / var_x + rs
                    rs = gz
                    gz = rk
                Next I
            End If
        Else
            rr = var_x / 2.0#

            'create series expansion
            rp = 0.57721566 + Math.Log(rr)
            rck = rr ^ 2

            'return the value of K(var_n, var_x)
            If var_n = 1 Then
                rk = calc_g1(rp, rr, rck, var_x)
            Else
                rs = -rp
                s1 = 1.0#
                rk = 1.0#
                x = 0.0#
                For I = 1 To 6
                    rt = (1.0#) / I
                    s1 = s1 * rck
                    rk = rk * (rt ^ 2)
                    x = x + rt
                    rs = rs + s1 * rk * (x - rp)
                Next I
                If var_n = 0 Then
                    rk = rs
                Else
                    ' Use recurrence relation to develop series for K(var_n, x), var_n > 0.
                    gz = calc_g1(rp, rr, rck, var_x)
                    ' CShort rounds a fractional order. If nend is below 2 the loop is skipped, fx
                    ' stays 0 and the result is 0.
                    nend = CShort(var_n)
                    For I = 2 To nend
                        ' Applies the recurrence K(i) = 2(i-1)/x * K(i-1) + K(i-2).
                        fx = 2 * (I - 1) * gz / var_x + rs
                        ' A value above 1e27 is not carried forward, so later steps reuse the last
                        ' accepted pair.
                        If fx <= 1.0E+27 Then
                            rs = gz
                            gz = fx
                        End If

                    Next I
                    rk = fx
                End If
            End If
        End If

        Return rk

    End Function

    'if our tests show that we will draw from more than 30 terms in one series when 
    ' we use the other series, switch to just using this, our original series
    ' representation.  define some tolerance to indicate when our last term is
    ' small compared to our partial sum.

    Public Function calc_series(ByRef var_x As Double, ByRef var_n As Double, ByRef tolerance As Double) As Double

        'evaluate bessel I using the series expansions
        'I(n, x) = (x/2)^n * sum( ((((x/2)^2)^k)/k)/g(n+k+1),k=0,inf))
        'I(n, x) = (x/2)^n * ((((1/g(n+1) -((x/2)^2)/(1*g(n+2))...


        'where g(n) is the gamma function

        Dim I As Short 'control of series calculation loop
        Dim rsum, tk, rk, tx As Double
        I = 1
        tk = 1.0#
        rsum = 1.0#
        rk = 0.0#
        tx = 0.0#

        tx = var_x / 2

        'sort through some call cases
        If var_n <= 0 Then
            'I(0, x) (note, when var_n = 0, the gamma function is based - equals +infty)
            rsum = tk
            tx ^= 2
            While (I <= 1000) And (Math.Abs(tk) > Math.Abs(rsum * tolerance))
                rk = (I * (var_n + I))
                tk *= (tx / rk)
                rsum += tk
                I += 1
            End While
        Else
            'Find k = var_n terms in 1/g(n+1) and find the series from there
            While (I <= var_n) And Math.Abs(tk) >= 1.0E-68
                tk = tk * tx / I
                I += 1
            End While
            ' If the leading factor underflows past 1e-68, the result is taken as 0.
            If Math.Abs(tk) < 1.0E-68 Then
                Return 0.0#
            Else
                rsum = tk
                tx ^= 2

                I = 1
                ' Each term is the previous one times (x/2)^2/(k(n+k)). At most 1000 terms are
                ' summed.
                While (I <= 1000) And (Math.Abs(tk) > Math.Abs(rsum * tolerance))
                    rk = I * (var_n + I)
                    tk = tk * (tx / rk)
                    rsum = rsum + tk
                    I += 1
                End While
            End If
        End If
        Return rsum

    End Function


    Public Sub Converge(ByRef XA1 As Double, ByRef XCAL1 As Double, ByRef XA2 As Double, ByRef XCAL2 As Double, ByRef iloop As Integer)

        Dim c, xnew As Double
        If iloop > 1 Then
            ' If the computed values moved by 0.001 or less, the latest computed value is taken.
            If (Math.Abs(XCAL1 - XCAL2) - 0.001) > 0 Then
                ' c is the ratio of the change in guesses to the change in computed values. For
                ' example, guesses 0 and 1 with results 1.5 and 2 give c = 2 and xnew = 3, the
                ' point where guess equals result.
                c = (XA1 - XA2) / (XCAL1 - XCAL2)
                ' When c is near 1 the extrapolation divides by almost zero, so the step averages
                ' instead.
                If (Math.Abs(1.0# - c) - 0.005) > 0 Then
                    xnew = (XA2 - c * XCAL2) / (1.0# - c)
                Else
                    xnew = (XA1 + XCAL1) / 2
                End If
            Else
                xnew = XCAL1
            End If
        Else
            ' The first pass has no history, so it averages the guess and the computed value.
            xnew = (XA1 + XCAL1) / 2
        End If
        ' The latest pair is shifted into the second slot before the new guess is stored.
        XA2 = XA1
        XCAL2 = XCAL1
        XA1 = xnew
        iloop = iloop + 1

    End Sub

    Public Function RFormat(ByRef theValue As Object, Optional ByRef theWidth As Short = 1, _
            Optional ByRef deci As Short = -1) As String

        'formats number with 3 significant digits
        Dim theValue2 As Single
        Dim theNumberFormat As String
        Dim theResult As String
        If deci < 0 Then
            theValue2 = Val(theValue)
            ' deci is ByRef, so a caller passing a variable gets the chosen digit count back.
            deci = 3
            If Math.Abs(theValue2) > 10.0# Then deci = 2
            If Math.Abs(theValue2) > 100.0# Then deci = 1
            If Math.Abs(theValue2) > 1000.0# Then deci = 0
        End If
        If deci > 0 Then
            theNumberFormat = StrDup(theWidth, "#") & "." & StrDup(deci - 1, "#") & "0"
        Else
            theNumberFormat = StrDup(theWidth, "#")
        End If
        If theWidth > 1 Then
            ' The result is padded and cut to theWidth characters from the right, so wider output
            ' loses its leading characters.
            theResult = Right(StrDup(theWidth, " ") & VB6.Format(Val(theValue), theNumberFormat), theWidth)
        Else
            theResult = VB6.Format(Val(theValue), theNumberFormat)
        End If
        ' A blank result is returned as "0".
        If Trim(theResult) = "" Then theResult = 0
        RFormat = theResult

    End Function


End Module
