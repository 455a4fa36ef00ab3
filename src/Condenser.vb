' Rates a finned-tube condenser coil and returns its capacity, refrigerant flow, temperatures,
' pressure drops and connection sizes through the ByRef parameters, with 0 or an error code as the
' result. RateCondenser first checks coil type, rows, refrigerant and circuiting, then loads NIST
' properties for the chosen fluid. It repeatedly guesses a total capacity Qd, splits the coil into
' a desuperheating zone and a condensing zone, rates each zone by effectiveness-NTU, and stops
' when the two zones together (Qcds) agree with Qd within 0.5%. It then checks the leaving liquid
' temperature, optionally rates a subcooler by trying circuit counts until its pressure drop is
' within limit, and finally computes air pressure drop, leaving air temperature and connection
' lists. Globals_Calcs.numCirOptions and NcircArray are rewritten here, first for the condenser
' circuiting check and then for the subcooler options.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module Condenser
    '
    'Description: The function RateCondenser() in this module makes calculations for
    '             a Condenser coil subject to the passed variables.
    '
    '             The condenser is split into separate sections based on the phase change
    '             of the refrigerant.
    '
    '--------------------------------Public Symbolic Constants---------------------
    Public Const COUNTERFLOW As Short = 1   'Condenser types
    ''' <summary>
    ''' CondType must equal one of these two values; any other value returns ERROR_ILLEGAL_COILTYPE
    ''' before any property work is done.
    ''' </summary>
    Public Const CROSSFLOW As Short = 0

    ''' <summary>
    ''' Passed to Connection.ConnSize so that the hot gas line is sized as vapor and the liquid and
    ''' subcooler lines are sized as liquid.
    ''' </summary>
    Public Const PHASE_VAPOR As Integer = 2 'Refrigerant phase
    Public Const PHASE_LIQUID As Integer = 1

    '--------------------------------Public Function and Subroutine----------------------------------------------------------------------

    '--------------------------------------------------------------------------------------
    'Name: RateCondenser()
    'Type: Function
    'Action: Runs the condenser model using Nist refrigerant properties
    '        Returns 0 or an error code
    '--------------------------------------------------------------------------------------
    Public Function RateCondenser(ByRef CondType As Integer, ByRef TubeOD As Integer, ByRef finSur As String, ByRef fpi As Integer, ByRef Rows As Integer, ByRef FH As Double, ByRef FL As Double, ByRef Ncirc As Integer, ByRef NTubes As Integer, ByVal DropT As Integer, ByRef bSameEnd As Boolean, ByRef IFF As Double, ByRef OFF As Double, ByRef Sr As Double, ByRef Sf As Double, ByRef Dot As Double, ByRef dit As Double, ByRef RBE As Double, ByRef Kt As Double, ByRef Yf As Double, ByRef Kf As Double, ByRef CFM As Double, ByRef Ta1 As Double, ByRef iRef As Integer, ByRef Trv40 As Double, ByRef Tcond As Double, ByRef scNCirc As Integer, ByRef scTubes As Integer, ByRef ConnTube As String, ByRef LDB As Double, ByRef Qcoil As Double, ByRef APD As Double, ByRef DelPrcds As Double, ByRef Qcds As Double, ByRef Trq20 As Double, ByRef Prq20 As Double, ByRef GLIDEi As Double, ByRef Ntsc As Integer, ByRef Qsub As Double, ByRef Ncsc As Double, ByRef DelPrsc As Double, ByRef Trq10 As Double, ByRef Prq10 As Double, ByRef DelPrCoil As Double, ByRef Wr As Double, ByRef strcolConnHGList As Collection, ByRef strcolConnLLList As Collection, ByRef strcolConnDLList As Collection, ByRef dblcolConnHGFPM As Collection, ByRef dblcolConnLLFPM As Collection, ByRef dblcolConnDLFPM As Collection, ByRef dblcolConnHGDelT As Collection, ByRef dblcolConnLLDelT As Collection, ByRef dblcolConnDLDelT As Collection) As Integer

        'CondType        = 1 Counterflow Condenser.
        'CondType        = 0 Cross Flow Condenser.

        'APD             - Return, pressure drop across condenser coil, inches of H20
        'CFM             - Condenser airflow, CFM
        'Dot             - Condenser tube outside diameter, inches
        'DelPrCoil       - Sum of circuit and subcooler pressure drop, psia.
        'DelPrcds        - Condenser circuit pressure drop, psia
        'DelPrsc         - Subcooler circuit pressure drop, psia
        'Dit             - Condenser tube inside diameter, inches
        'FH              - Coil height, inches
        'FL              - Coil length, inches
        'Fpi             - Fin density, fins per inch
        'Ncirc           - Ckt selection, parallel circuits
        'Ncsc            - Parallel circuits in subcooler, value passed to calling procedure
        'Ntubes          - Ckt selection, tubes per ckt
        'Ntsc            - Number of tubes in the subcooler
        'Qcds            - Condenser capacity, BTUH
        'Qcoil           - Coil capacity (total condenser circuit and subcooler), BTUH
        'Qsub            - Subcooler capacity, BTUH
        'Rows            - Number of tube rows
        'strcolConnDLList - str Collection DL line connection distributor Description list.
        'strcolConnHGList - str Collection HGL line connection distributor Description list.
        'strcolConnLLList - str Collection LL line connection distributor Description list.
        'ConnTube        - Connection tube type string.
        'Tcond           - Condensing Temperature, F
        'Trq10           - Refrigerant temperature at end of subcooler section, F
        'Trq20           - Refrigerant temperature at end of condenser section, F
        'Trv40           - Inlet vapor temperature, F
        'Wr              - Refrigerant mass flow, lb/hr

        Dim DX As Integer, iSameEnd As Integer, iCK As Integer, iLoop As Integer, iConv As Integer
        Dim ITOT As Integer, ITOTcds As Integer, iOpt As Integer, MinScCirc As Integer
        ' bSpecifyTubes (NTubes nonzero) selects explicit circuiting over the valid-options
        ' lookup; bScSpecTubes (scTubes positive) turns on the subcooler section.
        Dim bSpecifyTubes As Boolean, bScSpecTubes As Boolean
        Dim GASMIX As String, strCR As String, strMsg As String, strKey As String

        'Refrigerant properties
        Dim Psat As Double, Tbub As Double, EnthLiq As Double, CpLiq As Double, MuLiq As Double
        Dim RhoLiq As Double, KLiq As Double
        Dim Tdew As Double, CpVap As Double, MuVap As Double, RhoVap As Double, KVap As Double, EnthVap As Double
        Dim Tsup As Double, RhoSup As Double, KSup As Double, CpSup As Double, MuSup As Double
        Dim EnthIn As Double, RhoIn As Double, MuIn As Double

        'Coil geometry
        Dim A7 As Double, VDOT5 As Double, TU10 As Double, PHCVS As Double, x14 As Double
        Dim A4T As Double, A4 As Double, VDOT3 As Double, LCirc As Double
        Dim DELR1 As Double, RELV2 As Double, DELR12 As Double, DELR0 As Double, DELR2 As Double
        Dim CPRB1 As Double, VDELA As Double, SUP As Double, A14 As Double, C7 As Double, VTOT As Double
        Dim A5 As Double, F15 As Double, Eff3Outdoor As Double, Rfin As Double, PSI12 As Double, PSI13 As Double
        Dim EEFCNDO As Double, PHI1 As Double, HOEFF As Double, D30 As Double
        Dim UOA1 As Double, NTU1 As Double, EFF1 As Double, Qd As Double, QdOld As Double, QcdsOld As Double

        'Superheat zone
        Dim WR3 As Double, WR2 As Double, GTube As Double, VelSup As Double, Re2 As Double, GAMMA As Double
        Dim fSup As Double, DPDLSup As Double, VelLiq As Double, ReLiq As Double, fLiq As Double, DPDLLiq As Double
        Dim PrSup As Double, hSup As Double, PrLiq As Double, hLiq As Double, UOASup As Double, QSup As Double
        Dim ASup As Double, ASupTry As Double, ASupOld As Double, ASupCalc As Double, ASupCalcOld As Double
        Dim DTIn As Double, CRSup As Double, NTUSup As Double, EffSup As Double, DTAirSup As Double, QSupCalc As Double
        Dim LSup As Double, RowsCond As Double, LDBEst As Double, TAirSupIn As Double, RowsSup As Double
        Dim DPSup As Double, PSupOut As Double, TDewOut As Double

        'Condensing zone
        Dim SumHTP As Double, XLiqFrac As Double, XQual As Double
        Dim XArr(30) As Double, GEqArr(30) As Double, HTPArr(30) As Double
        Dim VelVap As Double, ReVap As Double, PrVap As Double, hVap As Double, hCond As Double
        Dim UOACond As Double, NTUCond As Double, Pcrit As Double, PRed As Double, SumPhi As Double
        Dim XttArr(30) As Double, PhiArr(30) As Double, Phi2Arr(30) As Double
        Dim LCond As Double, fVap As Double, DPDLVap As Double, DPCond As Double, PCondOut As Double
        Dim TAirCondOut As Double, CRCond As Double, EffCond As Double, QCond As Double, DTCond As Double
        Dim DPMax As Double

        'Subcooler zone
        Dim CpLiq20 As Double, MuLiq20 As Double, RhoLiq20 As Double, KLiq20 As Double
        Dim WrSc As Double, PrLiq20 As Double, VelSc As Double, ReSc As Double, hSc As Double
        Dim UOASc As Double, NTUSc As Double, CRSc As Double, EffSc As Double, DTSc As Double, TScAvg As Double
        Dim CpSc As Double, MuSc As Double, RhoSc As Double, KSc As Double, PrSc As Double
        Dim VelSc2 As Double, ReSc2 As Double, hSc2 As Double, UOASc2 As Double, NTUSc2 As Double
        Dim CRSc2 As Double, EffSc2 As Double, LSc As Double, fSc As Double

        'Connections
        Dim RhoConn As Double, MuConn As Double

        '----------Initialization----------
        DX = 0
        ' LDB = -1 means it is not computed
        LDB = -1
        ' The outputs are preset to -1 so that any early Exit Function leaves them recognisable as
        ' not computed.
        Qcoil = -1
        APD = -1
        DelPrcds = -1
        Trq20 = -1
        GLIDEi = -1
        Ntsc = -1
        Qsub = -1
        Ncsc = -1
        DelPrsc = -1
        Trq10 = -1
        Wr = -1

        ' From here on, a runtime error jumps to ErrorHandler, which returns ERROR_VB_ERROR plus
        ' the error number.
        On Error GoTo ErrorHandler
        iSameEnd = 0
        ' Selection.ValidCircuitOptions takes the same-end flag as an integer, 1 or 0.
        If bSameEnd Then iSameEnd = 1

        'Select Case Counterflow or Crossflow code
        If CondType = CROSSFLOW Then
            ' Number of rows is only allowed between 1 and 3
            If Rows > 3 Then
                ' For crossflow, any Rows of 4 or more is rejected.
                RateCondenser = ERROR_ILLEGAL_COILTYPE_ROWS
                Exit Function           'Can't handle this request
            End If
        ElseIf CondType = COUNTERFLOW Then
            ' Counterflow needs at least 3 rows, because its zones are split by depth in rows
            ' further down.
            If Rows < 3 Then
                RateCondenser = ERROR_ILLEGAL_COILTYPE_ROWS
                Exit Function
            End If
        Else
            RateCondenser = ERROR_ILLEGAL_COILTYPE    'A coil type other than Cross/CounterFlow was requested
            Exit Function
        End If

        'Select Case refrigerant code, set revelant inputs.
        Select Case iRef
            ' iRef is the numeric refrigerant designation; each one maps to the fluid or mixture
            ' file passed to NISTSetupFluid, and an unknown number returns
            ' ERROR_ILLEGAL_REFRIGERANT.
            Case 22
                GASMIX = "R22.FLD"
            Case 134
                GASMIX = "R134A.FLD"
            Case 404
                GASMIX = "R404A.mix"
            Case 407
                GASMIX = "R407C.mix"
            Case 410
                GASMIX = "R410A.mix"
            Case 507
                GASMIX = "R507A.mix"
            Case 717
                GASMIX = "AMMONIA.FLD"
            Case Else
                RateCondenser = ERROR_ILLEGAL_REFRIGERANT    'A Non-valid refrigerant was passed.
                Exit Function
        End Select

        '----------------------Setup Constants For Nist Refrigerants-----------------------
        NistRefrigerants.gsNistLoc = GlobalTemp.GetThePath()
        NistRefrigerants.NISTSetupFluid(GASMIX)

        'NTubes, the number of tubes per circuit, decides which circuiting
        'routine to use.  The value defaults to 0 when unspecified.
        bSpecifyTubes = False
        If NTubes <> 0 Then bSpecifyTubes = True

        bScSpecTubes = False

        ' A positive scTubes with no circuit count assumes one subcooler circuit; because scNCirc
        ' is ByRef, the caller sees the 1 as well.
        If scTubes > 0 Then
            If scNCirc = 0 Then
                ' If scNCirc hasn't been set yet, just set it to 1
                ' as we know scTubes doesn't equal 0
                scNCirc = 1
            End If
            bScSpecTubes = True

        End If

        'When Nci is one, this is appropriate for the single subcooler circuit
        Ncsc = 1

        'Liquid Phase data at saturated conditions
        Psat = NistRefrigerants.NISTVaporSatPressure(Tcond)
        Tbub = NistRefrigerants.NISTLiquidSatTemperature(Psat)
        EnthLiq = NistRefrigerants.NISTLiquidEnthalpy(Tbub)
        CpLiq = NistRefrigerants.NISTLiquidSpecificHeat(Tbub)
        MuLiq = NistRefrigerants.NISTLiquidViscosity(Tbub)
        RhoLiq = NistRefrigerants.NISTLiquidDensity(Tbub)
        KLiq = NistRefrigerants.NISTLiquidConductivity(Tbub)

        'Vapor Phase data
        Tdew = Tcond
        CpVap = NistRefrigerants.NISTVaporSpecificHeat(Tdew)
        MuVap = NistRefrigerants.NISTVaporViscosity(Tdew)
        RhoVap = NistRefrigerants.NISTVaporDensity(Tdew)
        KVap = NistRefrigerants.NISTVaporConductivity(Tdew)
        EnthVap = NistRefrigerants.NISTVaporEnthalpy(Tdew)
        ' The superheated-zone properties use the mean of the inlet and dew temperatures; for
        ' example, Trv40 = 180 and Tdew = 120 give Tsup = 150.
        Tsup = (Trv40 + Tdew) / 2.0
        RhoSup = NistRefrigerants.NISTSuperheatedDensity(Tsup, Psat)
        KSup = NistRefrigerants.NISTSuperheatedConductivity(Tsup, Psat)
        CpSup = NistRefrigerants.NISTSuperheatedSpecificHeat(Tsup, Psat)
        MuSup = NistRefrigerants.NISTSuperheatedViscosity(Tsup, Psat)
        ' EnthIn minus EnthLiq is the total enthalpy removed per pound, which later turns the
        ' capacity guess into mass flow.
        EnthIn = NistRefrigerants.NISTSuperheatedEnthalpy(Trv40, Psat)

        RhoIn = NistRefrigerants.NISTSuperheatedDensity(Trv40, Psat)
        MuIn = NistRefrigerants.NISTSuperheatedViscosity(Trv40, Psat)

        '--------------------------------------------------------------------
        'Determine circuiting available for coil selected.
        A7 = FH * FL / 144.0
        VDOT5 = CFM / A7
        ' TU10 is a fixed inside coefficient, used only for the first capacity estimate UOA1.
        TU10 = 350
        ' PHCVS is the reciprocal of the air-side coefficient from FinCalcs.CalcHT.
        PHCVS = 1 / FinCalcs.CalcHT(TubeOD, finSur, fpi, Rows, VDOT5)
        ' ITOT is the total tubes per coil
        x14 = FH / Sf
        ITOT = CInt(Rows * x14)
        If bScSpecTubes Then
            'Calculate number of tubes per subcooler circuit
            Ntsc = scNCirc * scTubes
            A4T = Ntsc * Sf / Rows
        Else
            Ntsc = 0
            Qsub = 0
            Ncsc = 0
            DelPrsc = 0
            Trq10 = 0
            A4T = 0
        End If

        ' The condensing section gets the remaining tubes, and A4 is its face area with the
        ' subcooler strip removed.
        ITOTcds = ITOT - Ntsc
        A4 = A7 - A4T * FL / 144.0
        ' DX starts as a circuiting error and is cleared only when the requested circuiting is
        ' found valid.
        DX = ERROR_ILLEGAL_CIRCUITING
        If bSpecifyTubes = False Then

            'Use Selection Module variables to determine the number
            'of available circuiting options with the coil.
            Globals_Calcs.numCirOptions = Selection.ValidCircuitOptions(ITOTcds, Globals_Calcs.NcircArray, iSameEnd)
            For iCK = 1 To Globals_Calcs.numCirOptions
                If Ncirc = Globals_Calcs.NcircArray(iCK) Then
                    DX = 0
                End If
            Next

        Else 'Bypass NcircArray logic and Use selected circuit value.

            ' With explicit tubes, circuits times tubes plus subcooler tubes must fit in ITOT, and
            ' DropT may not exceed 5% of ITOT; with ITOT = 72 the limit is 3.6, so at most 3
            ' dropped tubes are allowed.
            If Ncirc * NTubes + Ntsc > ITOT Then
                RateCondenser = DX
                Exit Function
            End If
            If DropT > ITOT * 0.05 Then
                RateCondenser = DX
                Exit Function
            End If
            DX = 0

        End If

        'If this fault condition is detected here, exit, no data is saved.
        If DX <> 0 Then
            RateCondenser = DX
            Exit Function
        End If

        ' VDOT3 is the airflow through the condensing face only, CFM scaled by A4/A7.
        VDOT3 = CFM * A4 / A7
        ' Circuit length in feet is tubes per circuit times (straight length plus one return
        ' bend), minus the bend the last tube lacks; 66 tubes over 6 circuits with FL = 48 and RBE
        ' = 0.5 gives 11 × 4.5 − 0.5 = 49 ft.
        LCirc = (ITOT - Ntsc) / Ncirc * (FL / 12.0 + RBE) - RBE

        ' DELR1 is the fin surface, RELV2 the bare tube surface outside the fin collars, DELR12
        ' their sum, DELR0 the fin share of it, DELR2 the inside tube surface, and CPRB1 the ratio
        ' of outside to inside surface; these are later multiplied by VTOT.
        DELR1 = 2 * fpi * (Sr - PI * (Dot + 2.0 * Yf) ^ 2 / (4.0 * Sf))
        RELV2 = PI * (Dot + 2.0 * Yf) / Sf * (1 - fpi * Yf)
        DELR12 = DELR1 + RELV2
        DELR0 = DELR1 / DELR12
        DELR2 = PI * dit / Sf
        CPRB1 = DELR12 / DELR2
        ' VDELA corrects the face velocity for the difference between fin thickness Yf and YFBASE
        ' before it is passed to the air pressure drop calculation.
        VDELA = VDOT5 * (DELR1 * (1 - fpi * YFBASE) / (1 - fpi * Yf) + RELV2 * (Sf - (Dot + 2 * YFBASE)) / (Sf - (Dot + 2.0 * Yf))) / DELR12

        ' SUP is 0, so A14 is simply Rows times Sr.
        SUP = 0
        A14 = Rows * Sr * (1 + SUP / 100)

        '------------------------------------------------------------------------------------
        C7 = 1 / PHCVS
        VTOT = A7 * Rows
        Call FinCalcs.Calc_FinEff(Dot, dit, FH, ITOT, Yf, C7, Kf, DELR12 * VTOT, DELR1 * VTOT, Kt, A14, RELV2 * VTOT, CPRB1, A5, F15, Eff3Outdoor, Rfin, PSI12, PSI13)

        ' PHI1 is the overall surface effectiveness, 1 minus the fin fraction times (1 − fin
        ' efficiency); HOEFF is the effective air coefficient and D30 is its reciprocal.
        EEFCNDO = F15
        PHI1 = 1 - DELR0 * (1 - EEFCNDO)
        HOEFF = PHI1 * PHCVS
        D30 = 1 / HOEFF
        'Tube wall resistance
        C7 = CPRB1 * Dot / (24.0 * Kt) * Math.Log(Dot / dit)
        ' The first conductance uses the fixed TU10 inside coefficient and leaves out wall
        ' resistance, since it serves only to seed the iteration.
        UOA1 = DELR12 / (1 / HOEFF + OFF + CPRB1 * (1 / TU10 + IFF))
        ' 4.5 * CPA = 1.0935 is the air capacity factor per CFM used throughout; the crossflow
        ' formulas write it as 1.0935.
        NTU1 = UOA1 * Rows / (4.5 * VDOT5 * CPA)
        ' EFF1 uses the form for refrigerant held at one temperature, and Qd is then air capacity
        ' times effectiveness times the condensing-to-entering-air difference.
        EFF1 = 1 - E ^ (-NTU1)
        'Initial capacity estimate
        Qd = 4.5 * VDOT3 * CPA * EFF1 * (Tcond - Ta1)
        ' Qcds = 1 pushes the ratio Qcds/Qd far outside 0.995 to 1.005, so the loop runs at least
        ' once.
        Qcds = 1
        iConv = 1
        Do While Qcds / Qd < 0.995 Or Qcds / Qd > 1.005
            ' Mass flow comes from the current capacity guess: WR3 is the total flow and WR2 the
            ' flow per circuit.
            WR3 = Qd / (EnthIn - EnthLiq)
            WR2 = WR3 / Ncirc
            ' GTube is mass flux per square foot of tube bore, with dit in inches.
            GTube = 144.0 * WR2 / (PI / 4 * dit ^ 2)
            ' 576 / (3600 * PI) = 144 / (3600 * PI / 4) gives velocity in ft/s from lb/hr, density
            ' and dit in inches.
            VelSup = 576 / (3600 * PI) / (RhoSup * dit ^ 2) * WR2
            ' Reynolds number uses the velocity in ft/s times 3600 and dit/12 in feet; fSup is the
            ' Blasius friction factor 0.3164·Re^−0.25, and GAMMA = 0.25 is reused as its exponent.
            Re2 = 3600.0 * RhoSup * VelSup * dit / (12.0 * MuSup)
            GAMMA = 0.25
            fSup = 0.3164 / Re2 ^ GAMMA
            ' 2 * GC * 144 turns the Darcy velocity head into psi, so DPDLSup is psi per foot of
            ' tube.
            DPDLSup = fSup / (dit / 12.0) * (RhoSup * VelSup ^ 2) / (2 * GC * 144)
            VelLiq = 576.0 * WR2 / (3600 * PI) / (RhoLiq * dit ^ 2)
            ' The mass flux is the same for all-liquid flow, so the liquid Reynolds number is the
            ' vapor value scaled by the viscosity ratio.
            ReLiq = MuSup / MuLiq * Re2
            fLiq = 0.3164 / ReLiq ^ GAMMA
            DPDLLiq = fLiq / (dit / 12.0) * (RhoLiq * VelLiq ^ 2) / (2 * GC * 144)
            PrSup = CpSup * MuSup / KSup
            ' Dittus-Boelter single-phase coefficients, 0.023·Re^0.8·Pr^0.4, for the superheated
            ' vapor and the liquid.
            hSup = 0.023 * KSup / (dit / 12.0) * PrSup ^ 0.4 * Re2 ^ 0.8
            PrLiq = CpLiq * MuLiq / KLiq
            hLiq = 0.023 * KLiq / (dit / 12.0) * PrLiq ^ 0.4 * ReLiq ^ 0.8
            ' Unlike UOA1, the zone conductances include the wall term C7 and the actual inside
            ' coefficient.
            UOASup = DELR12 / (D30 + C7 + OFF + CPRB1 * (1 / hSup + IFF))
            'Desuperheating capacity
            QSup = WR3 * (EnthIn - EnthVap)
            If CondType = CROSSFLOW Then
                iLoop = 1
                ' Crossflow splits the face area: the first guess gives the desuperheater a share
                ' of A4 equal to QSup/Qd, and the inner loop rescales it until the area delivers
                ' QSup within 0.5%; ASupCalc is 0 on the very first pass, so that pass always
                ' iterates.
                ASup = QSup / Qd * A4
                ASupTry = ASup
                Do While ASupCalc / ASupTry < 0.995 Or ASupCalc / ASupTry > 1.005
                    DTIn = Trv40 - Ta1
                    ' CRSup is air capacity over refrigerant capacity, with the refrigerant
                    ' capacity taken as QSup divided by its own temperature drop Trv40 − Tdew.
                    CRSup = 1.0935 * VDOT5 * ASupTry / (WR3 * (EnthIn - EnthVap) / (Trv40 - Tdew))
                    NTUSup = UOASup * Rows / (1.0935 * VDOT5)
                    EffSup = (1 - E ^ (-CRSup * (1 - E ^ (-NTUSup)))) / CRSup
                    DTAirSup = EffSup * DTIn
                    QSupCalc = 1.0935 * VDOT5 * ASupTry * DTAirSup
                    ASupCalc = ASupTry * QSup / QSupCalc
                    Bessel.Converge(ASupTry, ASupCalc, ASupOld, ASupCalcOld, iLoop)
                Loop
                ASup = ASupTry
                ' Tube length in the desuperheater is the circuit length scaled by its share of
                ' the face area; all rows are kept for condensing, because crossflow zones divide
                ' the face and not the depth.
                LSup = ASup / A4 * LCirc
                RowsCond = Rows
            ElseIf CondType = COUNTERFLOW Then
                ' In counterflow, air meets the desuperheater last, so the air entering that zone
                ' is the estimated leaving air minus a QSup/Qd share of the rise; with Ta1 = 95, a
                ' 20° rise and a share of 0.15, LDBEst = 115 and TAirSupIn = 112.
                LDBEst = Ta1 + Qd / (4.5 * VDOT3 * CPA)
                TAirSupIn = LDBEst - QSup / Qd * (LDBEst - Ta1)
                DTIn = Trv40 - TAirSupIn
                CRSup = (Trv40 - Tdew) / (LDBEst - TAirSupIn)
                EffSup = (LDBEst - TAirSupIn) / DTIn
                ' This is the counterflow NTU from effectiveness and capacity ratio; near CRSup =
                ' 1 the log form divides by zero, so the limit NTU = ε/(1−ε) replaces it.
                NTUSup = 1 / (CRSup - 1) * Math.Log((1 - EffSup) / (1 - CRSup * EffSup))
                If CRSup > 0.998 And CRSup < 1.002 Then
                    NTUSup = EffSup / (1 - EffSup)
                End If 'LOPITAL's rule for 0 denominator
                ' The desuperheater depth in rows comes from its NTU, its length from tubes per
                ' circuit per row times those rows, and the condensing zone gets the rows that are
                ' left.
                RowsSup = NTUSup * 4.5 * VDOT5 * CPA / UOASup
                LSup = (RBE + FL / 12.0) * (ITOTcds / (Ncirc * Rows) * RowsSup)
                RowsCond = Rows - RowsSup
            Else
                RateCondenser = ERROR_ILLEGAL_COILTYPE    'A coil type other than Cross/CounterFlow was requested
                Exit Function
            End If
            ' The outlet pressure of the desuperheater sets TDewOut, the saturation temperature
            ' that the condensing zone starts from.
            DPSup = LSup * DPDLSup
            PSupOut = Psat - DPSup
            TDewOut = NistRefrigerants.NISTVaporSatTemperature(PSupOut)

            'Two-phase heat transfer coefficients
            SumHTP = 0
            ' iLoop 29 down to 21 covers qualities 0.9 to 0.1 in steps of 0.1, with XLiqFrac = 1 −
            ' XQual; each point uses an equivalent mass flux, vapor flux scaled by √(ρL/ρV) plus
            ' liquid flux, in a liquid-based correlation.
            For iLoop = 29 To 21 Step -1
                XLiqFrac = (30 - iLoop) * 0.1
                XQual = (iLoop - 20) * 0.1
                XArr(iLoop) = XQual
                GEqArr(iLoop) = XQual * GTube * (RhoLiq / RhoVap) ^ 0.5 + XLiqFrac * GTube
                HTPArr(iLoop) = 0.026 * (KLiq / (dit / 12.0)) * PrLiq ^ 0.333 * (dit / 12.0 * GEqArr(iLoop) / MuLiq) ^ 0.8
                SumHTP = SumHTP + HTPArr(iLoop)
            Next
            VelVap = VelSup * RhoSup / RhoVap
            ReVap = Re2 * MuSup / MuVap
            PrVap = CpVap * MuVap / KVap
            hVap = 0.023 * KVap / (dit / 12.0) * PrVap ^ 0.4 * ReVap ^ 0.8
            ' hCond is a trapezoid average over quality from 0 to 1 in ten intervals: the ends
            ' (all liquid, all vapor) are half-weighted and the nine interior points are summed,
            ' then the total is divided by 10.
            hCond = (0.5 * (hLiq + hVap) + SumHTP) / 10.0
            UOACond = DELR12 / (1 / HOEFF + C7 + OFF + CPRB1 * (1 / hCond + IFF))
            NTUCond = UOACond * RowsCond / (4.5 * VDOT5 * CPA)
            GLIDEi = Tdew - NistRefrigerants.NISTLiquidSatTemperature(Psat)
            Pcrit = NistRefrigerants.NISTCriticalPressure()
            ' The reduced pressure PRed is one of the two inputs to MartinelliNelson.
            PRed = Psat / Pcrit

            'Two-phase pressure drop multipliers
            SumPhi = 0
            For iLoop = 29 To 21 Step -1
                ' XttArr holds the Martinelli parameter squared, hence Math.Sqrt in the call;
                ' Phi2Arr converts the multiplier to a liquid-only basis with (1−x)^(2−GAMMA).
                XttArr(iLoop) = (RhoVap / RhoLiq) ^ (1 / (2 - GAMMA)) * (MuLiq / MuVap) ^ (GAMMA / (2 - GAMMA)) * ((1 - XArr(iLoop)) / XArr(iLoop))
                PhiArr(iLoop) = MartinelliNelsonFunction.MartinelliNelson(PRed, Math.Sqrt(XttArr(iLoop)))
                Phi2Arr(iLoop) = PhiArr(iLoop) ^ 2 * (1 - XArr(iLoop)) ^ (2 - GAMMA)
                SumPhi = SumPhi + Phi2Arr(iLoop)
            Next
            LCond = LCirc - LSup
            ReVap = 3600.0 * RhoVap * VelVap * dit / (12.0 * MuVap)
            fVap = 0.3164 / ReVap ^ GAMMA
            DPDLVap = fVap / (dit / 12.0) * (RhoVap * VelVap ^ 2) / (2 * GC * 144)
            ' This is the same trapezoid average as hCond: the end multipliers 1 (liquid) and
            ' DPDLVap/DPDLLiq (vapor) are half-weighted plus the nine interior values, divided by
            ' 10, then applied to the liquid gradient over LCond.
            DPCond = (SumPhi + (1 + DPDLVap / DPDLLiq) * 0.5) / 10.0 * DPDLLiq * LCond
            DPCond = DPCond * ZZ
            PCondOut = PSupOut - DPCond
            ' Trq20 is the liquid saturation temperature at the condensing outlet pressure, so a
            ' larger pressure drop lowers it.
            Trq20 = NistRefrigerants.NISTLiquidSatTemperature(PCondOut)
            If CondType = CROSSFLOW Then
                ' The crossflow air temperature leaving the condensing zone comes from the
                ' remaining heat spread over the air through face area A4 − ASup.
                TAirCondOut = Ta1 + (Qd - QSup) / (1.0935 * VDOT5 * (A4 - ASup))
                CRCond = (TDewOut - Trq20) / (TAirCondOut - Ta1)
                EffCond = (1 - E ^ (-CRCond * (1 - E ^ (-NTUCond)))) / CRCond
                QCond = EffCond * (TDewOut - Ta1) * 4.5 * CPA * VDOT5 * (A4 - ASup)
            ElseIf CondType = COUNTERFLOW Then
                ' In counterflow the condensing-zone air rise runs from Ta1 to TAirSupIn, and the
                ' near-1 capacity ratio again uses the limit form of effectiveness.
                CRCond = (TDewOut - Trq20) / (TAirSupIn - Ta1)
                If CRCond > 0.998 And CRCond < 1.002 Then
                    EffCond = NTUCond / (1 + NTUCond)
                Else
                    EffCond = (1 - E ^ (-NTUCond * (1 - CRCond))) / (1 - CRCond * E ^ (-NTUCond * (1 - CRCond)))
                End If
                DTCond = TDewOut - Ta1
                QCond = EffCond * DTCond * 4.5 * VDOT3 * CPA
            Else
                RateCondenser = ERROR_ILLEGAL_COILTYPE    'A coil type other than Cross/CounterFlow was requested
                Exit Function
            End If
            ' Bessel.Converge updates Qd from the history of Qd against Qcds, and the loop repeats
            ' until the two agree within 0.5%.
            Qcds = QCond + QSup
            Bessel.Converge(Qd, Qcds, QdOld, QcdsOld, iConv)
        Loop

        ' The liquid may leave no colder than Tbub − DELTATRMAX·(Tbub − Ta1); if DELTATRMAX were
        ' 0.2, then Tbub = 120 and Ta1 = 95 would give a target of 115. DPMax is used only in the
        ' printed message.
        DPMax = NistRefrigerants.NISTLiquidSatPressure(Tbub) - NistRefrigerants.NISTLiquidSatPressure(Tbub - DELTATRMAX * (Tbub - Ta1))
        If Trq20 < Tbub - DELTATRMAX * (Tbub - Ta1) Then
            DX = ERROR_EXCEEDED_MAXPD
            strCR = vbCrLf
            strMsg = "     == ERROR  ==" & strCR & " Leaving Ref Liquid Temp < Ideal Bubble Pt Target Temp" & strCR &
                Bessel.RFormat(Trq20, 7, 2) & " <" & Bessel.RFormat(Tbub - DELTATRMAX * (Tbub - Ta1), 7, 2) & strCR & strCR &
                "  (Tr20i - DeltaTrmax * (Tr20i - Ta1))" & strCR &
                Bessel.RFormat(Tbub - DELTATRMAX * (Tbub - Ta1), 7, 2) & " = " & Bessel.RFormat(Tbub, 7, 2) & " - " &
                Bessel.RFormat(DELTATRMAX, 7, 2) & " * (" & Bessel.RFormat(Tbub, 7, 2) & " - " & Bessel.RFormat(Ta1, 7, 2) & ")" &
                strCR & strCR & "Calculated RefPD = " & Bessel.RFormat(DPMax, 7, 2)
            Debug.Print(strMsg)
            RateCondenser = DX
            Exit Function
        End If

        ' Dropped tubes cut capacity and flow by half their share; ITOT = 72 and DropT = 2 give a
        ' factor of 71/72.
        If bSpecifyTubes And DropT > 0 Then
            Qcds = Qcds * (ITOT - 0.5 * DropT) / ITOT
            WR3 = WR3 * (ITOT - 0.5 * DropT) / ITOT
        End If
        Qcoil = Qcds
        Wr = WR3
        ' Without a subcooler the condenser outlet temperature is also the coil outlet
        ' temperature; Ncsc stays 0 unless a subcooler option is rated.
        Trq10 = Trq20
        Ncsc = 0

        '***********************Subcooler**********************************************
        If bScSpecTubes Then
            CpLiq20 = NistRefrigerants.NISTLiquidSpecificHeat(Trq20)
            MuLiq20 = NistRefrigerants.NISTLiquidViscosity(Trq20)
            RhoLiq20 = NistRefrigerants.NISTLiquidDensity(Trq20)
            KLiq20 = NistRefrigerants.NISTLiquidConductivity(Trq20)
            ' Explicit subcooler circuiting offers only scNCirc; otherwise MinScCirc is the
            ' whole-flow liquid velocity divided by MAX_SC_TV and truncated, and only circuit
            ' counts above it are rated.
            If bSpecifyTubes Then
                Globals_Calcs.numCirOptions = 1
                iOpt = Globals_Calcs.numCirOptions
                Globals_Calcs.NcircArray(Globals_Calcs.numCirOptions) = scNCirc
                MinScCirc = 0
                Ncsc = scNCirc
            Else
                MinScCirc = CInt(Int(576 / (3600 * PI) / (RhoLiq20 * dit ^ 2) * Wr / MAX_SC_TV))
                Globals_Calcs.numCirOptions = Selection.ValidCircuitOptions(Ntsc, Globals_Calcs.NcircArray, iSameEnd)
            End If
            DelPrsc = 9999
            iOpt = Globals_Calcs.numCirOptions
            ' Options are tried from the last array index downward until the drop is within
            ' MAX_SC_DELPD; each rated option overwrites the outputs, so the last one rated
            ' stands, and 9999 marks that none has been rated yet.
            Do While Not iOpt = 0 And DelPrsc > MAX_SC_DELPD
                Ncsc = Globals_Calcs.NcircArray(iOpt)
                If Ncsc > MinScCirc Then
                    WrSc = Wr / Ncsc
                    PrLiq20 = CpLiq20 * MuLiq20 / KLiq20
                    VelSc = 576 / (3600 * PI) / (RhoLiq20 * dit ^ 2) * WrSc
                    ReSc = 3600.0 * RhoLiq20 * VelSc * dit / (12.0 * MuLiq20)
                    hSc = 0.023 * KLiq20 / (dit / 12.0) * PrLiq20 ^ 0.4 * ReSc ^ 0.8
                    UOASc = DELR12 / (D30 + C7 + OFF + CPRB1 * (1 / hSc + IFF))
                    NTUSc = UOASc * Rows / (4.5 * VDOT5 * CPA)
                    ' The air capacity over the subcooler face A7 − A4 is divided by the liquid
                    ' capacity; WrSc·Ncsc equals Wr.
                    CRSc = 4.5 * VDOT5 * CPA * (A7 - A4) / (WrSc * Ncsc * CpLiq20)
                    If CondType = CROSSFLOW Then
                        EffSc = (1 - E ^ (-CRSc * (1 - E ^ (-NTUSc)))) / CRSc
                    ElseIf CondType = COUNTERFLOW Then
                        If CRSc > 0.998 And CRSc < 1.002 Then
                            EffSc = NTUSc / (1 + NTUSc)
                        Else
                            EffSc = (1 - E ^ (-NTUSc * (1 - CRSc))) / (1 - CRSc * E ^ (-NTUSc * (1 - CRSc)))
                        End If
                    Else
                        RateCondenser = ERROR_ILLEGAL_COILTYPE
                        Exit Function
                    End If
                    DTSc = Trq20 - Ta1
                    'Average subcooler liquid temperature
                    TScAvg = Trq20 - 0.5 * (DTSc * EffSc * CRSc)
                    CpSc = NistRefrigerants.NISTLiquidSpecificHeat(TScAvg)
                    MuSc = NistRefrigerants.NISTLiquidViscosity(TScAvg)
                    RhoSc = NistRefrigerants.NISTLiquidDensity(TScAvg)
                    KSc = NistRefrigerants.NISTLiquidConductivity(TScAvg)
                    PrSc = CpSc * MuSc / KSc
                    VelSc2 = 576 / (3600 * PI) / (RhoSc * dit ^ 2) * WrSc
                    ReSc2 = 3600.0 * RhoSc * VelSc2 * dit / (12.0 * MuSc)
                    hSc2 = 0.023 * KSc / (dit / 12.0) * PrSc ^ 0.4 * ReSc2 ^ 0.8
                    UOASc2 = DELR12 / (D30 + C7 + OFF + CPRB1 * (1 / hSc2 + IFF))
                    NTUSc2 = UOASc2 * Rows / (4.5 * VDOT5 * CPA)
                    CRSc2 = 4.5 * VDOT5 * CPA * (A7 - A4) / (WrSc * Ncsc * CpSc)
                    If CondType = CROSSFLOW Then
                        EffSc2 = (1 - E ^ (-CRSc2 * (1 - E ^ (-NTUSc2)))) / CRSc2
                    ElseIf CondType = COUNTERFLOW Then
                        If CRSc2 > 0.998 And CRSc2 < 1.002 Then
                            EffSc2 = NTUSc2 / (1 + NTUSc2)
                        Else
                            EffSc2 = (1 - E ^ (-NTUSc2 * (1 - CRSc2))) / (1 - CRSc2 * E ^ (-NTUSc2 * (1 - CRSc2)))
                        End If
                    Else
                        RateCondenser = ERROR_ILLEGAL_COILTYPE
                        Exit Function
                    End If
                    DTSc = Trq20 - Ta1
                    Qsub = 4.5 * VDOT5 * CPA * (A7 - A4) * DTSc * EffSc2
                    Qcoil = Qcds + Qsub
                    ' Subcooler circuit length follows the same tubes-times-(length plus bend)
                    ' minus one bend rule as LCirc.
                    LSc = Ntsc / Ncsc * (FL / 12.0 + RBE) - RBE
                    fSc = 0.3164 / ReSc2 ^ GAMMA
                    DelPrsc = fSc / (dit / 12.0) * (RhoSc * LSc * VelSc2 ^ 2) / (2 * GC * 144)
                    ' The liquid leaving temperature is Trq20 lowered by Qsub over the whole
                    ' flow's capacity.
                    Trq10 = Trq20 - Qsub / (Wr * CpSc)
                End If
                iOpt = iOpt - 1
            Loop
            ' When no circuit count exceeded MinScCirc, none was rated: there is no subcooler and no
            ' subcooler drop.
            If DelPrsc = 9999 Then
                DelPrsc = 0
                Ncsc = 0
            End If
        End If

        ' The air pressure drop uses the fin-corrected velocity VDELA, and the leaving dry bulb
        ' spreads the total coil capacity over all of the CFM.
        APD = FinCalcs.CalcAPD(TubeOD, finSur, fpi, Rows, VDELA)
        LDB = Ta1 + Qcoil / (CFM * 4.5 * CPA)
        DelPrcds = DPCond + DPSup
        ' Pressures fall in sequence: inlet Psat, then condenser outlet Prq20, then subcooler
        ' outlet Prq10.
        Prq20 = Psat - DelPrcds
        Prq10 = Prq20 - DelPrsc

        '***********************Connections**********************************************
        strKey = "0"
        ' Every connection collection is emptied and then given a first "None" entry under key "0"
        ' with zero values, ahead of any sizes from ConnSize.
        strcolConnHGList.Clear()
        strcolConnLLList.Clear()
        strcolConnDLList.Clear()
        dblcolConnHGFPM.Clear()
        dblcolConnLLFPM.Clear()
        dblcolConnDLFPM.Clear()
        dblcolConnHGDelT.Clear()
        dblcolConnLLDelT.Clear()
        dblcolConnDLDelT.Clear()
        strcolConnHGList.Add("None", strKey)
        strcolConnLLList.Add("None", strKey)
        strcolConnDLList.Add("None", strKey)
        dblcolConnHGFPM.Add(0.0, strKey)
        dblcolConnLLFPM.Add(0.0, strKey)
        dblcolConnDLFPM.Add(0.0, strKey)
        dblcolConnHGDelT.Add(0.0, strKey)
        dblcolConnLLDelT.Add(0.0, strKey)
        dblcolConnDLDelT.Add(0.0, strKey)
        If ConnTube <> "" Then
            RhoConn = NistRefrigerants.NISTLiquidDensity(Trq10)
            MuConn = NistRefrigerants.NISTLiquidViscosity(Trq10)
            ' The liquid line is sized at the coil outlet state, the line between condenser and
            ' subcooler is sized only when a subcooler exists, and the hot gas line is sized at
            ' the inlet vapor state.
            Connection.ConnSize(strcolConnLLList, dblcolConnLLFPM, dblcolConnLLDelT, ConnTube, Wr, PHASE_LIQUID, Trq10, Prq10, RhoConn, MuConn, MAX_CONN_LL_FPM, MAX_CONN_LL_DT, 0.0)
            If bScSpecTubes Then
                Connection.ConnSize(strcolConnDLList, dblcolConnDLFPM, dblcolConnDLDelT, ConnTube, Wr, PHASE_LIQUID, Trq20, Prq20, RhoLiq20, MuLiq20, MAX_CONN_DL_FPM, 9999.0, 0.0)
            End If
            Connection.ConnSize(strcolConnHGList, dblcolConnHGFPM, dblcolConnHGDelT, ConnTube, Wr, PHASE_VAPOR, Trv40, Psat, RhoIn, MuIn, MAX_CONN_HG_FPM, MAX_CONN_HG_DT, MIN_CONN_HG_FPM)
        End If
        DelPrCoil = DelPrcds + DelPrsc
        RateCondenser = DX
        Exit Function

ErrorHandler:
        ' Any runtime error ends here, and whatever outputs were already written are left as they
        ' were.
        Debug.Print(VB6.TabLayout("Error in RateCondenser()", Err.Number & Err.Description))
        RateCondenser = ERROR_VB_ERROR + Err.Number

    End Function

End Module
