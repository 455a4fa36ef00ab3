' Sizes a desuperheater or reheat coil for a refrigerant and an airflow. It adds rows until the
' coil's capacity reaches the heat the refrigerant can give up, and on each row count it removes
' fins from 15 downward. Each trial takes a circuit count from ValidCircuitOptions that keeps tube
' vapor velocity under VMAXDS. It then builds the air-side and tube-side resistances and iterates
' NIST vapor properties until the mean refrigerant temperature settles. Results return through the
' ByRef arguments, and the return value carries warning or error codes.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module Reclaim
    ''' <summary>
    ''' Returns 0 on a normal finish unless a warning code is set after sizing, and cQNOREHEATCOIL
    ''' for crossflow or counterflow types, before any output is preset. A CondType matching no case
    ''' leaves bReheatCoil False and runs the desuperheater path. Rows, fpi, Ncirc, Ntsc and CFM are
    ''' overwritten as results.
    ''' </summary>
    Public Function DesuperReheat(ByRef CondType As Integer, ByRef TubeOD As Integer, ByRef finSur As String, ByRef fpi As Integer, ByRef Rows As Integer, ByRef FH As Double, ByRef FL As Double, ByRef Ncirc As Integer, ByRef bSameEnd As Boolean, ByRef IFF As Double, ByRef OFF As Double, _
                      ByRef Sr As Double, ByRef Sf As Double, ByRef Dot As Double, ByRef dit As Double, ByRef RBE As Double, ByRef Kt As Double, ByRef Yf As Double, ByRef Kf As Double, ByRef CFM As Double, ByRef Ta1 As Double, ByRef iRef As Integer, ByRef Trv40 As Double, ByRef Tcond As Double, ByRef ConnTube As String, ByRef LDB As Double, ByRef Qcoil As Double, _
                      ByRef APD As Double, ByRef DelPrcds As Double, ByRef Trq20 As Double, ByRef GLIDEi As Double, ByRef Ntsc As Integer, ByRef Qsub As Double, ByRef Ncsc As Double, ByRef DelPrsc As Double, ByRef Trq10 As Double, ByRef Wr As Double, ByRef RTLDS As Double, ByRef strcolConnHGList As Collection, ByRef dblcolConnHGFPM As Collection, ByRef dblcolConnHGDelT As Collection) As Integer


        'does desuperheat-reheat coil calculations

        Const cQNOREHEATCOIL As Integer = 4
        Const cSMALLRECO As Integer = 18200
        Const cRECOSMALLQ As Integer = 18210
        Const cRECOQMORTHANREHEAT As Integer = 18220

        Dim bReheatCoil As Boolean
        Select Case CondType
            Case Is = CC_CROSSFLOW
                DesuperReheat = cQNOREHEATCOIL
                Exit Function
            Case Is = CC_COUNTERFLOW
                DesuperReheat = cQNOREHEATCOIL
                Exit Function
            Case Is = CC_DESUPERHEATER
                bReheatCoil = False
            Case Is = CC_REHEAT
                bReheatCoil = True
        End Select

        Dim AreaIn As Double
        Dim AreaOut As Double
        Dim AreaPrime As Double
        Dim FinRatio As Double
        Dim AreaFin As Double
        Dim AreaRatio As Double
        Dim CpVap As Double
        Dim CapRatio As Double
        Dim dTair As Double
        Dim dTref As Double

        ' These stay -1 if the function leaves through the refrigerant check or the error handler
        ' before the final assignments.
        LDB = -1.0#
        Qcoil = -1.0#
        APD = -1.0#
        DelPrcds = -1.0#
        Trq20 = -1.0#
        GLIDEi = -1.0#
        Ntsc = -1
        Qsub = -1.0#
        Ncsc = -1.0#
        DelPrsc = -1.0#
        Trq10 = -1.0#
        RTLDS = -1.0#
        On Error GoTo ErrorHandler

        Dim Effect As Double
        Dim SurfEff As Double
        Dim EtaTotal As Double
        Dim Aetotal As Double
        Dim HtcAir As Double
        Dim Aefr As Double
        Dim HtcAirEff As Double
        Dim FaceRowArea As Double
        Dim FricFactor As Double
        Dim Href As Double
        Dim Gref As Double
        Dim HvapSat As Double
        Dim HvapIn As Double
        Dim indexNcirc As Integer
        Dim ITD As Double
        Dim ResRatio As Double
        Dim KVap As Double
        Dim CoilDepth As Double
        Dim CircLength As Double
        Dim CStmin As Double
        Dim rowsmin As Integer
        Dim visVap As Double
        Dim visVapConn As Double
        Dim FricExp As Double
        Dim NumTubes As Integer
        Dim tpfMax As Double
        Dim NTU As Double
        Dim PctDepth As Double
        Dim DPperFt As Double
        Dim effFin As Double
        Dim PS As Double
        Dim Pr As Double
        Dim Qdso As Double
        Dim iConv As Integer
        Dim Qmaxdso As Double
        Dim Radx As Double
        Dim Rfin As Double
        Dim Rtube As Double
        Dim Rm As Double
        Dim RairEff As Double
        Dim Re As Double
        Dim vapDenv1 As Double
        Dim denVap As Double
        Dim denVapConn As Double
        Dim Rxi As Double
        Dim iSameEnd As Integer = 0
        If (bSameEnd) Then
            iSameEnd = 1
        End If

        Dim RefSub As String
        Dim TrAvg As Double
        Dim TrOut As Double
        Dim Trvavg As Double
        Dim dConv1 As Double
        Dim Trv3xi As Double
        Dim dConv2 As Double
        Dim TrMin As Double
        Dim Uoxi As Double
        Dim FaceVel As Double
        Dim vel2 As Double
        Dim WrCirc As Double
        Select Case iRef
            Case Is = 22
                RefSub = "R22.FLD"
            Case Is = 134
                RefSub = "R134A.FLD"
            Case Is = 404
                RefSub = "R404A.mix"
            Case Is = 407
                RefSub = "R407C.mix"
            Case Is = 410
                RefSub = "R410A.mix"
            Case Is = 507
                RefSub = "R507A.mix"
            Case Is = 717
                RefSub = "AMMONIA.FLD"

            Case Else
                DesuperReheat = ERROR_ILLEGAL_REFRIGERANT
                Exit Function
        End Select
        ' The NIST location is set to the application directory before the fluid named by RefSub
        ' is set up, and that setup must precede every property call below.
        gsNistLoc = GetThePath()
        NISTSetupFluid(RefSub)
        ' FL / 12 below shows that FH and FL are in inches, so dividing by 144 gives the face area
        ' in square feet.
        Aetotal = FH * FL / 144.0#
        FaceVel = CFM / Aetotal
        PS = NISTVaporSatPressure(Tcond)
        TrAvg = 0.5 * (Trv40 + Tcond)
        vapDenv1 = NISTSuperheatedDensity(TrAvg, PS)

        ' CStmin is the circuit count at which each tube's vapor, at the mean-temperature density,
        ' moves at exactly VMAXDS. It is hourly flow over 3600, divided by density times the tube
        ' area PI * dit^2 / 4 in square inches over 144.
        CStmin = Wr * 4.0# * 144.0# / (3600 * VMAXDS * PI * dit ^ 2 * vapDenv1)

        Rows = 0
        fpi = 15
        Qdso = 0.0#
        Qmaxdso = 1.0#
        rowsmin = 1

        ' Qdso = 0 and Qmaxdso = 1 force the first pass. Each pass adds one row.
        Do While Qdso < Qmaxdso And fpi >= MAX_FPI_DSR And Rows < MAX_ROWS_DSR
            Rows = Rows + 1
            tpfMax = FH / Sf
            NumTubes = CInt(Rows * tpfMax)
            Ntsc = 0
            ' With Ntsc fixed at 0, Aefr equals Aetotal, so the CFM scaling below leaves CFM
            ' unchanged.
            Aefr = Aetotal * (NumTubes - Ntsc) / NumTubes
            Globals_Calcs.numCirOptions = ValidCircuitOptions(NumTubes, Globals_Calcs.NcircArray, iSameEnd)

            Ncirc = 0
            ' ValidCircuitOptions lists TotalTubes / divisor for rising divisors, so values fall
            ' and the last one above CStmin is the smallest fitting count. For example, 12 tubes
            ' on the same end give 6, 3, 2, 1, and with CStmin 1.5 the choice is Ncirc = 2.
            For indexNcirc = 1 To Globals_Calcs.numCirOptions
                If Globals_Calcs.NcircArray(indexNcirc) > CStmin Then
                    Ncirc = Globals_Calcs.NcircArray(indexNcirc)
                End If
            Next indexNcirc

            If Ncirc <> 0 Then
                CFM = CFM * Aefr / Aetotal
                fpi = 15
                Qdso = 1.0#
                Qmaxdso = 0.0#
                ' Qdso = 1 and Qmaxdso = 0 force entry. Because fpi is decremented first, the
                ' first density tried is 14.
                Do While fpi > MIN_FPI_DSR And Qdso > Qmaxdso
                    fpi = fpi - 1
                    ' Tubes per circuit times tube length in feet plus one RBE, less one RBE. For
                    ' example, 12 tubes, 3 circuits, FL 48 and RBE 0.2 give 4 * 4.2 - 0.2 = 16.6.
                    CircLength = (NumTubes - Ntsc) / Ncirc * (FL / 12.0# + RBE) - RBE
                    AreaFin = 2 * fpi * (Sr - PI * (Dot + 2.0# * Yf) ^ 2 / (4.0# * Sf))
                    AreaPrime = PI * (Dot + 2.0# * Yf) / Sf * (1.0# - fpi * Yf)
                    AreaOut = AreaFin + AreaPrime
                    FinRatio = AreaFin / AreaOut
                    AreaIn = PI * dit / Sf
                    AreaRatio = AreaOut / AreaIn
                    ' CalcHT returns a resistance, so its reciprocal is the film coefficient.
                    ' Calc_FinEff receives that resistance through Rxi and fills effFin and the
                    ' other trailing ByRef arguments.
                    HtcAir = 1.0# / FinCalcs.CalcHT(TubeOD, finSur, fpi, Rows, FaceVel)
                    PctDepth = 0.0#
                    CoilDepth = Rows * Sr * (1.0# + PctDepth / 100.0#)
                    Rxi = 1.0# / HtcAir
                    FaceRowArea = Aetotal * Rows
                    FinCalcs.Calc_FinEff(Dot, dit, FH, NumTubes, Yf, Rxi, Kf, AreaOut * FaceRowArea, AreaFin * FaceRowArea, Kt, CoilDepth, AreaPrime * FaceRowArea, AreaRatio, Radx, effFin, EtaTotal, Rfin, Rtube, Rm)
                    ' For example, FinRatio 0.9 and effFin 0.8 give SurfEff = 1 - 0.9 * 0.2 =
                    ' 0.82.
                    SurfEff = 1.0# - FinRatio * (1.0# - effFin)
                    HtcAirEff = SurfEff * HtcAir
                    RairEff = 1.0# / HtcAirEff
                    ' Rxi is reused here. Above, it was the air-side resistance passed to
                    ' Calc_FinEff. From here on it is the tube-wall term in Uoxi.
                    Rxi = AreaRatio * Dot / (24.0# * Kt) * Math.Log(Dot / dit)
                    WrCirc = Wr / Ncirc
                    Gref = 144.0# * WrCirc / (PI / 4 * dit ^ 2)
                    Trvavg = (Trv40 + Tcond) / 2.0#
                    Trv3xi = 1.0#
                    iConv = 1
                    ' Trv3xi starts at 1.0, so the loop runs at least once unless Trvavg lies
                    ' within 0.5% of 1.0. It ends when the two temperatures agree within plus or
                    ' minus 0.5%.
                    Do While Trv3xi / Trvavg < 0.995 Or Trv3xi / Trvavg > 1.005
                        denVap = NISTSuperheatedDensity(Trvavg, PS)
                        KVap = NISTSuperheatedConductivity(Trvavg, PS)
                        CpVap = NISTSuperheatedSpecificHeat(Trvavg, PS)
                        visVap = NISTSuperheatedViscosity(Trvavg, PS)
                        vel2 = 576 / (3600 * PI) / (denVap * dit ^ 2) * WrCirc
                        Re = 3600.0# * denVap * vel2 * dit / (12.0# * visVap)
                        FricExp = 0.25
                        ' Blasius smooth-tube friction, 0.3164 / Re^0.25, feeds a Darcy pressure
                        ' drop per foot.
                        FricFactor = 0.3164 / Re ^ FricExp
                        DPperFt = FricFactor / (dit / 12.0#) * (denVap * vel2 ^ 2) / (2 * GC * 144)
                        Pr = CpVap * visVap / KVap
                        ' Dittus-Boelter form, 0.023 Re^0.8 Pr^0.4 k / D, scaled by ZZZ.
                        Href = 0.023 * ZZZ * KVap / (dit / 12.0#) * Pr ^ 0.4 * Re ^ 0.8
                        If bReheatCoil Then
                            ' The limit is the drop from inlet superheat to saturated vapor at
                            ' Tcond. CapRatio uses that enthalpy drop per degree as an effective
                            ' specific heat.
                            HvapIn = NISTSuperheatedEnthalpy(Trv40, PS)
                            HvapSat = NISTVaporEnthalpy(Tcond)
                            Qmaxdso = Wr * (HvapIn - HvapSat)
                            CapRatio = 1.0935 * FaceVel * Aefr / (Wr * (HvapIn - HvapSat) / (Trv40 - Tcond))
                        Else
                            ' Solving (Tcond + 5) * (1 + ResRatio) = Ta1 + ResRatio * TrMin gives
                            ' the refrigerant temperature whose resistance-weighted blend with the
                            ' air equals Tcond + 5.
                            ResRatio = (RairEff + Rxi) / (AreaRatio / Href)
                            TrMin = ((Tcond + 5.0#) * (1.0# + ResRatio) - Ta1) / ResRatio
                            Qmaxdso = Wr * CpVap * (Trv40 - TrMin)
                            CapRatio = 1.0935 * FaceVel * Aefr / (Wr * CpVap)
                        End If
                        Uoxi = AreaOut / (RairEff + Rxi + OFF + AreaRatio * (1.0# / Href + IFF))
                        ITD = Trv40 - Ta1
                        NTU = Uoxi * Rows / (1.0935 * FaceVel)
                        ' For example, CapRatio 0.5 and NTU 1 give Effect = (1 - e^-0.316) / 0.5 =
                        ' 0.542. With ITD 100, that makes dTair 54.2 and dTref 27.1.
                        Effect = (1.0# - E ^ (-CapRatio * (1.0# - E ^ (-NTU)))) / CapRatio
                        dTair = Effect * ITD
                        ' 1.0935 equals the 4.5 x CPA used for LDB, and FaceVel x Aefr is the
                        ' airflow, so LDB works out to Ta1 + dTair.
                        Qdso = 1.0935 * FaceVel * Aefr * dTair
                        dTref = dTair * CapRatio
                        TrOut = Trv40 - dTref
                        ' In the reheat case both temperatures become TrOut, so their ratio is 1
                        ' and the loop ends after one pass. In the desuperheater case the target
                        ' is the inlet-outlet mean, and Converge revises Trvavg toward it.
                        If bReheatCoil Then
                            Trvavg = TrOut
                            Trv3xi = Trvavg
                        Else
                            Trv3xi = Trv40 - dTref / 2.0#
                            Call Bessel.Converge(Trvavg, Trv3xi, dConv1, dConv2, iConv)
                            Debug.Print("Converge:Trv3xi, Trvavg= " & VB6.Format(iConv, "####") & Bessel.RFormat(Trvavg, 8, 2) & Bessel.RFormat(Trv3xi, 8, 2) & Bessel.RFormat(Trvavg / Trv3xi, 8, 2))
                        End If
                    Loop
                    Debug.Print(VB6.TabLayout("DeSuperReheat - rows,fpi,ncirc,Qdso,Qmaxdso=" & Rows, fpi, Ncirc, Qdso, Qmaxdso))
                Loop
            Else
                Debug.Print(VB6.TabLayout("Could not find Circuting  - rows,fpi,ncirc =" & Rows, fpi, Ncirc))
                ' rowsmin advances only while circuiting fails at consecutive row counts from 1.
                If Rows = rowsmin Then
                    rowsmin = rowsmin + 1
                End If
            End If
        Loop

        ' The checks run in order, so cRECOSMALLQ replaces cSMALLRECO when both hold.
        If Not bReheatCoil Then
            If TrMin >= Trv40 Then
                DesuperReheat = cSMALLRECO
            End If
            If Qdso > Qmaxdso Then
                If Rows = rowsmin And fpi = MIN_FPI_DSR Then
                    DesuperReheat = cRECOSMALLQ
                End If
            End If
        Else
            If Qdso > Qmaxdso Then
                If Rows = rowsmin And fpi = MIN_FPI_DSR Then
                    DesuperReheat = cRECOQMORTHANREHEAT
                End If
            End If
        End If

        ' When a connection tube is named, hot-gas connection sizing fills the three collections
        ' using vapor properties at the inlet temperature Trv40.
        If ConnTube <> "" Then
            denVapConn = NISTSuperheatedDensity(Trv40, PS)
            visVapConn = NISTSuperheatedViscosity(Trv40, PS)
            Connection.ConnSize(strcolConnHGList, dblcolConnHGFPM, dblcolConnHGDelT, ConnTube, Wr, PHASE_VAPOR, Trv40, PS, denVapConn, visVapConn, MAX_CONN_HG_FPM, MAX_CONN_HG_DT, MIN_CONN_HG_FPM)
        End If

        Qcoil = Qdso
        ' DPperFt and CircLength come from the last pass of the loops.
        DelPrcds = DPperFt * CircLength
        APD = FinCalcs.CalcAPD(TubeOD, finSur, fpi, Rows, FaceVel)
        LDB = Ta1 + Qdso / (CFM * 4.5 * CPA)
        RTLDS = TrOut
        Exit Function

ErrorHandler:
        Debug.Print(VB6.TabLayout("Error in DeSuperReheat()", Err.Number & Err.Description))
        ' The error number is offset by ERROR_VB_ERROR, and outputs not yet assigned stay -1.
        DesuperReheat = ERROR_VB_ERROR + Err.Number
    End Function


End Module
