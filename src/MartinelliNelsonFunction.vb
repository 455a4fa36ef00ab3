Option Strict Off
Option Explicit On

Module MartinelliNelsonFunction

    ''' <summary>
    ''' Only indices 1 to 6 are filled; index 0 is never used.
    ''' </summary>
    Private MN_X(6) As Double
    ''' <summary>
    ''' Only indices 1 to 12 are filled; index 0 is never used.
    ''' </summary>
    Private MN_Y(12) As Double
    ''' <summary>
    ''' Indexed (row, column) = (MN_Y index, MN_X index), both starting at 1, to match the Z(j, i)
    ''' order used in X2D_LINT_VB.
    ''' </summary>
    Private MartinelliNelsonXY(12, 6) As Double

    Public Function MartinelliNelson(ByRef theX As Double, ByRef theY As Double) As Double

        ' MN_X(1) still holding its default of zero means the table has not been filled yet;
        ' MN_Initialize sets it to 1, so the fill runs only on the first call.
        If MN_X(1) = 0.0# Then Call MN_Initialize()

        ' Interpolate the table at the given point
        ' An out-of-range point comes back as -999 and is passed on unchanged, so callers must
        ' test for it before using the result.
        MartinelliNelson = X2D_LINT_VB(MN_X, MN_Y, MartinelliNelsonXY, _
                theX, theY)

    End Function

    Public Sub MN_Initialize()

        ' Martinelli and Nelson function XY
        ' Table 10-14, page 419 in Fourth Edition

        ' MN_X and MN_Y are the coordinates used to enter the table
        ' that is interpolated from. Each row of the table belongs to
        ' one MN_Y value and each column to one MN_X value.

        MN_X(1) = 1#
        ' MN_X runs downward from 1 to 0. The bracket search in X2D_LINT_VB accepts either
        ' direction, so the order may stay descending.
        MN_X(2) = 0.8
        MN_X(3) = 0.6
        MN_X(4) = 0.4
        MN_X(5) = 0.2
        MN_X(6) = 0#

        ' MN_Y also runs downward, from 5 to 0.06, and row n of the table belongs to MN_Y(n).
        MN_Y(1) = 5#
        MN_Y(2) = 3#
        MN_Y(3) = 2#
        MN_Y(4) = 1#
        MN_Y(5) = 0.8
        MN_Y(6) = 0.7
        MN_Y(7) = 0.5
        MN_Y(8) = 0.3
        MN_Y(9) = 0.2
        MN_Y(10) = 0.1
        MN_Y(11) = 0.08
        MN_Y(12) = 0.06

        ' First row
        Dim columnIndex As Short, rowIndex As Short
        rowIndex = 1
        columnIndex = 0
        columnIndex = columnIndex + 1
        ' Row 1 is MN_Y(1) = 5. Columns 1 to 6 follow MN_X(1) to MN_X(6), so values grow as MN_X
        ' falls.
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.08
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.15
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.22
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.29
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.36
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.43

        ' Second row
        rowIndex = 2
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.11
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.25
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.39
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.53
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.67
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.81

        ' Next Row
        rowIndex = 3
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.25
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.46
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.67
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.88
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.09
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.3

        ' Next Row
        rowIndex = 4
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 1.85
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.25
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.7
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.1
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.5
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.9

        ' Next Row
        rowIndex = 5
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.3
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.8
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.3
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.8
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 4.3
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 4.8

        ' Next Row
        rowIndex = 6
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 2.7
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.3
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 3.9
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 4.5
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 5.1
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 5.7

        ' Next Row
        rowIndex = 7
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 4
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 4.8
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 5.6
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 6.5
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 7.4
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 8.2

        ' Next Row
        rowIndex = 8
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 9
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 10.2
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 11.4
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 12.6
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 13.8
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 15

        ' Next Row
        rowIndex = 9
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 17
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 19
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 21
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 23
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 25
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 27

        ' Next Row
        rowIndex = 10
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 56
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 60
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 64
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 68
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 72
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 76

        ' Next Row
        rowIndex = 11
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 82
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 86
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 90
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 94
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 98
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 102

        ' Last Row
        rowIndex = 12
        columnIndex = 0
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 140
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 145
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 150
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 155
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 160
        columnIndex = columnIndex + 1
        MartinelliNelsonXY(rowIndex, columnIndex) = 165

    End Sub


    Public Function X2D_LINT_VB(ByRef X() As Double, _
                ByRef y() As Double, ByRef Z(,) As Double, _
                ByRef xpt As Double, ByRef ypt As Double) As Double

        ' Process
        '  Assumes the (x,y) GRID(Z) is already defined
        '  Input is
        '      x                  values for the grid of locations in X direction
        '      y                  values for the grid of locations in the Y direction
        '      Z                  grid of values at n-m locations
        '      xpt, ypt           the point to be used in the interpolation of the point
        '
        ' Displayed below is the order that the exterior data is derived from.

        ' **********
        ' i = column
        ' j = row    Style used in the code
        ' **********

        ' x1 y1 | Z(1,1)   x2 y1 | Z(1,2)
        ' *************************************************
        ' x1 y2 | Z(2,1)   x2 y2 | Z(2,2)

        Dim Zp2, Zp3, dpartx, dparty, Zp As Double
        Dim w1, w2, w3, w4 As Double
        Dim nx, ny As Short
        Dim i, j As Short

        ' -999 is the sentinel for a point outside the grid. It stays the result unless both range
        ' tests pass.
        X2D_LINT_VB = -999.0#

        '
        '   Setup interpolation
        '
        nx = UBound(X)
        ' The upper bound of each array, not its count of filled entries, sets the far edge used
        ' in the range tests.
        ny = UBound(y)

        ' Relative position of the point in the X range
        dpartx = (xpt - X(1)) / (X(nx) - X(1))

        ' dpartx is the point's position between the first and the far-edge entry, as a fraction.
        ' Testing it against 0 and 1 works whether the coordinates ascend or descend, because a
        ' negative span flips the sign of both parts.
        If ((dpartx < 0) Or (dpartx > 1)) Then
            X2D_LINT_VB = -999
        Else
            dparty = (ypt - y(1)) / (y(ny) - y(1))

            If ((dparty < 0) Or (dparty > 1)) Then
                X2D_LINT_VB = -999.0#
            Else
                '
                '   Get enclosing square
                '
                i = 1 : Zp2 = 1.0#
                j = 1 : Zp3 = 1.0#
                ' The product of the distances to two neighbouring grid values is zero or negative
                ' only when the point lies between them. The loop therefore stops at the first
                ' pair that encloses the point, in either sort order. A point exactly on a grid
                ' value stops at the first interval that ends there.
                While (Zp2 > 0)
                    i = i + 1
                    Zp2 = (xpt - X(i)) * (xpt - X(i - 1))
                End While
                While (Zp3 > 0)
                    j = j + 1
                    Zp3 = (ypt - y(j)) * (ypt - y(j - 1))
                End While
                '
                '   linear two d interpolation
                '
                Zp = xpt - X(i - 1)
                ' In descending arrays Zp and w1 are both negative, as are Zp2 and Zp3. Each
                ' weight is a product of two same-sign distances, so every weight is zero or
                ' positive and their sum is the cell area.
                w1 = X(i) - xpt
                Zp2 = ypt - y(j - 1)
                Zp3 = y(j) - ypt

                ' Process for PRISAREN Condenser Code for Martinelli Nelson Function
                ' The matrix is originally set up as Z(y, x)

                w2 = w1 * Zp3
                w3 = Zp * Zp3
                w4 = Zp * Zp2
                w1 = w1 * Zp2
                ' Z is indexed row first: Z(j, i) is y index j and x index i, the reverse of the
                ' (x, y) argument order.
                Zp = (Z(j - 1, i - 1) * w2 _
                + Z(j - 1, i) * w3 _
                + Z(j, i) * w4 _
                + Z(j, i - 1) * w1) _
                / (w1 + w2 + w3 + w4)
                X2D_LINT_VB = Zp

            End If ' If ((dparty < 0) Or (dparty > 1)) Then

        End If ' If ((dpartx < 0) Or (dpartx > 1)) Then


    End Function

End Module
