Imports Microsoft.VisualBasic.Compatibility

Module Connection

    ''' <summary>
    ''' The three arrays are parallel. Index i of dTypeK and dTypeL is the inside diameter for
    ''' strOD(i), and the sizes run from largest to smallest.
    ''' </summary>
    Private strOD() As String = {"2-5/8", "2-1/8", "1-5/8", "1-3/8", "1-1/8", "7/8", "3/4", "5/8", "1/2", "3/8"}
    Private dTypeK() As Double = {2.435, 1.959, 1.481, 1.245, 0.995, 0.745, 0.652, 0.527, 0.402, 0.305}
    Private dTypeL() As Double = {2.465, 1.985, 1.505, 1.265, 1.025, 0.785, 0.666, 0.545, 0.43, 0.315}

    ' Sizes the Condensing Fluid Connections and returns all options that do not exceed Maximum Velocities
    Public Function ConnSize(ByRef colConnList As Collection, ByRef colConnListFPM As Collection, ByRef colConnListDelT As Collection, ByVal strTubeType As String, ByVal dblW As Double, _
    ByVal intPhase As Integer, ByVal dblT As Double, ByVal dblP As Double, ByVal dblRho As Double, ByVal dblMu As Double, ByVal dblMaxFPM As Double, Optional ByVal dblMaxDelT As Double = 9999, Optional ByVal dblMinFPM As Double = 0) As Boolean

        'Purpose:
        'To determine the legal sizes to return to the calling object

        Dim intI As Integer
        Dim intIndicator As Integer
        Dim strItemOD As String
        Dim strKey As String
        Dim RUNITS() As String
        Dim VRUNIT() As Double
        Dim dTRUNIT() As Double
        Dim dblTsat As Double
        Dim dblTin As Double
        Dim dblSize As Double
        Dim dblDeltaP As Double
        Dim dblFPM As Double

        ' There are eleven slots. Slot 0 is the selected size, and slots 1 to 10 hold the up to
        ' ten sizes that pass the velocity check.
        ReDim RUNITS(10)
        ReDim VRUNIT(10)
        ReDim dTRUNIT(10)

        'Assume that calling object will notice ConnSize = False as the no valid size indicator
        ConnSize = False

        Try

            'Saturation temperature at the connection inlet pressure
            If intPhase = 2 Then
                ' process the Vapor side, inlet
                dblTsat = NistRefrigerants.NISTVaporSatTemperature(dblP)
            Else
                ' process the Condensing Liquid side, inlet
                dblTsat = NistRefrigerants.NISTLiquidSatTemperature(dblP)
            End If
            intI = 0
            intIndicator = 0

            Do

                RUNITS(intIndicator) = ""
                intIndicator = intIndicator + 1
            Loop Until intIndicator > 10

            ' Listing starts at 1 because slot 0 is reserved for the selected size.
            intIndicator = 1
            'Find the smallest tube type that would satisfy all constraints

            For Each strItemOD In strOD
                ' Any value other than "K" selects Type L.
                If strTubeType = "K" Then
                    dblSize = dTypeK(intI)
                Else
                    dblSize = dTypeL(intI)
                End If

                'Calc fpm first to be sure velocity satisfied before delP calc
                dblFPM = FPM(dblSize, dblW, dblRho)
                dblDeltaP = DeltaP(dblSize, dblW, dblRho, dblMu)

                'Be sure delP will not cause pressure to go below 0.
                If dblP - dblDeltaP > 0 Then

                    If intPhase = 2 Then
                        ' process the Vapor side, outlet
                        dblTin = NistRefrigerants.NISTVaporSatTemperature(dblP - dblDeltaP)
                    Else
                        ' process the Condensing Liquid side, outlet
                        dblTin = NistRefrigerants.NISTLiquidSatTemperature(dblP - dblDeltaP)
                    End If

                    ' Saturation temperature drop across the connection
                    dblTin = dblTsat - dblTin

                    'First check FPM then check DelT since velocities are
                    'considered first in this algorithm
                    If dblFPM > dblMinFPM And dblFPM < dblMaxFPM Then
                        ' Comparisons are strict, so a size exactly at dblMinFPM, dblMaxFPM or
                        ' dblMaxDelT fails. Because sizes run largest to smallest, slot 0 ends up
                        ' holding the smallest size that passes.
                        If dblTin < dblMaxDelT Then
                            RUNITS(0) = strOD(intI)
                            VRUNIT(0) = dblFPM
                            dTRUNIT(0) = dblTin
                            ConnSize = True
                        End If
                        ' Every size inside the velocity window is listed here, even when its
                        ' temperature drop exceeds dblMaxDelT. Only slot 0 and the return value
                        ' require both limits.
                        RUNITS(intIndicator) = strOD(intI)
                        VRUNIT(intIndicator) = dblFPM
                        dTRUNIT(intIndicator) = dblTin
                        intIndicator = intIndicator + 1
                    End If

                End If

                intI = intI + 1
            Next
            colConnList.Clear()
            colConnListFPM.Clear()
            colConnListDelT.Clear()
            If ConnSize Then
                For intI = 0 To intIndicator - 1
                    ' Str puts a leading space before non-negative numbers, hence Trim. Keys run
                    ' from "0" to the last filled index.
                    strKey = Trim(Str(intI))
                    colConnList.Add(RUNITS(intI), strKey)
                    colConnListFPM.Add(VRUNIT(intI), strKey)
                    colConnListDelT.Add(dTRUNIT(intI), strKey)
                Next
            Else
                ' With no valid size, each list holds one "None" or zero entry under key "0".
                strKey = "0"
                colConnList.Add("None", strKey)
                colConnListFPM.Add(0.0, strKey)
                colConnListDelT.Add(0.0, strKey)
            End If

        Catch ex As Exception
            ' The error is printed, and the function returns False with each list as for no
            ' valid size.
            Debug.Print(VB6.TabLayout("Error in ConnSize()", Err.Number & Err.Description))
            ConnSize = False
            colConnList.Clear()
            colConnListFPM.Clear()
            colConnListDelT.Clear()
            colConnList.Add("None", "0")
            colConnListFPM.Add(0.0, "0")
            colConnListDelT.Add(0.0, "0")
        End Try

    End Function

    ' Calculates DelP of a Tube Selection
    Private Function DeltaP(ByVal d As Double, ByVal W As Double, ByVal rho As Double, ByVal mu As Double) As Double
        Const L_PIPE As Double = 50
        ' For the fixed 50 length, the drop scales as W^1.75 and as d^-4.75, so halving d
        ' multiplies it by about 27.
        DeltaP = 5.3764 * (10 ^ -7) * L_PIPE * (W ^ 1.75) / (rho * (mu ^ -0.25) * d ^ 4.75)
    End Function

    ' Calculates FPM of a Tube Selection
    Private Function FPM(ByVal d As Double, ByVal W As Double, ByVal rho As Double) As Double
        ' Velocity scales as 1/d^2, so halving d quadruples it.
        FPM = 9.6 * W / (PI * rho * (d ^ 2))
    End Function

End Module
