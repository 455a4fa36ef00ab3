' Holds a condenser coil's inputs, checks them, and runs one of three calculations: a rating
' through Condenser.RateCondenser, a desuperheat or reheat rating through DesuperReheat, or a
' search over rows, FPI and circuits. Results are kept in string-keyed Collections, one entry per
' output slot. Setters that change circuiting or fin height mark the cached valid-circuit lists
' stale, and the next read of those lists rebuilds them. PRISAREN_Execute recomputes SCFM, calls
' PRISAREN_VerifyInputs, clears the outputs, reads fin geometry through FinCalcs.SetFinSurface and
' then branches on the choice; SaveOutputs copies the scalar fields into a slot. Verification
' messages and Execute's error mapping go into one error collection. Rows, FPI and circuits serve
' as inputs and as selection results, so a selection overwrites what the caller set.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Callers set inputs through the PRISAREN_ properties, call PRISAREN_Execute, then read single
''' results or per-slot Out results. Slot "1" holds the rated or selected coil, and slot "2" holds
''' the best coil short of the target during selection.
''' </summary>
Public Class clsCondenser
    ''' <summary>
    ''' Loop counter used by GetValidCircuits, GetValidScCircuits, PRISAREN_VerifyInputs and
    ''' DoSelection. None of them nests a second loop over it, and ClearOutCollections and CopyCol
    ''' declare their own local i instead.
    ''' </summary>
    Private i As Integer
    ''' <summary>
    ''' Scalar results of the last run. The R, D and H paths and DoSelection fill them from the
    ''' calculation's output arguments, SaveOutputs copies them into the slot collections, and a
    ''' failed R, D or H run sets most of them back to 0.
    ''' </summary>
    Private mdblLDB As Double '= LDB
    Private mdblSCFM As Double '= scfm
    Private mdblQcds As Double '= qcds
    Private mdblQcoil As Double '= qcoil
    Private mdblAPD As Double '= apdr
    Private mdblDelPrcds As Double '= delcds
    Private mdblTrq20 As Double '= trq20
    Private mdblGLIDEi As Double '= glide
    Private mdblNtsc As Double '= ntsc
    Private mdblQsub As Double '= qsub
    Private mdblNcsc As Double '= ncsc
    Private mdblDelPrsc As Double '= delcd
    Private mdblPrq10 As Double '= prq10
    Private mdblTrq10 As Double '= trq10
    Private mdblPrq20 As Double '= prq20
    Private mdblDelPrCoil As Double '= prcoil
    ''' <summary>
    ''' A caller's value lasts only until a run: a failed R, D or H run zeroes it, a selection
    ''' resets it, and a successful R run or selection overwrites it.
    ''' </summary>
    Private mdblWr As Double
    ''' <summary>
    ''' Only the D and H paths take this from a calculation; the R path stores 0.
    ''' </summary>
    Private mdblRTLDS As Double
    ''' <summary>
    ''' Connection sizes for the current result, taken from key "0" of the connection collections a
    ''' rating returns. SaveOutputs stores them as the OutConn values of a slot.
    ''' </summary>
    Private mstrLLConnSize As String
    Private mstrDLConnSize As String
    Private mstrHGConnSize As String
    ''' <summary>
    ''' Slot read by the Out properties that take no index. ClearOutCollections sets it to -1, which
    ''' makes those reads raise until SaveOutputs records a slot; SaveOutputs then sets it to the
    ''' slot just written.
    ''' </summary>
    Private mintCoilIndex As Integer
    ''' <summary>
    ''' One Collection per result, each keyed by the slot number as text ("1", "2"). SaveOutputs
    ''' adds to every one of them under the same key, so their counts and keys stay in step. Values
    ''' are stored as Str text, not as numbers.
    ''' </summary>
    Private mcolOutRows As Collection
    Private mcolOutFPI As Collection
    Private mcolOutNCirc As Collection
    Private mcolOutLDB As Collection
    Private mcolOutSCFM As Collection
    Private mcolOutAPD As Collection
    Private mcolOutGLIDEi As Collection
    Private mcolOutWr As Collection
    Private mcolOutRTLDS As Collection
    Private mcolOutQcds As Collection
    Private mcolOutQcoil As Collection
    Private mcolOutPrq10 As Collection
    Private mcolOutTrq10 As Collection
    Private mcolOutPrq20 As Collection
    Private mcolOutTrq20 As Collection
    Private mcolOutQsub As Collection
    Private mcolOutDelPrsc As Collection
    Private mcolOutDelPrcds As Collection
    Private mcolOutDelPrCoil As Collection
    Private mcolOutConnHG As Collection
    Private mcolOutConnLL As Collection
    Private mcolOutConnDL As Collection
    ''' <summary>
    ''' Connection data per output slot. ClearOutCollections fills slots 0 to MAXCOILS, and the run
    ''' code writes slots 1 and 2.
    ''' </summary>
    Private mcolOutConnHGList(MAXCOILS) As Collection
    ''' <summary>
    ''' Same slot layout as the HG list above. LL and DL slots are written only by the R path and
    ''' DoSelection. The FPM and DelT arrays hold per-slot entries that sit beside the connection
    ''' list at the same slot.
    ''' </summary>
    Private mcolOutConnLLList(MAXCOILS) As Collection
    Private mcolOutConnDLList(MAXCOILS) As Collection
    Private mcolOutConnHGFPM(MAXCOILS) As Collection
    Private mcolOutConnLLFPM(MAXCOILS) As Collection
    Private mcolOutConnDLFPM(MAXCOILS) As Collection
    Private mcolOutConnHGDelT(MAXCOILS) As Collection
    Private mcolOutConnLLDelT(MAXCOILS) As Collection
    Private mcolOutConnDLDelT(MAXCOILS) As Collection
    ''' <summary>
    ''' Cached circuit counts for normal and subcooling circuits, rebuilt only when bNeedCircuits or
    ''' bNeedScCircuits is set.
    ''' </summary>
    Private mcolValidCircuits As Collection
    Private mcolValidScCircuits As Collection
    ''' <summary>
    ''' Error text, each entry built by AddError as a five-digit number, a dash and the message.
    ''' PRISAREN_VerifyInputs and ClearOutCollections each replace it with a new, empty collection.
    ''' </summary>
    Private mcolALLErrors As Collection
    ''' <summary>
    ''' Message text indexed by rating return code; only entries 0 to 8 are set.
    ''' </summary>
    Private mstrErrors(100) As String

    ''' <summary>
    ''' Inputs set through the PRISAREN_ properties. mstrChoice picks the run type in
    ''' PRISAREN_Execute, and DoSelection overwrites mlngRows, mlngFPI and mlngCircuits with the
    ''' coil it chooses.
    ''' </summary>
    Private mstrChoice As String '= Choice
    Private mlngCondFlow As Integer '= CondFlow
    Private mlngTubeOD As Integer '= TubeOD
    Private mdblALTD As Double '= ALTD
    Private mdblCFM As Double '= cfm
    Private mstrCFMT As String '= CFMT
    Private mdblEDB As Double '= EDB
    Private mstrFIN_TYPE As String '= FIN_TYPE
    Private mdblFinHeight As Double '= FinHeight
    Private mdblFinLength As Double '= FinLength
    Private mstrFinMatl As String '= FinMatl
    Private mdblFinThickness As Double '= finThickness
    Private mdblFinConductivity As Double '= finConductivity
    Private mlngFPI As Integer '= FPI
    Private mlngRef As Integer '= Ref
    Private mstrConnTube As String '= ConnTube 
    Private mdblFFInside As Double '= FFInside
    Private mdblFFOutside As Double '= FFOutside
    Private mlngRows As Integer '= Rows
    Private mlngCircuits As Integer '= Circuits
    Private mlngTubes As Integer '= Tubes
    ''' <summary>
    ''' Subcooling circuit count and tubes per subcooling circuit. With Tubes given, VerifyInputs
    ''' and GetValidCircuits subtract their product from the tube total. With Tubes at 0, only
    ''' mlngScTubes is subtracted, and GetValidScCircuits builds its options from mlngScTubes alone.
    ''' </summary>
    Private mlngScCircuits As Integer
    Private mlngScTubes As Integer
    ''' <summary>
    ''' Tubes left out of the user's circuiting. Only VerifyInputs computes it, for choice R, and
    ''' that check first resets it to 0.
    ''' </summary>
    Private mlngDropT As Integer
    Private mblnSameEndConn As Boolean
    Private mdblVaporTemp As Double '= VaporTemp
    Private mdblCondTemp As Double '= CondTemp
    Private mstrTubeMatl As String
    Private mdblTubeThickness As Double
    Private mdblTubeConductivity As Double
    ''' <summary>
    ''' Selection targets. DoSelection uses TargetCapacity when it is not 0, and otherwise derives a
    ''' capacity from TargetLDB.
    ''' </summary>
    Private mdblTargetCapacity As Double
    Private mdblTargetLDB As Double
    ''' <summary>
    ''' Derived values: fin area, face velocity and the coil values read from FinCalcs.HtAPDRecord1
    ''' after SetFinSurface. mdblDit is mdblDot less twice the tube thickness. Execute,
    ''' PRISAREN_VerifyInputs and GetValidCircuits each recompute most of them, but only Execute
    ''' sets mdblSr.
    ''' </summary>
    Private mdblFA As Double
    Private mdblVf As Double
    Private mdblSf As Double
    Private mdblSr As Double
    Private mdblDot As Double
    Private mdblDit As Double
    Private mdblRBE As Double
    ''' <summary>
    ''' Total tubes: rows times fin height over mdblSf, rounded by the Integer assignment.
    ''' </summary>
    Private mlngNt As Integer
    'total tubes of normal circuits
    Private mlngNtc As Integer
    ''' <summary>
    ''' Only GetValidCircuits sets this: to 1 over FinCalcs.CalcHT, or to 0 when no surface is
    ''' found.
    ''' </summary>
    Private mdblFad As Double
    'These are to collect valid circuit combinations.
    Private bNeedCircuits, bNeedScCircuits As Boolean

    ''' <summary>
    ''' Setting tube thickness, tube material or tube OD recomputes mdblTubeConductivity from all
    ''' three current values. The final conductivity therefore does not depend on the order they are
    ''' set in, and PRISAREN_VerifyInputs looks it up again anyway.
    ''' </summary>
    Property PRISAREN_TubeThickness() As Double
        Get
            PRISAREN_TubeThickness = mdblTubeThickness
        End Get
        Set(ByVal Value As Double)
            mdblTubeThickness = Value
            mdblTubeConductivity = FinCalcs.SetConductivity("T", mlngTubeOD, mstrTubeMatl, mdblTubeThickness, "")
        End Set
    End Property

    ''' <summary>
    ''' PRISAREN_VerifyInputs treats a 0 here as an illegal tube combination and reports error
    ''' 18105.
    ''' </summary>
    ReadOnly Property PRISAREN_TubeConductivity() As Double
        Get
            PRISAREN_TubeConductivity = mdblTubeConductivity
        End Get
    End Property

    Property PRISAREN_TubeMatl() As String
        Get
            PRISAREN_TubeMatl = mstrTubeMatl
        End Get
        Set(ByVal Value As String)
            ' Stored in upper case, like the fin material, fin type, connection tube and CFMT, so
            ' comparisons made downstream see one case.
            mstrTubeMatl = UCase(Value)
            mdblTubeConductivity = FinCalcs.SetConductivity("T", mlngTubeOD, mstrTubeMatl, mdblTubeThickness, "")
        End Set
    End Property

    Property PRISAREN_VaporTemp() As Double
        Get
            PRISAREN_VaporTemp = mdblVaporTemp
        End Get
        Set(ByVal Value As Double)
            mdblVaporTemp = Value
        End Set
    End Property

    Property PRISAREN_CondTemp() As Double
        Get
            PRISAREN_CondTemp = mdblCondTemp
        End Get
        Set(ByVal Value As Double)
            mdblCondTemp = Value
        End Set
    End Property

    ''' <summary>
    ''' Each circuiting or fin-height setter marks both cached circuit lists stale. The next read of
    ''' the matching ValidCircuits or ValidScCircuits property rebuilds them.
    ''' </summary>
    Property PRISAREN_Circuits() As Integer
        Get
            PRISAREN_Circuits = mlngCircuits
        End Get
        Set(ByVal Value As Integer)
            bNeedCircuits = True
            bNeedScCircuits = True
            mlngCircuits = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 asks GetValidCircuits and VerifyInputs to derive the circuiting. A nonzero value is taken
    ''' as tubes per normal circuit in VerifyInputs' dropped-tube check.
    ''' </summary>
    Property PRISAREN_Tubes() As Integer
        Get
            PRISAREN_Tubes = mlngTubes
        End Get
        Set(ByVal Value As Integer)
            bNeedCircuits = True
            bNeedScCircuits = True
            mlngTubes = Value
        End Set
    End Property

    Property PRISAREN_Ref() As Integer
        Get
            PRISAREN_Ref = mlngRef
        End Get
        Set(ByVal Value As Integer)
            mlngRef = Value
        End Set
    End Property

    Property PRISAREN_Conn_Tube() As String
        Get
            PRISAREN_Conn_Tube = mstrConnTube
        End Get
        Set(ByVal Value As String)
            mstrConnTube = UCase(Value)
        End Set
    End Property

    Property PRISAREN_FFInside() As Double
        Get
            PRISAREN_FFInside = mdblFFInside
        End Get
        Set(ByVal Value As Double)
            mdblFFInside = Value
        End Set
    End Property

    Property PRISAREN_FFOutside() As Double
        Get
            PRISAREN_FFOutside = mdblFFOutside
        End Get
        Set(ByVal Value As Double)
            mdblFFOutside = Value
        End Set
    End Property

    Property PRISAREN_Rows() As Integer
        Get
            PRISAREN_Rows = mlngRows
        End Get
        Set(ByVal Value As Integer)
            bNeedCircuits = True
            bNeedScCircuits = True
            mlngRows = Value
        End Set
    End Property

    Property PRISAREN_ScCircuits() As Integer
        Get
            PRISAREN_ScCircuits = mlngScCircuits
        End Get
        Set(ByVal Value As Integer)
            bNeedCircuits = True
            bNeedScCircuits = True
            mlngScCircuits = Value
        End Set
    End Property

    Property PRISAREN_ScTubes() As Integer
        Get
            PRISAREN_ScTubes = mlngScTubes
        End Get
        Set(ByVal Value As Integer)
            bNeedCircuits = True
            bNeedScCircuits = True
            mlngScTubes = Value
            ' Also seeds mdblNtsc, so PRISAREN_Ntsc reports the entered subcooling tubes until a
            ' run replaces it.
            mdblNtsc = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed by PRISAREN_VerifyInputs for choice R: the tubes left after the user's circuits, or
    ''' 0 when Tubes is 0.
    ''' </summary>
    ReadOnly Property PRISAREN_DropT() As Integer
        Get
            PRISAREN_DropT = mlngDropT
        End Get
    End Property

    Property PRISAREN_TargetCapacity() As Double
        Get
            PRISAREN_TargetCapacity = mdblTargetCapacity
        End Get
        Set(ByVal Value As Double)
            mdblTargetCapacity = Value
        End Set
    End Property

    Property PRISAREN_TargetLDB() As Double
        Get
            PRISAREN_TargetLDB = mdblTargetLDB
        End Get
        Set(ByVal Value As Double)
            mdblTargetLDB = Value
        End Set
    End Property

    ''' <summary>
    ''' LDB and SCFM can be set, but both are overwritten: Execute recomputes mdblSCFM from CFM
    ''' before anything else, and every run writes mdblLDB.
    ''' </summary>
    Property PRISAREN_LDB() As Double
        Get
            PRISAREN_LDB = mdblLDB
        End Get
        Set(ByVal Value As Double)
            mdblLDB = Value
        End Set
    End Property

    Property PRISAREN_SCFM() As Double
        Get
            PRISAREN_SCFM = mdblSCFM
        End Get
        Set(ByVal Value As Double)
            mdblSCFM = Value
        End Set
    End Property

    ''' <summary>
    ''' Input for R, D and H. DoSelection ignores it, starts its own search at 14 and overwrites it
    ''' with the chosen FPI.
    ''' </summary>
    Property PRISAREN_FPI() As Integer
        Get
            PRISAREN_FPI = mlngFPI
        End Get
        Set(ByVal Value As Integer)
            mlngFPI = Value
        End Set
    End Property

    Property PRISAREN_FinThickness() As Double
        Get
            PRISAREN_FinThickness = mdblFinThickness
        End Get
        Set(ByVal Value As Double)
            mdblFinThickness = Value
            mdblFinConductivity = FinCalcs.SetConductivity("F", mlngTubeOD, mstrFinMatl, mdblFinThickness, "")
        End Set
    End Property

    ReadOnly Property PRISAREN_FinConductivity() As Double
        Get
            PRISAREN_FinConductivity = mdblFinConductivity
        End Get
    End Property

    Property PRISAREN_FinMatl() As String
        Get
            PRISAREN_FinMatl = mstrFinMatl
        End Get
        Set(ByVal Value As String)
            mstrFinMatl = UCase(Value)
            mdblFinConductivity = FinCalcs.SetConductivity("F", mlngTubeOD, mstrFinMatl, mdblFinThickness, "")
        End Set
    End Property

    Property PRISAREN_FinLength() As Double
        Get
            PRISAREN_FinLength = mdblFinLength
        End Get
        Set(ByVal value As Double)
            mdblFinLength = value
        End Set
    End Property


    ''' <summary>
    ''' When Tubes is 0, VerifyInputs requires the fin height to be a whole multiple of the
    ''' surface's mdblSf.
    ''' </summary>
    Property PRISAREN_FinHeight() As Double
        Get
            PRISAREN_FinHeight = mdblFinHeight
        End Get
        Set(ByVal Value As Double)
            bNeedCircuits = True
            bNeedScCircuits = True
            mdblFinHeight = Value
        End Set
    End Property

    Property PRISAREN_FIN_TYPE() As String
        Get
            PRISAREN_FIN_TYPE = mstrFIN_TYPE
        End Get
        Set(ByVal Value As String)
            mstrFIN_TYPE = UCase(Value)
        End Set
    End Property


    Property PRISAREN_EDB() As Double
        Get
            PRISAREN_EDB = mdblEDB
        End Get
        Set(ByVal Value As Double)
            mdblEDB = Value
        End Set
    End Property

    Property PRISAREN_Choice() As String
        Get
            PRISAREN_Choice = mstrChoice
        End Get
        Set(ByVal Value As String)
            ' Not upper-cased, unlike the other string inputs, so the Select Case in Execute
            ' matches only the exact capital letter.
            mstrChoice = Value
        End Set
    End Property

    Property PRISAREN_CFMT() As String
        Get
            PRISAREN_CFMT = mstrCFMT
        End Get
        Set(ByVal Value As String)
            ' Any value other than "S" makes GetSCFM treat the CFM as actual airflow and convert
            ' it.
            mstrCFMT = UCase(Value)
        End Set
    End Property

    Property PRISAREN_CFM() As Double
        Get
            PRISAREN_CFM = mdblCFM
        End Get
        Set(ByVal Value As Double)
            mdblCFM = Value
            ' Setting CFM or ALTD converts to SCFM at once, using the CFMT and EDB current at that
            ' moment. Later changes to CFMT or EDB do not convert again, but Execute and
            ' GetValidCircuits call GetSCFM afresh.
            mdblSCFM = GetSCFM()
        End Set
    End Property

    Property PRISAREN_ALTD() As Double
        Get
            PRISAREN_ALTD = mdblALTD
        End Get
        Set(ByVal Value As Double)
            mdblALTD = Value
            mdblSCFM = GetSCFM()
        End Set
    End Property

    ''' <summary>
    ''' Used by the R, D and H runs and by VerifyInputs' row limits. DoSelection chooses its own
    ''' flow direction for each row count.
    ''' </summary>
    Property PRISAREN_CondFlow() As Integer
        Get
            PRISAREN_CondFlow = mlngCondFlow
        End Get
        Set(ByVal Value As Integer)
            mlngCondFlow = Value
        End Set
    End Property

    Property PRISAREN_TubeOD() As Integer
        Get
            PRISAREN_TubeOD = mlngTubeOD
        End Get
        Set(ByVal Value As Integer)
            mlngTubeOD = Value
            ' The fin conductivity lookup also takes the tube OD, so changing the OD recomputes
            ' both conductivities.
            mdblFinConductivity = FinCalcs.SetConductivity("F", mlngTubeOD, mstrFinMatl, mdblFinThickness, "")
            mdblTubeConductivity = FinCalcs.SetConductivity("T", mlngTubeOD, mstrTubeMatl, mdblTubeThickness, "")
        End Set
    End Property

    Property PRISAREN_SameEnd() As Boolean
        Get
            PRISAREN_SameEnd = mblnSameEndConn
        End Get
        Set(ByVal Value As Boolean)
            bNeedCircuits = True
            bNeedScCircuits = True
            mblnSameEndConn = Value
        End Set
    End Property

    Property PRISAREN_Wr() As Double
        Get
            PRISAREN_Wr = mdblWr
        End Get
        Set(ByVal Value As Double)
            mdblWr = Value
        End Set
    End Property

    ''' <summary>
    ''' Single-value results of the last run. After a selection they hold the last coil rated
    ''' successfully, which need not be the coil saved in slot 1.
    ''' </summary>
    ReadOnly Property PRISAREN_Qcoil() As Double
        Get
            PRISAREN_Qcoil = mdblQcoil
        End Get
    End Property

    ReadOnly Property PRISAREN_Qcds() As Double
        Get
            PRISAREN_Qcds = mdblQcds
        End Get
    End Property

    ReadOnly Property PRISAREN_APD() As Double
        Get
            PRISAREN_APD = mdblAPD
        End Get
    End Property

    ReadOnly Property PRISAREN_DelPrcds() As Double
        Get
            PRISAREN_DelPrcds = mdblDelPrcds
        End Get
    End Property

    ReadOnly Property PRISAREN_DelPrCoil() As Double
        Get
            PRISAREN_DelPrCoil = mdblDelPrCoil
        End Get
    End Property

    ReadOnly Property PRISAREN_Trq20() As Double
        Get
            PRISAREN_Trq20 = mdblTrq20
        End Get
    End Property

    ReadOnly Property PRISAREN_Prq20() As Double
        Get
            PRISAREN_Prq20 = mdblPrq20
        End Get
    End Property

    ReadOnly Property PRISAREN_GLIDEi() As Double
        Get
            PRISAREN_GLIDEi = mdblGLIDEi
        End Get
    End Property

    ReadOnly Property PRISAREN_Ntsc() As Double
        Get
            PRISAREN_Ntsc = mdblNtsc
        End Get
    End Property

    ReadOnly Property PRISAREN_Qsub() As Double
        Get
            PRISAREN_Qsub = mdblQsub
        End Get
    End Property

    ReadOnly Property PRISAREN_Ncsc() As Double
        Get
            PRISAREN_Ncsc = mdblNcsc
        End Get
    End Property

    ReadOnly Property PRISAREN_DelPrsc() As Double
        Get
            PRISAREN_DelPrsc = mdblDelPrsc
        End Get
    End Property

    ReadOnly Property PRISAREN_Trq10() As Double
        Get
            PRISAREN_Trq10 = mdblTrq10
        End Get
    End Property

    ReadOnly Property PRISAREN_Prq10() As Double
        Get
            PRISAREN_Prq10 = mdblPrq10
        End Get
    End Property

    ReadOnly Property PRISAREN_RTLDS() As Double
        Get
            PRISAREN_RTLDS = mdblRTLDS
        End Get
    End Property

    ''' <summary>
    ''' Each holds whatever GetValidCircuits, PRISAREN_VerifyInputs or Execute last set. mdblSr
    ''' comes only from Execute, and mdblFad only from GetValidCircuits.
    ''' </summary>
    ReadOnly Property PRISAREN_FA() As Double
        Get
            PRISAREN_FA = mdblFA
        End Get
    End Property

    ReadOnly Property PRISAREN_Vf() As Double
        Get
            PRISAREN_Vf = mdblVf
        End Get
    End Property

    ReadOnly Property PRISAREN_Sf() As Double
        Get
            PRISAREN_Sf = mdblSf
        End Get
    End Property

    ReadOnly Property PRISAREN_Sr() As Double
        Get
            PRISAREN_Sr = mdblSr
        End Get
    End Property

    ReadOnly Property PRISAREN_Dot() As Double
        Get
            PRISAREN_Dot = mdblDot
        End Get
    End Property

    ReadOnly Property PRISAREN_Dit() As Double
        Get
            PRISAREN_Dit = mdblDit
        End Get
    End Property

    ReadOnly Property PRISAREN_RBE() As Double
        Get
            PRISAREN_RBE = mdblRBE
        End Get
    End Property

    ''' <summary>
    ''' Nt and Ntc are rounded to Integer on assignment. In GetValidCircuits with Tubes given, Ntc
    ''' subtracts ScCircuits times ScTubes; everywhere else it subtracts ScTubes once.
    ''' </summary>
    ReadOnly Property PRISAREN_Nt() As Integer
        Get
            PRISAREN_Nt = mlngNt
        End Get
    End Property

    ReadOnly Property PRISAREN_Ntc() As Integer
        Get
            PRISAREN_Ntc = mlngNtc
        End Get
    End Property

    ReadOnly Property PRISAREN_FAD() As Double
        Get
            PRISAREN_FAD = mdblFad
        End Get
    End Property


    ''' <summary>
    ''' Number of saved slots. A successful R, D or H run gives 1 and a failed one 0. A selection
    ''' gives 1 or 2, because DoSelection saves a placeholder in slot 1 before searching.
    ''' </summary>
    ReadOnly Property PRISAREN_OutCount() As Integer
        Get
            PRISAREN_OutCount = mcolOutRows.Count
        End Get
    End Property

    ''' <summary>
    ''' Out properties without an argument read the slot in mintCoilIndex through CoilIndex, which
    ''' raises vbObjectError + 18201 while no slot is current. The overloads taking Index read key
    ''' CStr(Index) directly, so a key that is absent makes the Collection lookup fail.
    ''' </summary>
    ReadOnly Property PRISAREN_OutRows() As Integer
        Get
            PRISAREN_OutRows = mcolOutRows.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutRows(ByVal Index As Integer) As Integer
        Get
            PRISAREN_OutRows = mcolOutRows.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutWr() As Double
        Get
            PRISAREN_OutWr = mcolOutWr.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutWr(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutWr = mcolOutWr.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutTrq20() As Double
        Get
            PRISAREN_OutTrq20 = mcolOutTrq20.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutTrq20(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutTrq20 = mcolOutTrq20.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutSCFM() As Double
        Get
            PRISAREN_OutSCFM = mcolOutSCFM.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutSCFM(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutSCFM = mcolOutSCFM.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutRTLDS() As Double
        Get
            PRISAREN_OutRTLDS = mcolOutRTLDS.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutRTLDS(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutRTLDS = mcolOutRTLDS.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutQcds() As Double
        Get
            PRISAREN_OutQcds = mcolOutQcds.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutQcds(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutQcds = mcolOutQcds.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutQcoil() As Double
        Get
            PRISAREN_OutQcoil = mcolOutQcoil.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutQcoil(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutQcoil = mcolOutQcoil.Item(CStr(Index))
        End Get
    End Property

    ''' <summary>
    ''' The value returns through implicit conversion from the Str text SaveOutputs stored.
    ''' </summary>
    ReadOnly Property PRISAREN_OutNCirc() As Double
        Get
            PRISAREN_OutNCirc = mcolOutNCirc.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutNCirc(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutNCirc = mcolOutNCirc.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutLDB() As Double
        Get
            PRISAREN_OutLDB = mcolOutLDB.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutLDB(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutLDB = mcolOutLDB.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutGLIDEi() As Double
        Get
            PRISAREN_OutGLIDEi = mcolOutGLIDEi.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutGLIDEi(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutGLIDEi = mcolOutGLIDEi.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutFPI() As Integer
        Get
            PRISAREN_OutFPI = mcolOutFPI.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutFPI(ByVal Index As Integer) As Integer
        Get
            PRISAREN_OutFPI = mcolOutFPI.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrcds() As Double
        Get
            PRISAREN_OutDelPrcds = mcolOutDelPrcds.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrcds(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutDelPrcds = mcolOutDelPrcds.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutPrq10() As Double
        Get
            PRISAREN_OutPrq10 = mcolOutPrq10.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutPrq10(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutPrq10 = mcolOutPrq10.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutTrq10() As Double
        Get
            PRISAREN_OutTrq10 = mcolOutTrq10.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutTrq10(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutTrq10 = mcolOutTrq10.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutPrq20() As Double
        Get
            PRISAREN_OutPrq20 = mcolOutPrq20.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutPrq20(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutPrq20 = mcolOutPrq20.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrsc() As Double
        Get
            PRISAREN_OutDelPrsc = mcolOutDelPrsc.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrsc(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutDelPrsc = mcolOutDelPrsc.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrCoil() As Double
        Get
            PRISAREN_OutDelPrCoil = mcolOutDelPrCoil.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutDelPrCoil(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutDelPrCoil = mcolOutDelPrCoil.Item(CStr(Index))
        End Get
    End Property

    ''' <summary>
    ''' For D and H runs the LL and DL sizes are empty strings. Execute clears them before the
    ''' Select, and only the R path and DoSelection set them.
    ''' </summary>
    ReadOnly Property PRISAREN_OutConnLL() As String
        Get
            PRISAREN_OutConnLL = mcolOutConnLL.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnLL(ByVal Index As Integer) As String
        Get
            PRISAREN_OutConnLL = mcolOutConnLL.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnHG() As String
        Get
            PRISAREN_OutConnHG = mcolOutConnHG.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnHG(ByVal Index As Integer) As String
        Get
            PRISAREN_OutConnHG = mcolOutConnHG.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDL() As String
        Get
            PRISAREN_OutConnDL = mcolOutConnDL.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDL(ByVal Index As Integer) As String
        Get
            PRISAREN_OutConnDL = mcolOutConnDL.Item(CStr(Index))
        End Get
    End Property

    ReadOnly Property PRISAREN_OutAPD() As Double
        Get
            PRISAREN_OutAPD = mcolOutAPD.Item(CoilIndex)
        End Get
    End Property

    ReadOnly Property PRISAREN_OutAPD(ByVal Index As Integer) As Double
        Get
            PRISAREN_OutAPD = mcolOutAPD.Item(CStr(Index))
        End Get
    End Property

    ''' <summary>
    ''' With the default iCoil of 0 this counts slot 0. ClearOutCollections fills slot 0 with an
    ''' empty collection, and no run here writes it, so pass 1 or 2 for a result slot.
    ''' </summary>
    ReadOnly Property PRISAREN_OutConnHGListCount(Optional ByVal iCoil As Integer = 0) As Integer
        Get
            PRISAREN_OutConnHGListCount = mcolOutConnHGList(iCoil).Count
        End Get
    End Property

    ''' <summary>
    ''' An iCoil outside 1 to OutCount yields an empty string instead of raising. Index is the text
    ''' key inside that slot's list. Lists written by CopyCol use zero-based keys, and key "0" is
    ''' the entry read as the main connection size.
    ''' </summary>
    ReadOnly Property PRISAREN_OutConnHGList(ByVal iCoil As Integer, ByVal Index As Integer) As String
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnHGList = mcolOutConnHGList(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnHGList = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 for an iCoil outside 1 to OutCount. In slots written by CopyCol, these entries
    ''' carry the same zero-based keys as the connection list of that slot.
    ''' </summary>
    ReadOnly Property PRISAREN_OutConnHGFPM(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnHGFPM = mcolOutConnHGFPM(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnHGFPM = 0
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnHGDelT(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnHGDelT = mcolOutConnHGDelT(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnHGDelT = 0
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDLListCount(Optional ByVal iCoil As Integer = 0) As Integer
        Get
            PRISAREN_OutConnDLListCount = mcolOutConnDLList(iCoil).Count
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDLList(ByVal iCoil As Integer, ByVal Index As Integer) As String
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnDLList = mcolOutConnDLList(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnDLList = ""
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDLFPM(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnDLFPM = mcolOutConnDLFPM(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnDLFPM = 0
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnDLDelT(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnDLDelT = mcolOutConnDLDelT(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnDLDelT = 0
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnLLListCount(Optional ByVal iCoil As Integer = 0) As Integer
        Get
            PRISAREN_OutConnLLListCount = mcolOutConnLLList(iCoil).Count
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnLLList(ByVal iCoil As Integer, ByVal Index As Integer) As String
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnLLList = mcolOutConnLLList(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnLLList = ""
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnLLFPM(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnLLFPM = mcolOutConnLLFPM(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnLLFPM = 0
            End If
        End Get
    End Property

    ReadOnly Property PRISAREN_OutConnLLDelT(ByVal iCoil As Integer, ByVal Index As Integer) As Double
        Get
            If iCoil >= 1 And iCoil <= PRISAREN_OutCount Then
                PRISAREN_OutConnLLDelT = mcolOutConnLLDelT(iCoil).Item(CStr(Index))
            Else
                PRISAREN_OutConnLLDelT = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reading this count first rebuilds the normal-circuit list when it is stale, which also
    ''' refreshes the derived geometry fields. GetValidCircuits adds no errors, so the count covers
    ''' only what VerifyInputs and Execute recorded.
    ''' </summary>
    ReadOnly Property PRISAREN_OutErrors_Count() As Integer
        Get
            'll validate the output collection now and refresh errors collection
            If bNeedCircuits Then
                mcolValidCircuits = GetValidCircuits()
            End If
            PRISAREN_OutErrors_Count = mcolALLErrors.Count
        End Get
    End Property

    ''' <summary>
    ''' Index is a 1-based position, since AddError stores entries without keys.
    ''' </summary>
    ReadOnly Property PRISAREN_OutErrors(ByVal index As Integer) As String
        Get
            PRISAREN_OutErrors = mcolALLErrors.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Index is 1-based. Items are stored as Str text and come back through implicit conversion to
    ''' Integer.
    ''' </summary>
    ReadOnly Property PRISAREN_ValidCircuits(ByVal index As Integer) As Integer
        Get
            If bNeedCircuits Then mcolValidCircuits = GetValidCircuits()
            PRISAREN_ValidCircuits = mcolValidCircuits.Item(index)
        End Get
    End Property

    ReadOnly Property PRISAREN_ValidCircuits_Count() As Integer
        Get
            If bNeedCircuits Then mcolValidCircuits = GetValidCircuits()
            PRISAREN_ValidCircuits_Count = mcolValidCircuits.Count
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the list of circuit counts that ValidCircuitOptions allows for the normal-circuit
    ''' tubes. As a side effect it refreshes SCFM, fin area, face velocity, the surface values, Nt,
    ''' Ntc and the fin adhesion derate.
    ''' </summary>
    Private Function GetValidCircuits() As Collection
        Dim ColValidCircuits As New Collection
        Dim bSurfaceFound As Boolean
        Dim sameEnd As Integer

        ' Recomputed so that the face velocity used to pick the surface reflects the current CFM,
        ' CFMT, EDB and ALTD.
        mdblSCFM = GetSCFM()
        sameEnd = 0
        ' ValidCircuitOptions takes the connection flag as 1 for same-end and 0 for opposite-end
        ' connections.
        If (mblnSameEndConn = True) Then sameEnd = 1
        'calculate fin area
        mdblFA = mdblFinHeight * mdblFinLength / 144

        'Calculate face velocity
        mdblVf = mdblSCFM / mdblFA

        'Get geometry items from the fin-tube data
        bSurfaceFound = FinCalcs.SetFinSurface(mlngTubeOD, mstrFIN_TYPE, mlngRows, mdblVf)
        ' When the surface is found, the coil values are read from FinCalcs.HtAPDRecord1 straight
        ' after SetFinSurface, for this tube OD, fin type, row count and face velocity.
        If bSurfaceFound Then
            mdblSf = FinCalcs.HtAPDRecord1.coil_sface
            mdblDot = FinCalcs.HtAPDRecord1.coil_dot
            ' Example: a 0.5 outside diameter with a 0.016 wall gives 0.5 - 0.032 = 0.468.
            mdblDit = mdblDot - 2 * mdblTubeThickness
            mdblRBE = FinCalcs.HtAPDRecord1.coil_rb

            'Compute the total # tubes
            If PRISAREN_Tubes = 0 Then
                ' Example: 3 rows, a 30 fin height and an Sf of 1.25 give 72 tubes. With 8
                ' subcooling tubes, 64 go to ValidCircuitOptions.
                mlngNt = mlngRows * mdblFinHeight / mdblSf

                'Determine the # tubes in normal circuits
                mlngNtc = mlngNt - mlngScTubes

                'Calculate Valid Circuit Options
                numCirOptions = ValidCircuitOptions(mlngNtc, NcircArray, sameEnd)

                ' ValidCircuitOptions fills NcircArray from index 1 and returns the count into
                ' numCirOptions. GetValidScCircuits, VerifyInputs and DoSelection use the same two
                ' names, so they are read straight after each call.
                For i = 1 To numCirOptions
                    ColValidCircuits.Add(Str(NcircArray(i)))
                Next
            Else
                ' With Tubes given, the user's circuiting is taken as it stands: Ntc subtracts all
                ' subcooling tubes, numCirOptions is set to 1, and the returned collection stays
                ' empty, so ValidCircuits_Count reads 0.
                System.Diagnostics.Debug.Print("Analyze User-entered Circuiting: {0},{1}, {2}, {3}", mlngCircuits, mlngTubes, mlngScCircuits, mlngScTubes)
                mlngNt = mlngRows * mdblFinHeight / mdblSf

                'Determine the # tubes in normal circuits
                mlngNtc = mlngNt - (mlngScCircuits * mlngScTubes)
                numCirOptions = 1
            End If
            'calculate Fin Adhesion Derate Factor
            mdblFad = 1 / FinCalcs.CalcHT(mlngTubeOD, mstrFIN_TYPE, mlngFPI, mlngRows, mdblVf)
        Else
            ' No surface: these geometry values drop to 0, while mdblRBE keeps its earlier value.
            mdblSf = 0 : mdblDot = 0 : mdblDit = 0 : mlngNt = 0 : mlngNtc = 0 : mdblFad = 0
        End If
        ' Cleared in both branches, so a missing-surface result is cached too. Only the setters
        ' that raise the flag, or ClearOutCollections, force another rebuild; changing TubeOD,
        ' FIN_TYPE, FinLength or airflow does not.
        bNeedCircuits = False
        Return ColValidCircuits
    End Function

    ''' <summary>
    ''' Rebuilt from mlngScTubes alone when stale. Index is 1-based, as for ValidCircuits.
    ''' </summary>
    ReadOnly Property PRISAREN_ValidScCircuits(ByVal index As Integer) As Integer
        Get
            If bNeedScCircuits Then mcolValidScCircuits = GetValidScCircuits()
            PRISAREN_ValidScCircuits = mcolValidScCircuits.Item(index)
        End Get
    End Property


    ReadOnly Property PRISAREN_ValidScCircuits_Count() As Integer
        Get
            If bNeedScCircuits Then mcolValidScCircuits = GetValidScCircuits()
            PRISAREN_ValidScCircuits_Count = mcolValidScCircuits.Count
        End Get
    End Property

    ''' <summary>
    ''' Picks the slot the index-free Out properties read. The accepted range is 0 to OutCount, and
    ''' the slots this class writes are keyed "1" and "2".
    ''' </summary>
    WriteOnly Property PRISAREN_SetCoilIndex() As Integer
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > mcolOutRows.Count Then
                Err.Raise(vbObjectError + 18201, "clsCondenser=>CoilIndex", "No Output Available at this Index")
            Else
                mintCoilIndex = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives the current slot as a trimmed key, so 2 becomes "2" where Str alone would give " 2".
    ''' The range check repeats on every read, so a -1 left by ClearOutCollections raises here.
    ''' </summary>
    Private Property CoilIndex() As String
        Get
            If mintCoilIndex < 0 Or mintCoilIndex > mcolOutRows.Count Then
                Err.Raise(vbObjectError + 18201, "clsCondenser=>CoilIndex", "No Output Available at this Index")
            Else
                CoilIndex = Trim(Str(mintCoilIndex))
            End If
        End Get
        Set(ByVal Value As String)
            mintCoilIndex = Val(Value)
        End Set
    End Property

    ''' <summary>
    ''' Lists the circuit counts ValidCircuitOptions allows for mlngScTubes and clears
    ''' bNeedScCircuits. It reads no surface data, so its result does not depend on
    ''' GetValidCircuits.
    ''' </summary>
    Private Function GetValidScCircuits() As Collection
        Dim ColValidCircuits As New Collection
        Dim sameEnd As Integer

        sameEnd = 0
        If (mblnSameEndConn = True) Then sameEnd = 1

        numCirOptions = ValidCircuitOptions(mlngScTubes, NcircArray, sameEnd)
        For i = 1 To numCirOptions
            ColValidCircuits.Add(Str(NcircArray(i)))
        Next
        bNeedScCircuits = False
        Return ColValidCircuits
    End Function

    ''' <summary>
    ''' Runs the chosen calculation and returns 0 on success. It returns -1 when the input checks
    ''' fail; any other failure returns a code mapped in the ErrTrap section, which also adds a
    ''' message to the error collection.
    ''' </summary>
    Function PRISAREN_Execute() As Integer
        Dim retVal As Integer
        Dim LDB As Double
        Dim Qcoil As Double
        Dim APDR As Double
        Dim DelPrcd As Double
        Dim Qcds As Double
        Dim TR20 As Double
        Dim PRq20 As Double
        Dim GLIDEi As Double
        Dim Ntsc As Integer
        Dim Qsub As Double
        Dim Ncsc As Double
        Dim DelPrsc As Double
        Dim TR10 As Double
        Dim PRq10 As Double
        Dim DelPrCoil As Double
        Dim Wr As Double
        Dim RTLDS As Double
        ' New collections on every call. The R path hands them to slot 1 by reference, so the next
        ' Execute creates fresh ones rather than refilling them.
        Dim ColConnHG As New Collection
        Dim ColConnLL As New Collection
        Dim ColConnDL As New Collection
        Dim ColConnHGFPM As New Collection
        Dim ColConnLLFPM As New Collection
        Dim ColConnDLFPM As New Collection
        Dim ColConnHGDelT As New Collection
        Dim ColConnLLDelT As New Collection
        Dim ColConnDLDelT As New Collection

        ' Runtime errors jump to ErrTrap, and nonzero return codes reach the same block by falling
        ' through, so both are turned into numbered errors in one place.
        On Error GoTo ErrTrap
        'clear results
        mdblSCFM = GetSCFM()
        ' Returning -1 here happens before ClearOutCollections, so the previous run's outputs and
        ' slot index stay readable, and the error collection holds only the messages from
        ' PRISAREN_VerifyInputs.
        If PRISAREN_VerifyInputs() = False Then Return (-1)
        ' Also replaces the error collection, which is empty at this point because verification
        ' passed, and marks both circuit lists stale.
        ClearOutCollections() 'clear out the output collections.
        ' Example: a 24 by 48 fin face gives 1152 / 144 = 8. With 2000 SCFM, the face velocity
        ' below is 2000 / 8 = 250.
        mdblFA = mdblFinHeight * mdblFinLength / 144

        'Calculate face velocity
        mdblVf = mdblSCFM / mdblFA

        'Get geometry items from the fin-tube data
        If FinCalcs.SetFinSurface(mlngTubeOD, mstrFIN_TYPE, mlngRows, mdblVf) Then
            ' Only this path reads coil_sr into mdblSr, which RateCondenser and DesuperReheat both
            ' take as input.
            mdblSr = FinCalcs.HtAPDRecord1.coil_sr
            mdblSf = FinCalcs.HtAPDRecord1.coil_sface
            mdblDot = FinCalcs.HtAPDRecord1.coil_dot
            mdblRBE = FinCalcs.HtAPDRecord1.coil_rb
            mdblDit = mdblDot - 2 * mdblTubeThickness

            'Compute the total # tubes
            mlngNt = mlngRows * mdblFinHeight / mdblSf

            'Determine the # tubes in normal circuits
            mlngNtc = mlngNt - mlngScTubes

            ' Only "R", "S", "D" and "H" compute anything. Any other choice, including "O" and the
            ' "C" set at construction, leaves retVal 0, so Execute returns 0 with no saved output.
            ' "D" and "H" set none of these, and a failed "R" leaves them so, so nothing from an
            ' earlier run is saved or kept with them.
            mdblQcds = 0
            mdblPrq10 = 0
            mdblPrq20 = 0
            mdblDelPrCoil = 0
            mstrLLConnSize = ""
            mstrDLConnSize = ""
            Select Case mstrChoice
                Case "R" 'Rate the specified coil..
                    ' RateCondenser takes the coil inputs and derived geometry, returns its
                    ' results through the trailing arguments (locals here) and fills nine
                    ' connection collections. A return of 0 means success.
                    retVal = Condenser.RateCondenser(mlngCondFlow, mlngTubeOD, mstrFIN_TYPE, _
                                     mlngFPI, mlngRows, mdblFinHeight, mdblFinLength, mlngCircuits, _
                                     mlngTubes, mlngDropT, mblnSameEndConn, mdblFFInside, mdblFFOutside, mdblSr, mdblSf, _
                                     mdblDot, mdblDit, mdblRBE, mdblTubeConductivity, _
                                     mdblFinThickness, mdblFinConductivity, mdblSCFM, mdblEDB, mlngRef, mdblVaporTemp, _
                                     mdblCondTemp, mlngScCircuits, mlngScTubes, mstrConnTube, _
                                     LDB, Qcoil, APDR, DelPrcd, Qcds, TR20, PRq20, GLIDEi, Ntsc, Qsub, _
                                     Ncsc, DelPrsc, TR10, PRq10, DelPrCoil, Wr, _
                                     ColConnHG, ColConnLL, ColConnDL, ColConnHGFPM, ColConnLLFPM, ColConnDLFPM, _
                                     ColConnHGDelT, ColConnLLDelT, ColConnDLDelT)

                    ' Results are copied from the locals only on success, so a failed rating
                    ' leaves no partial values in the fields.
                    If retVal = 0 Then
                        mdblLDB = LDB
                        mdblQcoil = Qcoil
                        mdblAPD = APDR
                        mdblDelPrcds = DelPrcd
                        mdblTrq20 = TR20
                        mdblGLIDEi = GLIDEi
                        mdblNtsc = Ntsc
                        mdblQsub = Qsub
                        mdblNcsc = Ncsc
                        mdblDelPrsc = DelPrsc
                        mdblTrq10 = TR10
                        mdblWr = Wr
                        mdblRTLDS = 0
                        mdblQcds = Qcds
                        mdblPrq10 = PRq10
                        mdblPrq20 = PRq20
                        mdblDelPrCoil = DelPrCoil
                        ' Key "0" of each connection collection becomes the single OutConn size.
                        ' The full collections become slot 1 by reference assignment.
                        mstrHGConnSize = ColConnHG.Item("0")
                        mstrLLConnSize = ColConnLL.Item("0")
                        mstrDLConnSize = ColConnDL.Item("0")
                        mcolOutConnHGList(1) = ColConnHG
                        mcolOutConnLLList(1) = ColConnLL
                        mcolOutConnDLList(1) = ColConnDL

                        mcolOutConnHGFPM(1) = ColConnHGFPM
                        mcolOutConnLLFPM(1) = ColConnLLFPM
                        mcolOutConnDLFPM(1) = ColConnDLFPM

                        mcolOutConnHGDelT(1) = ColConnHGDelT
                        mcolOutConnLLDelT(1) = ColConnLLDelT
                        mcolOutConnDLDelT(1) = ColConnDLDelT

                        ' Copies the fields just set into slot 1 and makes slot 1 current.
                        SaveOutputs(1)
                    Else
                        ' On failure the fields are zeroed but no slot is saved, so OutCount stays
                        ' 0. The nonzero code is mapped to an error in ErrTrap.
                        mdblLDB = 0
                        mdblQcoil = 0
                        mdblAPD = 0
                        mdblDelPrcds = 0
                        mdblTrq20 = 0
                        mdblGLIDEi = 0
                        mdblNtsc = 0
                        mdblQsub = 0
                        mdblNcsc = 0
                        mdblDelPrsc = 0
                        mdblTrq10 = 0
                        mdblWr = 0
                        mdblRTLDS = 0
                        mstrHGConnSize = ""
                    End If
                Case "S" 'Size thru Rating a selected coil...
                    ' DoSelection returns 0 even when no coil meets the target, and 1 only after
                    ' it traps a runtime error. The 1 then goes through the same mapping as any
                    ' code below 100.
                    retVal = DoSelection()

                Case "O" 'Specify the output lines from the Rating output
                    'not currently supported

                Case "D"  'Rate the specified Desuperheat coil
                    ' Circuiting comes from mlngCircuits only. mdblWr itself is passed rather than
                    ' a local, so no success branch copies a Wr result.
                    retVal = DesuperReheat(mlngCondFlow, mlngTubeOD, mstrFIN_TYPE, _
                                  mlngFPI, mlngRows, mdblFinHeight, mdblFinLength, mlngCircuits, _
                                  mblnSameEndConn, mdblFFInside, mdblFFOutside, mdblSr, mdblSf, _
                                 mdblDot, mdblDit, mdblRBE, mdblTubeConductivity, _
                                 mdblFinThickness, mdblFinConductivity, mdblSCFM, mdblEDB, mlngRef, mdblVaporTemp, _
                                 mdblCondTemp, mstrConnTube, LDB, Qcoil, APDR, DelPrcd, TR20, _
                                 GLIDEi, Ntsc, Qsub, Ncsc, DelPrsc, TR10, mdblWr, _
                                 RTLDS, ColConnHG, ColConnHGFPM, ColConnHGDelT)

                    ' Only HG connection data is produced here. The LL and DL sizes stay empty
                    ' from the reset above, and their slot-1 lists stay empty from
                    ' ClearOutCollections.
                    If retVal = 0 Then
                        mdblLDB = LDB
                        mdblQcoil = Qcoil
                        mdblAPD = APDR
                        mdblDelPrcds = DelPrcd
                        mdblTrq20 = TR20
                        mdblGLIDEi = GLIDEi
                        mdblNtsc = Ntsc
                        mdblQsub = Qsub
                        mdblNcsc = Ncsc
                        mdblDelPrsc = DelPrsc
                        mdblTrq10 = TR10
                        mdblRTLDS = RTLDS
                        mstrHGConnSize = ColConnHG.Item("0")
                        mcolOutConnHGList(1) = ColConnHG
                        mcolOutConnHGFPM(1) = ColConnHGFPM
                        mcolOutConnHGDelT(1) = ColConnHGDelT
                        SaveOutputs(1)
                    Else
                        ' These two codes get their own message here. Because they are 100 or
                        ' more, ErrTrap also adds the ERROR_EXECUTE_UNKNOWN text, so such a
                        ' failure records two errors.
                        If retVal = 18200 Then AddError(retVal, "Selection Not Possible.")
                        If retVal = 18210 Then AddError(retVal, "Minimum Coil Produces Condensing - Consider Reheat Coil")
                        mdblLDB = 0
                        mdblQcoil = 0
                        mdblAPD = 0
                        mdblDelPrcds = 0
                        mdblTrq20 = 0
                        mdblGLIDEi = 0
                        mdblNtsc = 0
                        mdblQsub = 0
                        mdblNcsc = 0
                        mdblDelPrsc = 0
                        mdblTrq10 = 0
                        mdblWr = 0
                        mdblRTLDS = 0
                        mstrHGConnSize = ""
                    End If

                ' The same DesuperReheat call as for D. H differs in which failure code gets a
                ' message and in recomputing the tube counts after success.
                Case "H"  'Reheat rate coil for minimum tubes...
                    retVal = DesuperReheat(mlngCondFlow, mlngTubeOD, mstrFIN_TYPE,
                                  mlngFPI, mlngRows, mdblFinHeight, mdblFinLength, mlngCircuits,
                                  mblnSameEndConn, mdblFFInside, mdblFFOutside, mdblSr, mdblSf,
                                 mdblDot, mdblDit, mdblRBE, mdblTubeConductivity,
                                 mdblFinThickness, mdblFinConductivity, mdblSCFM, mdblEDB, mlngRef, mdblVaporTemp,
                                 mdblCondTemp, mstrConnTube, LDB, Qcoil, APDR, DelPrcd, TR20,
                                 GLIDEi, Ntsc, Qsub, Ncsc, DelPrsc, TR10, mdblWr,
                                 RTLDS, ColConnHG, ColConnHGFPM, ColConnHGDelT)

                    If retVal = 0 Then
                        mdblLDB = LDB
                        mdblQcoil = Qcoil
                        mdblAPD = APDR
                        mdblDelPrcds = DelPrcd
                        mdblTrq20 = TR20
                        mdblGLIDEi = GLIDEi
                        mdblNtsc = Ntsc
                        mdblQsub = Qsub
                        mdblNcsc = Ncsc
                        mdblDelPrsc = DelPrsc
                        mdblTrq10 = TR10
                        mdblRTLDS = RTLDS
                        'Set Heating Coil Connection size.....
                        mstrHGConnSize = ColConnHG.Item("0")
                        mcolOutConnHGList(1) = ColConnHG
                        mcolOutConnHGFPM(1) = ColConnHGFPM
                        mcolOutConnHGDelT(1) = ColConnHGDelT
                        SaveOutputs(1)
                        ' Recomputed with the same formula used before the Select, from the fields
                        ' as they stand after DesuperReheat.
                        mlngNt = mlngRows * mdblFinHeight / mdblSf

                        'Determine the # tubes in normal circuits
                        mlngNtc = mlngNt - mlngScTubes
                    Else
                        ' As with D, this message is followed by the ERROR_EXECUTE_UNKNOWN text
                        ' added in ErrTrap.
                        If retVal = 18220 Then AddError(retVal, "Selection Not Possible - Alter Conditions")
                        mdblLDB = 0
                        mdblQcoil = 0
                        mdblAPD = 0
                        mdblDelPrcds = 0
                        mdblTrq20 = 0
                        mdblGLIDEi = 0
                        mdblNtsc = 0
                        mdblQsub = 0
                        mdblNcsc = 0
                        mdblDelPrsc = 0
                        mdblTrq10 = 0
                        mdblWr = 0
                        mdblRTLDS = 0
                        mstrHGConnSize = ""
                    End If
            End Select
            ' ERROR_CANT_FIND_SURFACE goes through the same code mapping as a run's return value.
            PRISAREN_Execute = retVal
        Else
            PRISAREN_Execute = ERROR_CANT_FIND_SURFACE
        End If
        ' Success leaves here. Any nonzero code continues into the ErrTrap block.
        If PRISAREN_Execute = 0 Then Exit Function
ErrTrap:
        System.Diagnostics.Debug.Print(VB6.TabLayout("ERROR clsCondenser-Execute()", Err.Number & Err.Description & ""))
        ' A raised error with a positive number becomes ERROR_VB_ERROR plus that number, with the
        ' error's own description. Numbers of 0 or below, including vbObjectError-based ones, take
        ' the Else branch and map the current return value instead.
        If Err.Number > 0 Then
            PRISAREN_Execute = ERROR_VB_ERROR + Err.Number
            AddError(PRISAREN_Execute, Err.Description)
        Else
            Dim errText As String
            ' Codes below 100 index mstrErrors directly. For example, a return of 6 gives "Illegal
            ' Circuiting Specified." and returns ERROR_PRISAREN_ERROR + 6.
            If PRISAREN_Execute < 100 Then
                errText = mstrErrors(PRISAREN_Execute)
                PRISAREN_Execute = ERROR_PRISAREN_ERROR + PRISAREN_Execute
            Else
                ' Larger codes, such as the 18200-range ones from DesuperReheat, are replaced by
                ' ERROR_EXECUTE_UNKNOWN before the same mapping, so the caller never receives the
                ' original code.
                PRISAREN_Execute = ERROR_EXECUTE_UNKNOWN
                errText = mstrErrors(PRISAREN_Execute)
                PRISAREN_Execute = ERROR_PRISAREN_ERROR + PRISAREN_Execute
            End If
            AddError(PRISAREN_Execute, errText)
        End If
    End Function

    ''' <summary>
    ''' Checks geometry, circuiting and operating conditions, adding one numbered message per
    ''' problem, and returns False when any message was added. It uses mdblSCFM as last computed;
    ''' Execute refreshes it first, but a direct call does not. It also resets the error collection
    ''' and overwrites the fin area, face velocity, surface values, conductivities and, on some
    ''' paths, mlngNt and mlngDropT.
    ''' </summary>
    Public Function PRISAREN_VerifyInputs() As Boolean
        Dim bGraphicsCoil As Boolean
        Dim ErrNo As Integer
        Dim ErrString As String
        Dim iEndConnections As Integer

        PRISAREN_VerifyInputs = True

        'Initialize the Error collection
        mcolALLErrors = New Collection

        ' ErrNo carries forward. The airflow and altitude checks below number their errors from
        ' whatever value it holds by then: this base, or the last error number set in the checks
        ' above.
        ErrNo = G_CONDENSER_ERR_BASE

        'calculate fin area
        mdblFA = mdblFinHeight * mdblFinLength / 144

        'Calculate face velocity
        mdblVf = mdblSCFM / mdblFA

        'Get geometry items from the fin-tube data
        iEndConnections = 0
        If (mblnSameEndConn = True) Then iEndConnections = 1
        If FinCalcs.SetFinSurface(mlngTubeOD, mstrFIN_TYPE, mlngRows, mdblVf) Then
            mdblSf = FinCalcs.HtAPDRecord1.coil_sface
            mdblDot = FinCalcs.HtAPDRecord1.coil_dot
            mdblDit = mdblDot - 2 * mdblTubeThickness
            mdblRBE = FinCalcs.HtAPDRecord1.coil_rb

            ' Tubes at 0 means the circuiting is derived, so the face must hold a whole number of
            ' tube positions. With an Sf of 1.5, a fin height of 24 gives 16 and passes, while 25
            ' gives 16.67 and fails with 18010.
            If mlngTubes = 0 Then
                'Check the Fin Height Increment needed per row (like a .25 inch increment for a 1/2 tube)
                'If there is not an integer number of extended surfaces, it must be rejected for coil picture
                bGraphicsCoil = (Int(mdblFinHeight / mdblSf) = mdblFinHeight / mdblSf)
                If Not bGraphicsCoil Then
                    ErrNo = 18010
                    ErrString = "Illegal Fin Height for this tube spacing. (" & VB6.Format(mdblSf, "#.##)")
                    AddError(ErrNo, ErrString)
                End If
                ' The Integer assignment rounds, so 2 rows in the 25 case give 33.33, stored as
                ' 33.
                mlngNt = mlngRows * mdblFinHeight / mdblSf

                If mblnSameEndConn = True Then
                    ' Same-end connections need an even tube total: 3 rows of 15 positions give 45
                    ' and add 18011.
                    If mlngNt Mod 2 <> 0 Then
                        ErrNo = 18011
                        ErrString = "Error - Odd number of Tubes with Same End Connections. (" & VB6.Format(mdblSf, "#.##)")
                        AddError(ErrNo, ErrString)
                    End If
                End If
            End If
            'Verify the inputs from the Rating shell page
            '___________________Begin Verifications______________
            If mstrChoice = "R" Then
                'Check the number of rows supported by the Rating Program
                mlngDropT = 0

                'check for valid number of rows 
                If mlngRows < 1 Or mlngRows > 6 Then
                    ' The row and flow-direction branches are exclusive. Circuiting is checked
                    ' only in the final Else, so a row error skips every circuiting check.
                    ErrNo = 18012
                    ErrString = "Illegal Number of Rows Specified"
                    AddError(ErrNo, ErrString)
                ElseIf mlngCondFlow = CC_CROSSFLOW And mlngRows > 3 Then
                    ErrNo = 18013
                    ErrString = "Rows must be <= 3 for CROSSFLOW Coils"
                    AddError(ErrNo, ErrString)
                ElseIf mlngCondFlow = CC_COUNTERFLOW And mlngRows < 3 Then
                    ErrNo = 18014
                    ErrString = "Rows must be >= 3 for COUNTERFLOW Coils"
                    AddError(ErrNo, ErrString)
                Else
                    'Verify the circuiting ... this is an option...
                    mlngNt = mlngRows * mdblFinHeight / mdblSf

                    ' With Tubes given, tubes per circuit must suit the connection side, and the
                    ' dropped tubes must lie between 0 and 5% of the total.
                    If mlngTubes <> 0 Then
                        If mblnSameEndConn = True Then
                            If (mlngTubes Mod 2 <> 0 Or mlngScTubes Mod 2 <> 0) Then
                                ErrNo = 18015
                                ErrString = "Tubes per Circuit must be EVEN for Same End Connections."
                                AddError(ErrNo, ErrString)
                            End If
                        Else
                            ' Opposite-end connections need an odd number of tubes per circuit. A
                            ' subcooling tube count of 0 is accepted here.
                            If mlngTubes Mod 2 = 0 Or (mlngScTubes Mod 2 = 0 And mlngScTubes <> 0) Then
                                ErrNo = 18016
                                ErrString = "Tubes per Circuit must be ODD for Opposite End Connections."
                                AddError(ErrNo, ErrString)
                            End If
                        End If

                        ' Example: Nt 64 with 10 circuits of 6 tubes and no subcooling drops 4
                        ' tubes. Since 4 is above 64 * 0.05 = 3.2, 18018 is added. With 11
                        ' circuits of 6, 66 exceeds 64 and 18017 is added instead.
                        mlngDropT = mlngNt - ((mlngCircuits * mlngTubes) + (mlngScCircuits * mlngScTubes))
                        If mlngDropT < 0 Then
                            ErrNo = 18017
                            ErrString = "User-specified Circuiting exceeds total Coil Tubes."
                            AddError(ErrNo, ErrString)
                        ElseIf mlngDropT > mlngNt * 0.05 Then
                            ErrNo = 18018
                            ErrString = "Dropped Tubes (" & Trim(Str(mlngDropT)) & ") exceeds 5% of Total Tubes (" & Trim(Str(mlngNt)) & ")."
                            AddError(ErrNo, ErrString)
                        End If
                    Else
                        'Calculate # tubes in normal circuits...
                        'To accomodate dropped returns....
                        mlngNtc = mlngNt - mlngScTubes
                        'make sure has valid circuiting....

                        numCirOptions = ValidCircuitOptions(mlngNtc, NcircArray, iEndConnections)
                        ' currentNcirc starts True and turns False only when mlngCircuits matches
                        ' an allowed count, so True after the loop means the requested circuiting
                        ' is not allowed.
                        Dim currentNcirc As Boolean = True

                        For i = 1 To numCirOptions
                            If (mlngCircuits = NcircArray(i)) Then
                                currentNcirc = False
                                Exit For
                            End If
                        Next
                        If currentNcirc = True Then
                            ErrNo = 18019
                            ErrString = "Illegal Circuiting Specified."
                            AddError(ErrNo, ErrString)
                        End If
                    End If
                End If
            End If
        Else
            'Cannot find Geometry for the selected Fin-Tube type.
            ErrNo = 18020
            ' A missing surface skips every geometry and circuiting check above, but the
            ' operating-condition checks below still run.
            ErrString = "Cannot find Fin Surface for " & VB6.Format(mlngTubeOD, "#") & mstrFIN_TYPE & _
                        " with " & VB6.Format(mlngRows, "## Rows")
            AddError(ErrNo, ErrString)
        End If

        'Verify CFM
        ErrNo = ErrNo + 20
        ' Both airflow checks test mdblSCFM against the same 1 to 999999 range. An out-of-range
        ' airflow therefore adds two messages, numbered 20 and 30 above the carried ErrNo.
        If (mdblSCFM < 1 Or mdblSCFM > 999999) Then
            AddError(ErrNo, "Airflow out of Range ")
        End If
        ErrNo = ErrNo + 10

        'Verify SCFM
        If (mdblSCFM < 1 Or mdblSCFM > 999999) Then
            AddError(ErrNo, "Airflow out of Range ")
        End If
        ' Altitude errors are numbered 40 above the carried ErrNo. A valid altitude runs from -500
        ' up to, but not including, 9999.
        ErrNo = ErrNo + 10

        'Verify ALTD
        If ((mdblALTD < -500) Or (mdblALTD >= 9999)) Then
            AddError(ErrNo, "Invalid Altitude.")
        End If

        'Verify EDB
        ErrNo = 18101
        ' From here on, fixed numbers replace the carried one. Entering air must be at least 30
        ' and below the condensing temperature, so this check also depends on CondTemp.
        If ((mdblEDB < 30) Or (mdblEDB >= mdblCondTemp)) Then
            AddError(ErrNo, "Invalid Entering Air Temperature. Range " & VB6.Format(30, "#0.00") & " - Condensing temp.")
        End If

        'check target capacity
        ErrNo = 18102
        ' Target capacity is checked only for the Size choice, and must be above 0 and at most
        ' 499999; 0 is taken when a TargetLDB above EDB is given instead.
        If (mstrChoice = "S") Then
            If ((mdblTargetCapacity < 0) Or (mdblTargetCapacity = 0 And mdblTargetLDB <= mdblEDB) Or (mdblTargetCapacity > 499999)) Then
                'out of range
                AddError(ErrNo, "Invalid Requested Capacity.")
            End If
        End If
        'Verify Condensing Temp
        ErrNo = 18103
        ' The condensing range is 70 to 160 inclusive.
        If ((mdblCondTemp < 70) Or (mdblCondTemp > 160)) Then
            AddError(ErrNo, "Invalid Condensing Temperature... range " & VB6.Format(70, "#0.00") & " - " & VB6.Format(160, "#0.00"))
        End If

        'Verify Vapor Temp
        ErrNo = 18104
        ' The vapor temperature must exceed the condensing temperature and be at most 250, so the
        ' message shows the current condensing value as its lower bound.
        If ((mdblVaporTemp <= mdblCondTemp) Or (mdblVaporTemp > 250)) Then
            AddError(ErrNo, "Invalid Vapor temp Temperature... range " & VB6.Format(mdblCondTemp, "#0.00") & " - " & VB6.Format(250, "#0.00"))
        End If
        'Verify the Tube and Fin Conductivities
        ErrNo = 18105
        ' Looked up again so the check uses the current OD, material and thickness, whatever order
        ' the setters ran in. A 0 result is reported as illegal.
        mdblTubeConductivity = FinCalcs.SetConductivity("T", mlngTubeOD, mstrTubeMatl, mdblTubeThickness, "")
        If mdblTubeConductivity = 0 Then
            AddError(ErrNo, "Illegal Tube Material, Thickness or Conductivity.")
        End If

        mdblFinConductivity = FinCalcs.SetConductivity("F", mlngTubeOD, mstrFinMatl, mdblFinThickness, "")
        ErrNo = 18106
        If mdblFinConductivity = 0 Then
            AddError(ErrNo, "Illegal Fin Material, Thickness or Conductivity.")
        End If

        ' False when any check added a message. The messages stay readable through
        ' PRISAREN_OutErrors.
        If mcolALLErrors.Count > 0 Then PRISAREN_VerifyInputs = False
    End Function

    ''' <summary>
    ''' Sets input defaults, empty outputs and the error text table, then loads the fin-tube data.
    ''' String fields assigned 0 hold "0" under Option Strict Off. mstrChoice is assigned twice and
    ''' the second assignment wins.
    ''' </summary>
    Private Sub Initialize_Class()
        'calculation of condenser
        mlngTubeOD = 0
        mdblALTD = 0
        mdblCFM = 0
        mstrCFMT = "A"
        mstrChoice = "R"
        mdblEDB = 0
        mstrFIN_TYPE = 0
        mdblFinHeight = 0
        mdblFinLength = 0
        mstrFinMatl = 0
        mdblFinThickness = 0
        mlngFPI = 0
        mdblLDB = 0
        mlngRows = 0
        mlngCircuits = 0
        mlngTubes = 0
        mlngDropT = 0
        mlngScCircuits = 0
        mlngScTubes = 0
        mdblVaporTemp = 0
        mstrTubeMatl = 0
        mdblTubeThickness = 0
        mdblFFInside = 0
        mdblFFOutside = 0
        mstrChoice = "C"
        mstrConnTube = ""

        ClearOutCollections()
        ' SetErrorStrings fills the table that Execute's mapping reads. The count from
        ' FinCalcs.ReadFinsTubes is stored in gNumFinTubes on every construction.
        SetErrorStrings()
        'call suroutine to initizlize record
        gNumFinTubes = FinCalcs.ReadFinsTubes
    End Sub

    Public Sub New()
        Initialize_Class()
    End Sub

    ''' <summary>
    ''' Replaces every output collection, and every slot of the connection arrays, with a new empty
    ''' one. Collections a caller already holds keep their contents but are no longer reachable
    ''' here. Also resets the errors, sets the current slot to -1 and marks both circuit lists
    ''' stale.
    ''' </summary>
    Private Sub ClearOutCollections()
        Dim i As Integer
        mcolOutRows = New Collection
        mcolOutFPI = New Collection
        mcolOutNCirc = New Collection
        mcolOutLDB = New Collection
        mcolOutSCFM = New Collection
        mcolOutQcds = New Collection
        mcolOutQcoil = New Collection
        mcolOutAPD = New Collection
        mcolOutDelPrcds = New Collection
        mcolOutPrq10 = New Collection
        mcolOutTrq10 = New Collection
        mcolOutPrq20 = New Collection
        mcolOutDelPrsc = New Collection
        mcolOutDelPrCoil = New Collection
        mcolOutTrq20 = New Collection
        mcolOutGLIDEi = New Collection
        mcolOutQsub = New Collection
        mcolOutWr = New Collection
        mcolOutRTLDS = New Collection
        mcolOutConnHG = New Collection
        mcolOutConnLL = New Collection
        mcolOutConnDL = New Collection
        ' Slots 0 to MAXCOILS each get a collection, so the list readers never meet Nothing for a
        ' slot in range.
        For i = 0 To MAXCOILS
            mcolOutConnHGList(i) = New Collection
            mcolOutConnLLList(i) = New Collection
            mcolOutConnDLList(i) = New Collection
            mcolOutConnHGFPM(i) = New Collection
            mcolOutConnLLFPM(i) = New Collection
            mcolOutConnDLFPM(i) = New Collection
            mcolOutConnHGDelT(i) = New Collection
            mcolOutConnLLDelT(i) = New Collection
            mcolOutConnDLDelT(i) = New Collection
        Next
        mcolALLErrors = New Collection
        ' -1 makes the index-free Out properties raise until SaveOutputs records a slot.
        mintCoilIndex = -1
        bNeedCircuits = True
        bNeedScCircuits = True
    End Sub


    ''' <summary>
    ''' Searches rows 1 to 6, the allowed circuit counts and FPI from 14 down to 6 for a coil whose
    ''' capacity reaches the target, rating each candidate with Condenser.RateCondenser. Slot 1 gets
    ''' the coil that meets the target, or a zero placeholder when none does. Slot 2 gets the
    ''' highest-capacity coil that fell short. The class fields end holding the last coil rated
    ''' successfully.
    ''' </summary>
    Private Function DoSelection() As Integer
        Dim RatedQ As Double
        Dim q As Double
        Dim qmax As Double
        Dim fpi As Integer
        Dim totalTubes As Integer
        Dim sameEnd As Integer
        Dim ValidNcirc As Integer
        Dim Ncirc As Integer
        Dim BestNcirc As Integer
        Dim rows As Integer
        Dim ValidCoil As Boolean
        Dim COND_FLOW As Integer
        Dim DelPrCoil As Double
        Dim DelPrcd As Double
        Dim Wr As Double
        Dim LDB As Double
        Dim TargetLDB As Double
        Dim TR20 As Double
        Dim PRq10 As Double
        Dim PRq20 As Double

        Dim DelPrsc As Double
        Dim TR10 As Double
        Dim GLIDEi As Double
        Dim Ntsc As Integer
        Dim Qsub As Double
        Dim Ncsc As Double
        Dim Qcoil As Double
        Dim Qcds As Double
        Dim retVal As Integer
        Dim APDR As Double
        Dim RTLDS As Double

        Dim ColConnHG As New Collection
        Dim ColConnLL As New Collection
        Dim ColConnDL As New Collection
        Dim ColConnHGFPM As New Collection
        Dim ColConnLLFPM As New Collection
        Dim ColConnDLFPM As New Collection
        Dim ColConnHGDelT As New Collection
        Dim ColConnLLDelT As New Collection
        Dim ColConnDLDelT As New Collection

        ' A trapped error returns 1, keeping whatever slots were saved so far.
        On Error GoTo ErrTrap

        'clear output collection...
        ClearOutCollections()

        'Size the coil that fits in a specified Size Cabinet and 
        'Provide result of LDB for highest coil that fits within cabinet
        RatedQ = mdblTargetCapacity
        TargetLDB = mdblTargetLDB

        ' With no target capacity, the target becomes the sensible heat needed to lift the air to
        ' TargetLDB: (TargetLDB - EDB) * SCFM * 4.5 * CPA. For example, 2000 SCFM going from 70
        ' to 100 gives 30 * 2000 * 1.0935 = 65,610.
        If RatedQ = 0 Then
            RatedQ = (TargetLDB - mdblEDB) * (mdblSCFM * 4.5 * CPA)
        End If

        'Set Same End Connection flag
        If mblnSameEndConn = True Then
            sameEnd = 1
        Else
            sameEnd = 0
        End If
        '
        'Initialize...set variables to 0
        'No LDB, CFM, APD, etc.
        mlngRows = 0
        ' The caller's Rows, FPI and Circuits are cleared here and later replaced by the selected
        ' coil's values, so after a selection these properties report the result, not the request.
        mlngFPI = 0
        mlngCircuits = 0
        mdblLDB = 0
        mdblQcoil = 0
        mdblAPD = 0
        mdblDelPrcds = 0
        mdblTrq20 = 0
        mdblGLIDEi = 0
        mdblNtsc = 0
        mdblQsub = 0
        mdblNcsc = 0
        mdblDelPrsc = 0
        mdblTrq10 = 0
        mdblWr = 0
        mdblRTLDS = 0

        ' Saves a placeholder in slot 1, so OutCount is at least 1, and a later mcolOutQcoil.Count
        ' above 1 means slot 2 exists. If no coil meets the target, slot 1 keeps these zeros.
        SaveOutputs(1)

        ' q is raised only when a coil meets RatedQ, and that ends the row loop once the current
        ' row's FPI search finishes.
        q = 0
        rows = 0

        ' rows runs from 1 to 6. The loop ends as soon as a coil at some row count meets RatedQ,
        ' so fewer rows win over more rows.
        Do While q < RatedQ And rows < 6
            ' The fins per inch start at 14 and step down toward 6.
            fpi = 14
            ' Reset for each row count, so every row count gets its own FPI search starting at 14.
            ValidCoil = False
            rows = rows + 1
            ' For example 2 rows with a 24 in fin height and 1.5 in tube spacing give 32 tubes.
            ' The Integer assignment rounds rather than truncates.
            totalTubes = rows * mdblFinHeight / mdblSf

            ' Determine valid flow direction
            'Cross Flow Conds. allowed for Up to 3 Rows.
            COND_FLOW = CROSSFLOW
            ' 1 and 2 rows rate as crossflow, and 3 rows and up rate as counterflow.
            If rows > 2 Then COND_FLOW = COUNTERFLOW

            ' No rating has failed yet, so the next pass steps FPI down.
            retVal = 0
            'set Qtheir accum. to 0
            qmax = 0
            ' 0 marks the first sweep over all circuit counts. Afterwards it holds the fixed
            ' BestNcirc, or -1 when nothing rated.
            ValidNcirc = 0

            ' The first pass through this loop rates every valid circuit count at 14 FPI and keeps
            ' the highest-capacity one as BestNcirc. Later passes keep that circuit count and step
            ' FPI down while the coil still meets RatedQ, so slot 1 ends up holding the lowest FPI
            ' that still meets the target. The loop stops when a rating falls short or fails
            ' (ValidCoil), when FPI reaches 6, or when no circuit option exists.
            Do While ValidNcirc = 0 Or Not ValidCoil

                ' BestNcirc restarts at 0 on each pass. Only a successful rating with more
                ' capacity than qmax, or the fixed-count branch below, sets it.
                BestNcirc = 0
                'Get Valid Circuit Options..need to do a CALL to get new circuit option.....
                numCirOptions = ValidCircuitOptions(totalTubes, NcircArray, sameEnd)
                ' The options depend only on totalTubes and sameEnd, so each pass for one row
                ' count gets the same list. With no options, the Else below abandons this row
                ' count.
                If numCirOptions > 0 Then

                    For i = 1 To numCirOptions

                        'Check Each valid Circuit Combo for G.T. 5 F DelT
                        Ncirc = NcircArray(i)

                        'Get new output values..row, fpi and ncirc
                        If ValidNcirc <> 0 Then
                            ' After the first sweep only BestNcirc is rated, once per pass of this
                            ' Do. FPI drops by one only when the previous rating succeeded; after a
                            ' sweep whose last rating was not BestNcirc it is rated at the same FPI.
                            Ncirc = ValidNcirc
                            'no need to reject fpi 14
                            If retVal = 0 Then fpi = fpi - 1
                        End If

                        ' 0 means the rating succeeded. The next pass uses it to decide whether to
                        ' lower FPI.
                        retVal = Condenser.RateCondenser(COND_FLOW, mlngTubeOD, mstrFIN_TYPE, fpi, rows, mdblFinHeight, _
                                            mdblFinLength, Ncirc, mlngTubes, mlngDropT, mblnSameEndConn, mdblFFInside, mdblFFOutside, mdblSr, _
                                            mdblSf, mdblDot, mdblDit, mdblRBE, mdblTubeConductivity, mdblFinThickness, _
                                            mdblFinConductivity, mdblSCFM, mdblEDB, mlngRef, mdblVaporTemp, mdblCondTemp, _
                                            mlngScCircuits, mlngScTubes, mstrConnTube, LDB, Qcoil, APDR, DelPrcd, Qcds, TR20, _
                                            PRq20, GLIDEi, Ntsc, Qsub, Ncsc, DelPrsc, TR10, PRq10, DelPrCoil, Wr, _
                                            ColConnHG, ColConnLL, ColConnDL, ColConnHGFPM, ColConnLLFPM, ColConnDLFPM, _
                                            ColConnHGDelT, ColConnLLDelT, ColConnDLDelT)

                        ' Every successful rating overwrites the class fields and connection
                        ' sizes, even when it is not the best so far.
                        If retVal = 0 Then
                            'One coil has successful rating at this row/fpi/Circuits combination... Save results!
                            'save row, fpi, ncirc, ldb, qcoil, apd, delprcd, trq20, 
                            'glide, ntsc, qsub, ncsc, delprsc, trq10, prq20, prq10, 
                            'delprcoil for this row-fpi-ncirc combo...save. Also Wr,
                            'Connection size and ssc data...
                            mlngRows = rows            ' row #.....
                            mlngFPI = fpi              'Current FPI
                            mlngCircuits = Ncirc       ' # circuits
                            mdblLDB = LDB              'Leaving Dry Bulb Temp
                            mdblQcoil = Qcoil          'Coil capacity
                            mdblQcds = Qcds
                            mdblAPD = APDR             'Air Pressure Drop
                            mdblDelPrcds = DelPrcd     'Condensing Pressure Drop
                            mdblTrq20 = TR20           'Refrig Temp at end of condensing section
                            mdblGLIDEi = GLIDEi        'Condensing Glide ..in
                            mdblNtsc = Ntsc            'Subcooling tubes needed
                            mdblQsub = Qsub            'Subcooler capacity
                            mdblNcsc = Ncsc            'Circuits in subcooling
                            mdblDelPrsc = DelPrsc      'Subcooler Pr. Drop
                            mdblTrq10 = TR10           'Refrig Temp at end of subcooler
                            mdblWr = Wr                'Determine Refrigerant Flow
                            mdblRTLDS = RTLDS
                            mdblPrq10 = PRq10          'Refrig Press. at end of subcooler
                            mdblPrq20 = PRq20          'Refrig Press. at end of condensing section
                            mdblDelPrCoil = DelPrCoil  'Condensing Coil Press Drop
                            mstrHGConnSize = ColConnHG.Item("0")
                            mstrLLConnSize = ColConnLL.Item("0")
                            mstrDLConnSize = ColConnDL.Item("0")
                            ' During the first sweep, qmax is the best capacity so far at 14 FPI.
                            ' A tie keeps the earlier circuit count, because the test is strictly
                            ' greater.
                            If Qcoil > qmax Then

                                qmax = Qcoil              'look for highest capacity coil...
                                BestNcirc = Ncirc

                            End If
                        End If
                        System.Diagnostics.Debug.Print(VB6.TabLayout("RateCondenser -            CondType;Rows;fpi;ncirc,ldb;qcoil = " &
                                                      COND_FLOW & " " & rows & " " & fpi & " " & Ncirc,
                                                      Bessel.RFormat(LDB, 8, 2) & Bessel.RFormat(Qcoil, 8, 0)))  'check ncirc
                        ' Once a circuit count is fixed, only one rating is made per pass, and its
                        ' capacity is taken as qmax whether or not that rating succeeded. A failed
                        ' rating ends the search at this row count.
                        If ValidNcirc <> 0 Then
                            ' Exit For stops after this single rating, so in passes after the
                            ' first, the rest of the options list is never rated.
                            qmax = Qcoil
                            BestNcirc = Ncirc
                            If retVal <> 0 Then ValidCoil = True
                            Exit For
                        End If
                    Next
                    System.Diagnostics.Debug.Print(VB6.TabLayout("RateCondenser -    CondType;Rows;fpi;ncirc,ldb;qcoil         = " &
                                                               COND_FLOW & " " & rows & " " & fpi & " " & Ncirc,
                                                               Bessel.RFormat(LDB, 8, 2) & Bessel.RFormat(Qcoil, 8, 0)))
                    ' After a sweep, BestNcirc becomes the fixed circuit count for the later
                    ' passes at this row count.
                    ValidNcirc = BestNcirc
                    ' When no circuit count rated at all, -1 moves on to the next row count.
                    If ValidNcirc = 0 Then
                        ValidNcirc = -1
                        ValidCoil = True
                    End If
                    ' The fields and connection lists hold the last coil rated. When that is not
                    ' BestNcirc, BestNcirc is rated again at this FPI before anything is saved.
                    If ValidNcirc > 0 And Ncirc <> ValidNcirc Then
                        ' retVal -1 makes the next pass skip the FPI decrement, and Continue Do
                        ' skips the saving below, so nothing from this sweep is saved until
                        ' BestNcirc has been rated again.
                        retVal = -1
                        Continue Do
                    End If

                    ' Short of the target. ValidCoil ends the FPI search at this row count, and
                    ' the outer loop then tries another row count unless q already met RatedQ.
                    If qmax < RatedQ Then
                        If retVal = 0 Then
                            ' Count stays at 1, from the slot-1 placeholder, until slot 2 is first
                            ' saved, so the first short coil always fills slot 2.
                            If Not mcolOutQcoil.Count > 1 Then
                                'we do not yet have a first coil to back-up to
                                CopyCol(mcolOutConnHGList(2), ColConnHG)
                                CopyCol(mcolOutConnLLList(2), ColConnLL)
                                CopyCol(mcolOutConnDLList(2), ColConnDL)
                                CopyCol(mcolOutConnHGFPM(2), ColConnHGFPM)
                                CopyCol(mcolOutConnLLFPM(2), ColConnLLFPM)
                                CopyCol(mcolOutConnDLFPM(2), ColConnDLFPM)
                                CopyCol(mcolOutConnHGDelT(2), ColConnHGDelT)
                                CopyCol(mcolOutConnLLDelT(2), ColConnLLDelT)
                                CopyCol(mcolOutConnDLDelT(2), ColConnDLDelT)
                                SaveOutputs(2)
                            Else
                                ' Slot 2 is replaced only by a higher capacity. Val reads the Str
                                ' text stored by SaveOutputs.
                                If (qmax > Val(mcolOutQcoil("2"))) Then
                                    CopyCol(mcolOutConnHGList(2), ColConnHG)
                                    CopyCol(mcolOutConnLLList(2), ColConnLL)
                                    CopyCol(mcolOutConnDLList(2), ColConnDL)
                                    CopyCol(mcolOutConnHGFPM(2), ColConnHGFPM)
                                    CopyCol(mcolOutConnLLFPM(2), ColConnLLFPM)
                                    CopyCol(mcolOutConnDLFPM(2), ColConnDLFPM)
                                    CopyCol(mcolOutConnHGDelT(2), ColConnHGDelT)
                                    CopyCol(mcolOutConnLLDelT(2), ColConnLLDelT)
                                    CopyCol(mcolOutConnDLDelT(2), ColConnDLDelT)
                                    SaveOutputs(2)
                                End If
                            End If
                            ValidCoil = True
                        End If
                    Else
                        ' Meets the target, so slot 1 is overwritten with this coil. q takes its
                        ' capacity, which ends the row loop after this row's FPI search. The next
                        ' pass lowers FPI by one and may overwrite slot 1 again, or, if that coil
                        ' falls short, may send it to slot 2.
                        CopyCol(mcolOutConnHGList(1), ColConnHG)
                        CopyCol(mcolOutConnLLList(1), ColConnLL)
                        CopyCol(mcolOutConnDLList(1), ColConnDL)
                        CopyCol(mcolOutConnHGFPM(1), ColConnHGFPM)
                        CopyCol(mcolOutConnLLFPM(1), ColConnLLFPM)
                        CopyCol(mcolOutConnDLFPM(1), ColConnDLFPM)
                        CopyCol(mcolOutConnHGDelT(1), ColConnHGDelT)
                        CopyCol(mcolOutConnLLDelT(1), ColConnLLDelT)
                        CopyCol(mcolOutConnDLDelT(1), ColConnDLDelT)
                        SaveOutputs(1)
                        q = qmax

                    End If
                    ' 6 is the lowest FPI tried, since this check follows the rating at that FPI.
                    If fpi = 6 Then
                        ValidCoil = True
                    End If

                Else    'no valid circuits - coil too small
                    ' No circuit options for this tube count: -1 and ValidCoil end the FPI search,
                    ' and the row loop moves on.
                    ValidNcirc = -1
                    ValidCoil = True
                End If
            Loop
            System.Diagnostics.Debug.Print(VB6.TabLayout("RateCondenser - CondType;Rows;fpi;ncirc,ldb;qcoil" & COND_FLOW & " " & rows & " " & fpi & " " & Ncirc, Bessel.RFormat(LDB, 8, 2) & Bessel.RFormat(Qcoil, 8, 0)))
        Loop
        ' Returns 0 whether or not q reached RatedQ. The caller tells the cases apart by the slot
        ' contents; for example, slot 1 still holds 0 rows when nothing met the target.
        Return 0
ErrTrap:
        System.Diagnostics.Debug.Print(VB6.TabLayout("Error in DoSelection()", Err.Number & Err.Description))
        Return 1

    End Function

    ''' <summary>
    ''' Copies the current scalar fields and connection sizes into every output collection under the
    ''' slot key, replacing the slot if it already exists, and makes that slot current. Values are
    ''' stored as Str text, so a Qcoil of 12345.6 is kept as " 12345.6".
    ''' </summary>
    Private Sub SaveOutputs(ByRef Index As Integer)
        ' Resume Next skips a failing Remove or Add and carries on with the remaining statements,
        ' so mintCoilIndex is still set at the end.
        On Error GoTo ErrTrap
        Dim strKey As String
        ' Trim drops the leading space Str gives positive numbers, so slot 1 gets key "1".
        strKey = Trim(Str(Index))
        ' Only mcolOutRows is tested. The other collections hold the same keys because only this
        ' method adds to them.
        If mcolOutRows.Contains(strKey) Then
            ' Collection.Add raises on a duplicate key, so an existing slot is removed from each
            ' collection before it is added again.
            mcolOutRows.Remove(strKey)
            mcolOutFPI.Remove(strKey)
            mcolOutNCirc.Remove(strKey)
            mcolOutLDB.Remove(strKey)
            mcolOutSCFM.Remove(strKey)
            mcolOutQcds.Remove(strKey)
            mcolOutQcoil.Remove(strKey)
            mcolOutAPD.Remove(strKey)
            mcolOutDelPrcds.Remove(strKey)
            mcolOutPrq10.Remove(strKey)
            mcolOutTrq10.Remove(strKey)
            mcolOutPrq20.Remove(strKey)
            mcolOutDelPrsc.Remove(strKey)
            mcolOutDelPrCoil.Remove(strKey)
            mcolOutTrq20.Remove(strKey)
            mcolOutGLIDEi.Remove(strKey)
            mcolOutQsub.Remove(strKey)
            mcolOutWr.Remove(strKey)
            mcolOutRTLDS.Remove(strKey)
            mcolOutConnHG.Remove(strKey)
            mcolOutConnLL.Remove(strKey)
            mcolOutConnDL.Remove(strKey)
        End If
        System.Diagnostics.Debug.Print("=========== SaveOutputs(" & strKey & ") ==========" & _
                                       Bessel.RFormat(mdblLDB, 8, 2) & Bessel.RFormat(mdblQcoil, 8, -1) _
                                       & Bessel.RFormat(mlngRows, 4, 0) & Bessel.RFormat(mlngFPI, 5, 0) _
                                       & Bessel.RFormat(mlngCircuits, 5, 0))

        mcolOutRows.Add(Str(mlngRows), strKey)
        mcolOutFPI.Add(Str(mlngFPI), strKey)
        mcolOutNCirc.Add(Str(mlngCircuits), strKey)
        mcolOutLDB.Add(Str(mdblLDB), strKey)
        mcolOutSCFM.Add(Str(mdblSCFM), strKey)
        mcolOutQcds.Add(Str(mdblQcds), strKey)
        mcolOutQcoil.Add(Str(mdblQcoil), strKey)
        mcolOutAPD.Add(Str(mdblAPD), strKey)
        mcolOutDelPrcds.Add(Str(mdblDelPrcds), strKey)
        mcolOutPrq10.Add(Str(mdblPrq10), strKey)
        mcolOutTrq10.Add(Str(mdblTrq10), strKey)
        mcolOutPrq20.Add(Str(mdblPrq20), strKey)
        mcolOutDelPrsc.Add(Str(mdblDelPrsc), strKey)
        mcolOutDelPrCoil.Add(Str(mdblDelPrCoil), strKey)
        mcolOutTrq20.Add(Str(mdblTrq20), strKey)
        mcolOutGLIDEi.Add(Str(mdblGLIDEi), strKey)
        mcolOutQsub.Add(Str(mdblQsub), strKey)
        mcolOutWr.Add(Str(mdblWr), strKey)
        mcolOutRTLDS.Add(Str(mdblRTLDS), strKey)
        mcolOutConnLL.Add(mstrLLConnSize, strKey)
        mcolOutConnDL.Add(mstrDLConnSize, strKey)
        mcolOutConnHG.Add(mstrHGConnSize, strKey)
        ' The slot just saved becomes the one read by the index-free Out properties.
        mintCoilIndex = Index
        Exit Sub

ErrTrap:
        Resume Next
    End Sub

    ''' <summary>
    ''' Execute indexes this table with codes below 100 and with ERROR_EXECUTE_UNKNOWN; any other
    ''' index in range yields an empty message.
    ''' </summary>
    Private Sub SetErrorStrings()
        mstrErrors(0) = "Success"
        mstrErrors(1) = "Exceeded Max RefPD/Temp difference"
        mstrErrors(2) = "Illegal Refrigerant"
        mstrErrors(3) = "Face Velocity Out of Range"
        mstrErrors(4) = "Illegal COILTYPE (Counter or Cross Flow only.)"
        mstrErrors(5) = "Illegal Rows for Counter or Cross flow coil."
        mstrErrors(6) = "Illegal Circuiting Specified."
        mstrErrors(7) = "Cannot find Fin Surface."
        mstrErrors(8) = "Unknown Execute Error."
    End Sub

    ''' <summary>
    ''' Example: errNo 18012 gives "18012 - Illegal Number of Rows Specified", and a code of 42 is
    ''' padded to "00042". Entries carry no key, so they are read by position. Nothing is added
    ''' while the collection is Nothing.
    ''' </summary>
    Private Sub AddError(ByRef errNo As Integer, ByRef errString As String)
        If Not mcolALLErrors Is Nothing Then
            mcolALLErrors.Add(VB6.Format(errNo, "00000") & " - " & errString)
        End If
    End Sub

    ''' <summary>
    ''' Returns CFM unchanged when CFMT is "S". Otherwise it scales actual airflow by 530 over (460
    ''' + EDB) and by the altitude factor. Examples: 2000 CFM at EDB 70 and altitude 0 stays 2000.
    ''' At EDB 95 it becomes 2000 * 530 / 555, about 1910. At EDB 70 and altitude 5000, (1 -
    ''' 0.034377) ^ 5.2559 is about 0.832, giving about 1664.
    ''' </summary>
    Private Function GetSCFM() As Double
        ' Check to determine the airflow is STD or ACTUAL
        '______________________________________________________
        If mstrCFMT = "S" Then
            Return mdblCFM
        Else
            'CFM is ACTUAL - Convert to SCFM
            Return (mdblCFM * (530 / (460 + mdblEDB) * ((1 - (0.0000068754 * mdblALTD)) ^ 5.2559)))
        End If
    End Function

    ''' <summary>
    ''' Empties DestCollection and refills it with the text of each source item under zero-based
    ''' keys, so a three-item source gives keys "0", "1" and "2". ByVal passes the collection
    ''' reference, so the array slot the caller named is filled in place. Numbers become strings
    ''' here, and the FPM and DelT readers convert them back on return.
    ''' </summary>
    Private Sub CopyCol(ByVal DestCollection As Collection, ByVal SourceCollection As Collection)
        Dim i As Integer
        DestCollection.Clear()
        For i = 1 To SourceCollection.Count
            DestCollection.Add(SourceCollection(i).ToString(), Trim(Str(i - 1)))
        Next
    End Sub

End Class
