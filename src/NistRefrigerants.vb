Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Wraps NIST REFPROP for one fluid at a time. Callers take Fahrenheit and psia and get English
''' units back. NISTSetupFluid must succeed first, because every property call reads grefdX and
''' grefdWorkingFluidMW.
''' </summary>
Module NistRefrigerants
    'I - Declarations
    'Global-------------------------------------------
    Public Const MAX_COMPS As Short = 20
    ''' <summary>
    ''' This holds the composition array that is passed by its first element to every library call.
    ''' It is filled by SETMIXdll for a mixture, and set to 1 for a pure fluid.
    ''' </summary>
    Public grefdX(MAX_COMPS) As Double
    ''' <summary>
    ''' Every saturation and flash call overwrites these two arrays with the phase compositions of
    ''' its last result.
    ''' </summary>
    Public gdXLiq(MAX_COMPS) As Double
    Public gdXVap(MAX_COMPS) As Double
    Public grefdCritPres As Double
    Public grefdCritTemp As Double
    Public grefdWorkingFluidMW As Double
    Public gsNistLoc As String

    'Module-------------------------------------------
    Dim mlnc As Integer, mlErr As Integer
    ''' <summary>
    ''' There is one error code and one message buffer for the whole module. Each library call
    ''' overwrites them, so they describe only the latest call.
    ''' </summary>
    Dim msErr As New VB6.FixedLengthString(255)
    Dim msCurrentFluid As String
    Const PSI_TO_KPA As Double = 6.8948
    'Conversions w/m-k to btu/hr-ft-F
    Const WMK_TO_BHF As Double = 0.5777653148
    Const KPA_TO_PSI As Double = 0.14504

    'Refprop.dll entry points
    Public Declare Sub CRITPdll Lib "Refprop.dll" (ByRef NISTx As Double, ByRef tc As Double, ByRef pc As Double, ByRef dc As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef mln As Integer)
    Public Declare Sub SATPdll Lib "Refprop.dll" (ByRef dPres As Double, ByRef NISTx As Double, ByRef i As Integer, ByRef dTemp As Double, ByRef Dl As Double, ByRef Dv As Double, ByRef xliq As Double, ByRef xvap As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef mln As Integer)
    Public Declare Sub SATTdll Lib "Refprop.dll" (ByRef dTemp As Double, ByRef NISTx As Double, ByRef i As Integer, ByRef dPres As Double, ByRef Dl As Double, ByRef Dv As Double, ByRef xliq As Double, ByRef xvap As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef mln As Integer)
    Public Declare Sub SETMIXdll Lib "Refprop.dll" (ByVal sMxNme As String, ByVal sFMix As String, ByVal sRef As String, ByRef ncc As Integer, ByVal hfile As String, ByRef NISTx As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef lN1 As Integer, ByRef lN2 As Integer, ByRef lN3 As Integer, ByRef lN4 As Integer, ByRef ln5 As Integer)
    Public Declare Sub SETREFdll Lib "Refprop.dll" (ByVal sRef As String, ByRef ixflag As Integer, ByRef x0 As Double, ByRef h0 As Double, ByRef s0 As Double, ByRef t0 As Double, ByRef p0 As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef lN1 As Integer, ByRef lN2 As Integer)
    Public Declare Sub SETUPdll Lib "Refprop.dll" (ByRef i As Integer, ByVal sFld As String, ByVal sFMix As String, ByVal sRef As String, ByRef mlErr As Integer, ByVal msErr As String, ByRef lN1 As Integer, ByRef lN2 As Integer, ByRef lN3 As Integer, ByRef lN4 As Integer)
    Public Declare Sub THERM2dll Lib "Refprop.dll" (ByRef dTemp As Double, ByRef d As Double, ByRef NISTx As Double, ByRef dPres As Double, ByRef E As Double, ByRef h As Double, ByRef s As Double, ByRef cv As Double, ByRef CP As Double, ByRef w As Double, ByRef Z As Double, ByRef hjt As Double, ByRef aH As Double, ByRef g As Double, ByRef xkappa As Double, ByRef beta As Double, ByRef dPdD As Double, ByRef d2PdD2 As Double, ByRef dPdT As Double, ByRef dDdT As Double, ByRef dDdP As Double, ByRef spare1 As Double, ByRef spare2 As Double, ByRef spare3 As Double, ByRef spare4 As Double)
    Public Declare Sub THERMdll Lib "Refprop.dll" (ByRef dTemp As Double, ByRef d As Double, ByRef NISTx As Double, ByRef dPres As Double, ByRef E As Double, ByRef h As Double, ByRef s As Double, ByRef cv As Double, ByRef CP As Double, ByRef w As Double, ByRef hjt As Double)
    Public Declare Sub TPFLSHdll Lib "Refprop.dll" (ByRef dTemp As Double, ByRef p As Double, ByRef NISTx As Double, ByRef d As Double, ByRef Dl As Double, ByRef Dv As Double, ByRef xliq As Double, ByRef xvap As Double, ByRef q As Double, ByRef E As Double, ByRef h As Double, ByRef s As Double, ByRef cv As Double, ByRef CP As Double, ByRef w As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef mln As Integer)
    Public Declare Sub TRNPRPdll Lib "Refprop.dll" (ByRef dTemp As Double, ByRef d As Double, ByRef NISTx As Double, ByRef dCCeta As Double, ByRef tcx As Double, ByRef mlErr As Integer, ByVal msErr As String, ByRef mln As Integer)
    Public Declare Sub WMOLdll Lib "Refprop.dll" (ByRef NISTx As Double, ByRef wm As Double)

    Public Sub NISTSetupFluid(ByVal sFluidName As String)
        On Error GoTo SetupFluid_Err
        Dim lreprop As Boolean
        Dim sName As New VB6.FixedLengthString(10000)
        Dim sfile, sMXfile As New VB6.FixedLengthString(255)
        Dim sPath As New VB6.FixedLengthString(3)
        Dim dH0, dS0, dT0, dP0 As Double
        Dim dDl As Double
        Dim sProcName As String
        sProcName = "NISTSetupFluid"
        ' The cache is keyed only by the trimmed upper-case name. A second call with the same name
        ' returns at once, even if gsNistLoc or the file on disk has changed since.
        If Len(msCurrentFluid) Then        'If name for same fluid is sent no need to recalc fluid constants
            If Trim(UCase(sFluidName)) = msCurrentFluid Then
                Exit Sub
            End If
        End If
        ' The key is dropped until this setup succeeds, so a failed setup is not taken for the
        ' fluid loaded before it.
        msCurrentFluid = ""
        sPath.Value = "ASH"
        lreprop = True
        'See if we can find NIST files in path setup in condenser.ini file
        ChDir(gsNistLoc)
        If Mid(gsNistLoc, 2, 1) = ":" Then
            ChDrive(Left(gsNistLoc, 1))
        End If
        ' The hmx.bnc file must exist under gsNistLoc before any fluid is loaded, whether pure or
        ' mixture.
        sfile.Value = gsNistLoc & "\fluids\hmx.bnc"
        If Dir(Trim(sfile.Value), FileAttribute.Normal) = "" Then
            msErr.Value = sProcName & " Can't find support file:" & Trim(sfile.Value)
            GoTo SetupFluid_Err
        End If
        ' Any name containing .MIX, in any case, is loaded from the mixtures folder. Every other
        ' name is looked up as a pure fluid file in the fluids folder.
        If InStr(UCase(sFluidName), ".MIX") Then
            sMXfile.Value = gsNistLoc & "\mixtures\" & Trim(sFluidName)
            If Dir(Trim(sMXfile.Value), FileAttribute.Normal) = "" Then
                msErr.Value = sProcName & " Can't find support file:" & Trim(sMXfile.Value)
                GoTo SetupFluid_Err
            End If
            ' The trailing integers are the lengths of the fixed strings, in argument order:
            ' mixture file 255, hmx.bnc path 255, sPath 3, sName 10000, msErr 255. If a
            ' FixedLengthString size above changes, change its number here to match.
            SETMIXdll(sMXfile.Value, sfile.Value, sPath.Value, mlnc, sName.Value, grefdX(0), mlErr, msErr.Value, 255, 255, 3, 10000, 255)

            ' Codes 24 and 25 are treated as warnings, and setup carries on. SETREFdll is then
            ' skipped, but the critical constants and molar mass are still read.
            If mlErr = 24 Or mlErr = 25 Then  'no errors just warning
                lreprop = False 'Do not run getting fluid constants
            ElseIf mlErr > 0 Then
                GoTo SetupFluid_Err
            End If
        Else 'Single Component Fluid
            mlnc = 1 'One pure fluid
            grefdX(0) = 1.0#
            sName.Value = gsNistLoc & "\fluids\" & sFluidName
            If Dir(Trim(sName.Value), FileAttribute.Normal) = "" Then
                msErr.Value = sProcName & " Can't find support file:" & Trim(sName.Value)
                GoTo SetupFluid_Err
            End If
            ' The trailing lengths follow argument order: sName 10000, sfile 255, sPath 3, msErr
            ' 255. Keep them equal to the FixedLengthString sizes.
            SETUPdll(mlnc, sName.Value, sfile.Value, sPath.Value, mlErr, msErr.Value, 10000, 255, 3, 255)
            If mlErr = 24 Or mlErr = 25 Then  'no errors just warning
                lreprop = False 'Do not run getting fluid constants
            ElseIf mlErr > 0 Then
                GoTo SetupFluid_Err
            End If
        End If
        'Now that fluid is setup get some fluid constants such as CRITPdll
        CRITPdll(grefdX(0), grefdCritTemp, grefdCritPres, dDl, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SetupFluid_Err
        End If
        'Convert to F and psi
        grefdCritTemp = (((grefdCritTemp - 273.15) * 9) / 5) + 32
        grefdCritPres = grefdCritPres * KPA_TO_PSI
        'Get Working Fluid MW
        WMOLdll(grefdX(0), grefdWorkingFluidMW)
        ' SETREFdll runs only when setup returned no warning.
        If lreprop Then
            'If fluid is a mixture need to get H0,S0,T0,P0 values for mixture to pass to SETREF
            SETREFdll(sPath.Value, 2, grefdX(0), dH0, dS0, dT0, dP0, mlErr, msErr.Value, 3, 255)
            If mlErr <> 0 Then
                GoTo SetupFluid_Err
            End If
        End If
        ' The name is stored only after every step succeeded. A failed setup leaves no key, so
        ' the next call tries again.
        msCurrentFluid = Trim(UCase(sFluidName))
        Exit Sub
SetupFluid_Err:
        Debug.Print(VB6.TabLayout(sProcName, Err.Number & Err.Description & mlErr))
        ' Only a runtime error, such as a missing Refprop.dll, sets Err.Number. The explicit GoTo
        ' jumps above arrive with Err.Number 0 and fall to Case Else, which reports the text
        ' already put in msErr.
        Select Case Err.Number
            Case 53 'dll not found
                msErr.Value = "Refprop.dll File not found"
                NISTError(10105, sProcName, msErr.Value)
            Case Else
                If mlErr <> 0 Then
                    Debug.Print(VB6.TabLayout("NIST ERROR:", msErr.Value))
                    sProcName = sProcName & msErr.Value
                    NISTError(10110, sProcName, msErr.Value)
                Else
                    NISTError(10110, sProcName, msErr.Value)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns the value cached by the last successful NISTSetupFluid, in F; it is 0 before any
    ''' setup.
    ''' </summary>
    Public Function NISTCriticalTemperature() As Double
        'Returns: Critical Temp
        NISTCriticalTemperature = grefdCritTemp
    End Function
    ''' <summary>
    ''' Returns the value cached by the last successful NISTSetupFluid, in psi; it is 0 before any
    ''' setup.
    ''' </summary>
    Public Function NISTCriticalPressure() As Double
        'Returns: Critical Pressure
        NISTCriticalPressure = grefdCritPres
    End Function
    Public Function NISTLiquidConductivity(ByVal nTFahr As Double) As Double
        On Error GoTo Conductivity_Err
        'PURPOSE:  To return the liquid conductivity
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dP, dTemp As Double
        Dim dConductivity, dViscosity As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "LiquidConductivity"
        lKq = 1
        ' Fahrenheit to kelvin, as in every property call. For example, 77 F gives (45 * 5 / 9) +
        ' 273.15 = 298.15 K.
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        TRNPRPdll(dTemp, dD, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        'Returns:  conductivity in watts per meter kelvin
        NISTLiquidConductivity = dConductivity * WMK_TO_BHF
        Exit Function
Conductivity_Err:
        Debug.Print(VB6.TabLayout(sProcName, Err.Number & Err.Description & mlErr))
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    ''' <summary>
    ''' The declared type is Single, so the Double result is narrowed to single precision.
    ''' </summary>
    Public Function NISTVaporConductivity(ByVal nTFahr As Double) As Single
        On Error GoTo Conductivity_Err
        'PURPOSE:  To return the vapor conductivity
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dP, dTemp As Double
        Dim dConductivity, dViscosity As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "VaporConductivity"
        ' A phase flag of 2 takes the vapor (dew) side of saturation, and 1 takes the liquid
        ' (bubble) side. The flag matters for mixtures, where the two saturation temperatures
        ' differ.
        lKq = 2
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        ' The vapor density is the Dv output of SATTdll.
        TRNPRPdll(dTemp, dDv, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        'Returns: conductivity in watts per meter kelvin
        NISTVaporConductivity = dConductivity * WMK_TO_BHF
        Exit Function
Conductivity_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTLiquidViscosity(ByVal nTFahr As Double) As Double
        On Error GoTo Viscosity_Err
        'PURPOSE:  To return the liquid viscosity
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dP, dTemp As Double
        Dim dConductivity, dViscosity As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "LiquidViscosity"
        lKq = 1
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        TRNPRPdll(dTemp, dD, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        'Returns:  viscosity in micropoise
        NISTLiquidViscosity = dViscosity * 0.001
        'Convert from micropoises to Lbm/ft.-Hr.
        NISTLiquidViscosity = NISTLiquidViscosity * 2.4191
        Exit Function
Viscosity_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTVaporViscosity(ByVal nTFahr As Double) As Double
        On Error GoTo Viscosity_Err
        'PURPOSE:  To return the vapor viscosity
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dP, dTemp As Double
        Dim dConductivity, dViscosity As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "VaporViscosity"
        lKq = 2
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        TRNPRPdll(dTemp, dDv, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        'Returns:  viscosity in micropoise
        NISTVaporViscosity = dViscosity * 0.001
        'Convert from micropoises to Lbm/ft.-Hr.
        NISTVaporViscosity = NISTVaporViscosity * 2.4191
        Exit Function
Viscosity_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTLiquidDensity(ByVal nTFahr As Double) As Double
        On Error GoTo Density_Err
        'PURPOSE:  To return the liquid density
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dTemp, dP As Double
        Dim dConversion As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "LiquidDensity"
        lKq = 1
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Density_Err
        End If
        'Conversions:
        'Ignoring molecular weights of air
        dConversion = (1000 * grefdWorkingFluidMW * 0.0022046) / 35.3147
        'Returns:  Lbm/ft3
        NISTLiquidDensity = dD * dConversion
        Exit Function
Density_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTVaporDensity(ByVal nTFahr As Double) As Double
        On Error GoTo Density_Err
        'PURPOSE:  To return the vapor density
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDv, dTemp, dP As Double
        Dim dConversion As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "VaporDensity"
        lKq = 2
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Density_Err
        End If
        'Conversions:
        'Ignoring molecular weights of air
        dConversion = (1000 * grefdWorkingFluidMW * 0.0022046) / 35.3147
        'Returns:  Lbm/ft3
        NISTVaporDensity = dDv * dConversion
        Exit Function
Density_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTLiquidEnthalpy(ByVal nTFahr As Double) As Double
        On Error GoTo Enthalpy_Err
        'PURPOSE:  To return the liquid Enthalpy
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim D, dDv, dTemp, P, e, h, s, dcv, dcP, dw, dhjt As Double
        Dim dConversion As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "LiquidEnthalpy"
        lKq = 1
        'conversions from SAE units
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, P, D, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Enthalpy_Err
        End If
        THERMdll(dTemp, D, grefdX(0), P, e, h, s, dcv, dcP, dw, dhjt)
        ' Per-mole enthalpy becomes Btu per lbm by dividing by molar mass and 0.0022046. For MW
        ' 100 the factor is 0.0043003, so 20000 J/mol gives 86.0 Btu/lbm. The same factor serves
        ' all enthalpy and specific heat results.
        dConversion = 1 / 1054.8 / grefdWorkingFluidMW / 0.0022046
        'Converts to Btu/lb
        NISTLiquidEnthalpy = h * dConversion
        Exit Function
Enthalpy_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTVaporEnthalpy(ByVal nTFahr As Double) As Double
        On Error GoTo Enthalpy_Err
        'PURPOSE:  To return the vapor Enthalpy
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim D, dDl, dTemp, P, e, h, s, dcv, dcP, dw, dhjt As Double
        Dim dConversion As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "VaporEnthalpy"
        lKq = 2
        'conversions from SAE units
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        ' Here D sits in the vapor density slot, so THERMdll is evaluated on the vapor side. dDl
        ' receives the liquid density and is not read.
        SATTdll(dTemp, grefdX(0), lKq, P, dDl, D, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Enthalpy_Err
        End If
        THERMdll(dTemp, D, grefdX(0), P, e, h, s, dcv, dcP, dw, dhjt)
        dConversion = 1 / 1054.8 / grefdWorkingFluidMW / 0.0022046
        'Converts to Btu/lb
        NISTVaporEnthalpy = h * dConversion
        Exit Function
Enthalpy_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTLiquidSpecificHeat(ByVal nTFahr As Double) As Double
        On Error GoTo SpecificHeat_Err
        'PURPOSE:  To return the liquid Specific Heat
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '
        'NOTES: THERM2dll was used to get cp value so that only one call
        '       to the SATTdll is necessary
        Dim dD, dDv, dTemp, dP, dE, dH, dS As Double
        Dim dcp, dConversion As Double
        Dim dZ, dhjt, dAH, dG, dXkappa, dBeta As Double
        Dim ddPdD, ddD2PdD2, ddPdT, ddDdT, ddDdP As Double
        Dim dSpare1, dSpare2, dSpare3, dSpare4 As Double
        Dim lKq As Integer
        Dim sProcName As String
        Dim dCV As Double
        Dim dw As Double
        sProcName = "LiquidSpecificHeat"
        lKq = 1
        'conversions from SAE units
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, dP, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SpecificHeat_Err
        End If
        ' THERM2dll gives cp at the density SATTdll already returned, so a single saturation call
        ' is enough.
        THERM2dll(dTemp, dD, grefdX(0), dP, dE, dH, dS, dCV, dcp, dw, dZ, dhjt, dAH, dG, dXkappa, dBeta, ddPdD, ddD2PdD2, ddPdT, ddDdT, ddDdP, dSpare1, dSpare2, dSpare3, dSpare4)
        dConversion = (1 / 1054.8 / grefdWorkingFluidMW / 0.0022046)
        'Convert to Btu/Lbm-F
        NISTLiquidSpecificHeat = dcp * dConversion * 5 / 9
        Exit Function
SpecificHeat_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTVaporSpecificHeat(ByVal nTFahr As Double) As Double
        On Error GoTo SpecificHeat_Err
        'PURPOSE:  To return the vapor Specific Heat
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        Dim dD, dDl, dTemp, dP, dE, dH, dS As Double
        Dim dcp, dConversion As Double
        Dim dZ, dhjt, dAH, dG, dXkappa, dBeta As Double
        Dim ddPdD, ddD2PdD2, ddPdT, ddDdT, ddDdP As Double
        Dim dSpare1, dSpare2, dSpare3, dSpare4 As Double
        Dim lKq As Integer
        Dim sProcName As String
        Dim dCV As Double
        Dim dw As Double
        sProcName = "VaporSpecificHeat"
        lKq = 2
        'conversions from SAE units
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        ' dD sits in the vapor density slot, so cp is taken for saturated vapor.
        SATTdll(dTemp, grefdX(0), lKq, dP, dDl, dD, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SpecificHeat_Err
        End If
        THERM2dll(dTemp, dD, grefdX(0), dP, dE, dH, dS, dCV, dcp, dw, dZ, dhjt, dAH, dG, dXkappa, dBeta, ddPdD, ddD2PdD2, ddPdT, ddDdT, ddDdP, dSpare1, dSpare2, dSpare3, dSpare4)
        dConversion = (1 / 1054.8 / grefdWorkingFluidMW / 0.0022046)
        'Convert to Btu/Lbm-F
        NISTVaporSpecificHeat = dcp * dConversion * 5 / 9
        Exit Function
SpecificHeat_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTLiquidSatPressure(ByVal nTFahr As Double) As Double
        On Error GoTo SatPressure_Err
        'PURPOSE:  To determine the saturated pressure as a function of
        '          temperature per the Refprop database
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        Dim dD, dTemp, P As Double
        Dim dDv As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "LiquidSatPressure"
        lKq = 1
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, P, dD, dDv, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SatPressure_Err
        End If
        NISTLiquidSatPressure = P * KPA_TO_PSI
        Exit Function
SatPressure_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTVaporSatPressure(ByVal nTFahr As Double) As Double
        On Error GoTo SatPressure_Err
        'PURPOSE:  To determine the saturated pressure as a function of
        '          temperature per the Refprop database
        'ARGUEMENT LIST: nTFahr = Saturated Temperature in F
        Dim dD, dTemp, P As Double
        Dim dDl As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "VaporSatPressure"
        lKq = 2
        dTemp = (((nTFahr - 32) * 5) / 9) + 273.15
        SATTdll(dTemp, grefdX(0), lKq, P, dDl, dD, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SatPressure_Err
        End If
        'Conversion to psi needed
        NISTVaporSatPressure = P * KPA_TO_PSI
        Exit Function
SatPressure_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    ''' <summary>
    ''' The phase flag of 2 gives the dew temperature, which for a mixture differs from the bubble
    ''' temperature returned by NISTLiquidSatTemperature.
    ''' </summary>
    Public Function NISTVaporSatTemperature(ByVal nPresPSIA As Double) As Double
        On Error GoTo SatTemp_Err
        'PURPOSE:  To determine the saturated temperature in vapor phase
        '          given the working pressure, from REFPROP.
        'ARGUEMENT LIST: nPresPSIA = Working pressure in PSIA
        Dim dPres As Single
        Dim dTempK, dTDiam, dTDisp As Double
        Dim lQuality As Integer
        Dim sProcName As String
        sProcName = "VaporSatTemperature"
        lQuality = 2
        ' Multiplying by PSI_TO_KPA; 100 psia gives 689.48 kPa.
        dPres = nPresPSIA * PSI_TO_KPA
        SATPdll(dPres, grefdX(0), lQuality, dTempK, dTDiam, dTDisp, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        'Returns degrees F
        If mlErr <> 0 Then
            GoTo SatTemp_Err
        End If
        NISTVaporSatTemperature = (((dTempK - 273.15) * 9) / 5) + 32
        Exit Function
SatTemp_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    ''' <summary>
    ''' The pressure argument and the result are Single.
    ''' </summary>
    Public Function NISTLiquidSatTemperature(ByVal nPresPSIA As Single) As Single
        On Error GoTo SatTemp_Err
        'PURPOSE:  To determine the saturated temperature in liquid phase
        '          given the working pressure, from REFPROP.
        'ARGUEMENT LIST: nPresPSIA = Working pressure in PSIA
        Dim dPres As Single
        Dim dTDiam, dTempK, dTDisp As Double
        Dim lQuality As Integer
        Dim sProcName As String
        sProcName = "LiquidSatTemperature"
        lQuality = 1
        dPres = nPresPSIA * PSI_TO_KPA
        SATPdll(dPres, grefdX(0), lQuality, dTempK, dTDiam, dTDisp, gdXLiq(0), gdXVap(0), mlErr, msErr.Value, 255)
        'Returns degrees F
        If mlErr <> 0 Then
            GoTo SatTemp_Err
        End If
        NISTLiquidSatTemperature = (((dTempK - 273.15) * 9) / 5) + 32
        Exit Function
SatTemp_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    ''' <summary>
    ''' The inputs and the result are Single, so values are rounded to single precision at both
    ''' ends.
    ''' </summary>
    Public Function NISTSuperheatedEnthalpy(ByVal nTSupFahr As Single, ByVal nSatPress As Single) As Single
        On Error GoTo Enthalpy_Err
        'PURPOSE:  To return the wet vapor Enthalpy
        'ARGUEMENT LIST: nTSupFahr = Superheated Temperature in F
        '                nSatPress = Superheated Pressure in PSI
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '2. Master Fluid was setup at R134A to cover the
        '   temperature range needed for the cycle
        Dim dTemp, dP, dD, dDl, dDv, dQ, dE, dS, dCV, dcp, dw As Double
        Dim dEnthalpy, dConversion As Double
        Dim sProcName As String
        sProcName = "SuperheatedEnthalpy"
        'conversions from SAE units
        dTemp = (((nTSupFahr - 32) * 5) / 9) + 273.15
        ' Dividing by KPA_TO_PSI is not the same as multiplying by PSI_TO_KPA. 100 psi gives
        ' 689.47 kPa here but 689.48 kPa through PSI_TO_KPA.
        dP = (nSatPress / KPA_TO_PSI)
        TPFLSHdll(dTemp, dP, grefdX(0), dD, dDl, dDv, gdXLiq(0), gdXVap(0), dQ, dE, dEnthalpy, dS, dCV, dcp, dw, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Enthalpy_Err
        End If
        dConversion = 1 / 1054.8 / grefdWorkingFluidMW / 0.0022046
        NISTSuperheatedEnthalpy = (dEnthalpy * dConversion)
        Exit Function
Enthalpy_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTSuperheatedConductivity(ByVal nTSupFahr As Double, ByVal nSatPress As Double) As Double
        On Error GoTo Conductivity_Err
        'PURPOSE:  To return the wet vapor Conductivity
        'ARGUEMENT LIST: nTSupFahr = Superheated Temperature in F
        '                nSatPress = Superheated Pressure in PSI
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '2. Master Fluid was setup to cover the
        '   temperature range needed for the cycle
        Dim dTemp, dP, dD, dDl, dDv, dQ, dE, dH, dS As Double
        Dim dCV, dcp, dw As Double
        Dim dConductivity, dViscosity As Double
        Dim sProcName As String
        sProcName = "SuperheatedConductivity"
        'conversions from SAE units
        dTemp = (((nTSupFahr - 32) * 5) / 9) + 273.15
        dP = (nSatPress / KPA_TO_PSI)
        TPFLSHdll(dTemp, dP, grefdX(0), dD, dDl, dDv, gdXLiq(0), gdXVap(0), dQ, dE, dH, dS, dCV, dcp, dw, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        ' The transport properties use the vapor density output of the flash, not the bulk dD.
        TRNPRPdll(dTemp, dDv, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Conductivity_Err
        End If
        'Returns:  conductivity in w/m k
        NISTSuperheatedConductivity = dConductivity * WMK_TO_BHF
        Exit Function
Conductivity_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTSuperheatedViscosity(ByVal nTSupFahr As Double, ByVal nSatPress As Double) As Double
        On Error GoTo Viscosity_Err
        'PURPOSE:  To return the wet vapor viscosity
        'ARGUEMENT LIST: nTSupFahr = Superheated Temperature in F
        '                nSatPress = Superheated Pressure in PSI
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '2. Master Fluid was setup to cover the
        '   temperature range needed for the cycle
        Dim dTemp, dP, dD, dDl, dDv, dQ, dE, dH, dS As Double
        Dim dCV, dcp, dw As Double
        Dim dConductivity, dViscosity As Double
        Dim sProcName As String
        sProcName = "SuperheatedViscosity"
        'conversions from SAE units
        dTemp = (((nTSupFahr - 32) * 5) / 9) + 273.15
        dP = (nSatPress / KPA_TO_PSI)
        TPFLSHdll(dTemp, dP, grefdX(0), dD, dDl, dDv, gdXLiq(0), gdXVap(0), dQ, dE, dH, dS, dCV, dcp, dw, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        TRNPRPdll(dTemp, dDv, grefdX(0), dViscosity, dConductivity, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Viscosity_Err
        End If
        'Conversion to lb./ft-hr.
        NISTSuperheatedViscosity = dViscosity * 0.001
        NISTSuperheatedViscosity = NISTSuperheatedViscosity * 2.4191
        Exit Function
Viscosity_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTSuperheatedSpecificHeat(ByVal nTSupFahr As Double, ByVal nSatPress As Double) As Double
        On Error GoTo SpecificHeat_Err
        'PURPOSE:  To return the wet vapor Specific Heat
        'ARGUEMENT LIST: nTSupFahr = Superheated Temperature in F
        '                nSatPress = Superheated Pressure in PSI
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '2. Master Fluid was setup at R134A to cover the
        '   temperature range needed for the cycle
        Dim dD, dDl, dDv, dTemp, dP, dH, dS As Double
        Dim dcp, dConversion As Double
        Dim dQ, dE, dCV, dw As Double
        Dim lKq As Integer
        Dim sProcName As String
        sProcName = "SuperheatedSpecificHeat"
        lKq = 2
        'conversions from SAE units
        dTemp = (((nTSupFahr - 32) * 5) / 9) + 273.15
        dP = (nSatPress / KPA_TO_PSI)
        TPFLSHdll(dTemp, dP, grefdX(0), dD, dDl, dDv, gdXLiq(0), gdXVap(0), dQ, dE, dH, dS, dCV, dcp, dw, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo SpecificHeat_Err
        End If
        dConversion = (1 / 1054.8 / grefdWorkingFluidMW / 0.0022046)
        'Convert to Btu/Lbm-F
        NISTSuperheatedSpecificHeat = dcp * dConversion * 5 / 9
        Exit Function
SpecificHeat_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    Public Function NISTSuperheatedDensity(ByVal nTSupFahr As Double, ByVal nSatPress As Double) As Double
        On Error GoTo Density_Err
        'PURPOSE:  To return the wet vapor Density
        'ARGUEMENT LIST: nTSupFahr = Superheated Temperature in F
        '                nSatPress = Superheated Pressure in PSI
        'ASSUMPTION:
        '1. Refprop FLSHTP function setup
        '2. Master Fluid was setup at R134A to cover the
        '   temperature range needed for the cycle
        Dim dTemp, dP, dD, dDl, dDv, dQ, dE, dH, dS As Double
        Dim dCV, dcp, dw, dConversion As Double
        Dim sProcName As String
        sProcName = "SuperheatedDensity"
        'conversions from SAE units
        dTemp = (((nTSupFahr - 32) * 5) / 9) + 273.15
        dP = (nSatPress / KPA_TO_PSI)
        TPFLSHdll(dTemp, dP, grefdX(0), dD, dDl, dDv, gdXLiq(0), gdXVap(0), dQ, dE, dH, dS, dCV, dcp, dw, mlErr, msErr.Value, 255)
        If mlErr <> 0 Then
            GoTo Density_Err
        End If
        'Conversions:
        'Ignoring molecular weights of air
        dConversion = (1000 * grefdWorkingFluidMW * 0.0022046) / 35.3147
        'Returns:  Lbm/ft3
        NISTSuperheatedDensity = dDv * dConversion
        Exit Function
Density_Err:
        If mlErr <> 0 Then
            NISTError(10140, sProcName, msErr.Value)
        Else
            NISTError(10140, sProcName)
        End If
    End Function
    ''' <summary>
    ''' This always raises, so a property function that reaches its error label never returns a
    ''' value. The caller sees error 10105, 10110 or 10140, and an empty description becomes a
    ''' generic one.
    ''' </summary>
    Public Sub NISTError(ByVal lErrNo As Integer, ByVal sSource As String, Optional ByVal sDesc As String = "")
        ' The source is prefixed so callers can tell library failures from their own.
        sSource = "REFPROP Error-" & sSource
        If Len(Trim(sDesc)) = 0 Then sDesc = "NIST Refprop Error"
        Err.Raise(lErrNo, sSource, sDesc)
    End Sub
End Module
