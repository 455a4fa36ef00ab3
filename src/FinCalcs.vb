Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module FinCalcs

    Public Const HTAPD_FILENAME As String = "HtApd.dat"
    Public Const FINTUBE_FILENAME As String = "FinTube.dat"

    ''' <summary>
    ''' FileGet reads this structure straight from the binary file, so field order and types must
    ''' match the file record: 37 Doubles, 296 bytes per record. Adding, removing or reordering a
    ''' field misreads every record.
    ''' </summary>
    Structure HeatTr_APD_record
        Dim tube_dia As Double
        Dim ht_fpi As Double
        Dim fin_vin As Double
        Dim max_num_rows As Double
        Dim max_FV As Double
        Dim ht_wet_coef1 As Double
        Dim ht_wet_coef2 As Double
        Dim ht_wet_coef3 As Double
        Dim ht_wet_coef4 As Double
        Dim ht_wet_factor As Double
        Dim ht_wet_date As Double
        Dim ht_dry_coef1 As Double
        Dim ht_dry_coef2 As Double
        Dim ht_dry_coef3 As Double
        Dim ht_dry_coef4 As Double
        Dim ht_dry_factor As Double
        Dim ht_dry_date As Double
        Dim coil_pu As Double
        Dim coil_pct_fin_str As Double
        Dim coil_dot As Double
        Dim coil_rb As Double
        Dim coil_sface As Double
        Dim coil_sr As Double
        Dim apd_fpi As Double
        Dim apd_wet_coef1 As Double
        Dim apd_wet_coef2 As Double
        Dim apd_wet_coef3 As Double
        Dim apd_wet_coef4 As Double
        Dim apd_wet_factor As Double
        Dim apd_wet_date As Double
        Dim apd_dry_coef1 As Double
        Dim apd_dry_coef2 As Double
        Dim apd_dry_coef3 As Double
        Dim apd_dry_coef4 As Double
        Dim apd_dry_factor As Double
        Dim apd_dry_date As Double
        Dim yfin_base As Double
    End Structure

    Public HtAPDRecord1 As HeatTr_APD_record
    Public HtAPDRecord2 As HeatTr_APD_record

    ''' <summary>
    ''' This record is also read with FileGet: three Doubles, then three 8-character fixed strings.
    ''' The strings come back space-padded, hence the Trim calls in SetConductivity.
    ''' </summary>
    <Serializable()> Structure FinTube_Record
        Dim TubeOD As Double
        Dim Thickness As Double
        Dim Conductivity As Double
        <VBFixedString(8)> Dim RecordType As String
        <VBFixedString(8)> Dim Material As String
        <VBFixedString(8)> Dim Surface As String
    End Structure

    Public gNumFinTubes As Integer
    Public gFinsAndTubes(MAX_FINS_TUBES) As FinTube_Record

    Public Sub Calc_FinEff(ByVal D_t_o As Double, ByVal D_t_i As Double, ByVal L_fin As Double, _
    ByVal N_t As Double, ByVal Y_fin As Double, ByVal R_alpha As Double, ByVal k_fin As Double, _
    ByVal A_o As Double, ByVal A_s As Double, ByVal k_t As Double, ByVal L_d As Double, ByVal A_p As Double, _
    ByVal B As Double, ByRef R_adx As Double, ByRef phi_fin As Double, ByRef eta_total As Double, ByRef R_fin As Double, _
    ByRef R_t As Double, ByRef R_m As Double)

        'Purpose:
        'This function returns the fin efficiency

        'Inputs: D_t_o = Outer Tube Diameter, ft
        '        D_t_i = Inner Tube Diameter, ft
        '        L_fin = Unsupported length of fin, ft
        '        L_d = Depth of coil, ft
        '        N_t = Number of Tubes
        '        Y_fin = Fin Spacing, ft
        '        R_alpha = Convective thermal resistance on air side, hr-F/Btu
        '        k_fin = Thermal Conductivity of the Fin, BTU/hr-ft-F
        '        A_o = Uncovered Surface Area, sq-ft
        '        A_s = Fin Surface Area, sq-ft
        '        k_t = Thermal Conductivity of the Tube, BTU/hr-ft-F
        '        A_p = Uncovered Tube Area, sq-ft
        '        B = Wall Thickness, ft

        'Outputs: R_fin = Resistance due to fin, F-hr/BTU
        '         R_t = Resistance due to tube wall, F-hr/BTU
        '         R_m = Resistance to heat transfer (R_fin + R_t), F-hr/BTU
        '         R_adx = Air side Thermal Resistance, F-hr/BTU
        '         phi_fin = Fin Effectiveness

        Dim L_e As Double
        Dim Beta As Double
        Dim phi_num As Double
        Dim intArguement As Double
        Dim bessel10 As Double
        Dim bessel11 As Double
        Dim bessel0k As Double
        Dim bessel1k As Double
        Dim bessel1N As Double
        Dim N As Double
        Dim Nk As Double
        Dim r_2c As Double

        'Calculate corrected length (fin sticking outside tube)
        r_2c = (D_t_o + (2 * Y_fin)) / 2
        ' This is the radius of a circle whose area equals the fin area per tube, L_fin*L_d/N_t.
        ' Example: 1 ft by 0.5 ft over 8 tubes gives 0.0625 sq ft and an L_e of about 0.141 ft.
        L_e = (L_fin * L_d / (PI * N_t)) ^ 0.5
        Beta = (L_e / r_2c)
        phi_num = (L_e - r_2c)

        'Calculate the fin effectiveness, phi_fin
        intArguement = phi_num / (((R_alpha * 6 * k_fin * Y_fin) ^ 0.5) * (Beta - 1))
        N = intArguement * Beta
        bessel0k = Calc_bessel(intArguement, 0) 'I zero
        bessel1k = Calc_bessel(intArguement, 1)  ' I one
        bessel10 = Calc_k_bessel(intArguement, 0) 'K zero
        bessel11 = Calc_k_bessel(intArguement, 1) ' K one
        bessel1N = Calc_bessel(N, 1) 'I one
        Nk = Calc_k_bessel(N, 1) 'K one
        Dim M As Double
        M = bessel1N / Nk
        Dim Const1 As Double
        ' For N > intArguement, both Const1 and the bracketed numerator are negative, so phi_fin
        ' comes out positive. Their signs must change together.
        Const1 = (2 / (intArguement * (1 - ((N / intArguement) ^ 2))))
        phi_fin = Const1 * ((bessel1k - (M * bessel11)) / (bessel0k + (M * bessel10)))

        'Calculate the overall fin tube efficiency, eta_total
        'This is the weighted average of the fin and uncovered surfaces

        eta_total = ((phi_fin * A_s) + A_p) / A_o

        'Now that total efficiency is known, the resistances may be calculated

        R_fin = ((1 - eta_total) * R_alpha) / eta_total
        R_t = (B * D_t_i * Math.Log(D_t_o / D_t_i)) / (24 * k_t)  'Tube wall resistance, F-hr/BTU
        R_m = R_fin + R_t  'Total resistance = fin resistance + wall resistance, F-hr/BTU
        R_adx = (R_alpha / eta_total) + R_t
    End Sub

    Public Function SetFinSurface(ByRef TubeOD As Integer, ByRef finSur As String, ByRef Rows As Integer, ByRef theFaceVelocity As Double) As Boolean
        On Error GoTo whoa

        Dim TempRecord1 As HeatTr_APD_record
        Dim TempRecord2 As HeatTr_APD_record
        Dim strPath As String
        Dim rec1set As Boolean
        Dim enuf As Boolean


        ' Both records are reset to empty so nothing from an earlier call survives a search that
        ' finds fewer matches.
        HtAPDRecord1 = TempRecord1
        HtAPDRecord2 = TempRecord2
        rec1set = False
        strPath = GetThePath()
        strPath = strPath & "\"

        ' File number 1 is fixed, so another file already open under number 1 makes this fail.
        FileOpen(1, strPath & HTAPD_FILENAME, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, Len(TempRecord1))
        Do While Not EOF(1)
            FileGet(1, TempRecord1)
            ' TubeOD must equal tube_dia exactly. Only the first character of finSur is compared,
            ' case-sensitively, with the character code held in fin_vin.
            If TubeOD = TempRecord1.tube_dia And Left(finSur, 1) = Chr(CInt(TempRecord1.fin_vin)) Then
                'Test rows and velocities
                If Rows <= TempRecord1.max_num_rows Or TempRecord1.max_num_rows = 0 Then
                    If theFaceVelocity <= TempRecord1.max_FV Or TempRecord1.max_FV = 0 Then
                        'Found something good
                        If Not rec1set Then
                            HtAPDRecord1 = TempRecord1
                            ' A first match with no fpi for either heat transfer or pressure drop
                            ' needs no interpolation partner, so the search stops here.
                            If TempRecord1.ht_fpi <= 0 And TempRecord1.apd_fpi <= 0 Then
                                enuf = True
                                FileClose(1)
                                Return enuf
                            End If
                        Else
                            ' The second match in file order becomes the interpolation partner.
                            ' Its fpi must differ from the first record's, or the interpolation
                            ' divides by zero.
                            HtAPDRecord2 = TempRecord1
                            enuf = True
                            FileClose(1)
                            Return enuf
                        End If
                        rec1set = True
                    End If
                End If
            End If
        Loop

        FileClose(1)

        ' Returns True when only one match was found, and HtAPDRecord2 then stays empty.
        Return rec1set
whoa:
        Debug.Print(VB6.TabLayout("Error in SetFinSurface()", Err.Number & Err.Description))
        FileClose(1)
        ' On any error the file is closed and enuf is returned, which is False unless a complete
        ' match was already found.
        Return enuf
    End Function

    Public Function ReadFinsTubes() As Integer
        On Error GoTo whoa

        Dim TempRecord As FinTube_Record

        TempRecord.TubeOD = 0
        TempRecord.Thickness = 0
        TempRecord.Conductivity = 0
        TempRecord.RecordType = ""
        TempRecord.Material = ""
        TempRecord.Surface = ""

        Dim strPath As String
        strPath = GetThePath()
        strPath = strPath & "\"

        FileOpen(1, strPath & FINTUBE_FILENAME, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, Len(TempRecord))

        Dim RecNum As Integer
        RecNum = 0
        Do While Not EOF(1)
            FileGet(1, TempRecord)

            ' The array holds 251 records (indices 0 to MAX_FINS_TUBES). A larger file raises an
            ' out-of-range error and the function returns 0, leaving the records already stored.
            gFinsAndTubes(RecNum) = TempRecord
            RecNum = RecNum + 1

        Loop

        FileClose(1)
        ' gNumFinTubes is not set here. SetConductivity searches only the first gNumFinTubes
        ' entries, so the caller has to store this count there.
        Return RecNum
whoa:
        Debug.Print(VB6.TabLayout("Error in ReadFinsTubes()", Err.Number & Err.Description))
        FileClose(1)
        Return 0
    End Function

    Public Function CalcAPD(ByRef TubeOD As Integer, ByRef finSur As String, ByRef fpi As Integer, ByRef Rows As Integer, ByRef theFaceVelocity As Double) As Double

        'Returns Pressure dropped loss.
        'It is currently assumed that the Pressure Drop Table has data for 6 FPI and 14 FPI

        Dim res1 As Double
        Dim res2 As Double
        Dim fpi1 As Integer
        Dim fpi2 As Integer
        Dim finVelocity As Double

        ' Passing 0 as face velocity makes every max_FV check pass, so pressure drop ignores the
        ' table's velocity limit. The rows limit still applies.
        finVelocity = 0
        If SetFinSurface(TubeOD, finSur, Rows, finVelocity) Then
            res1 = CalcResistance(theFaceVelocity, fpi, HtAPDRecord1.apd_dry_coef1, HtAPDRecord1.apd_dry_coef2, _
            HtAPDRecord1.apd_dry_coef3, HtAPDRecord1.apd_dry_coef4)
            res1 = res1 * HtAPDRecord1.apd_dry_factor
            fpi1 = HtAPDRecord1.apd_fpi
            If fpi1 > 0 Then
                res2 = CalcResistance(theFaceVelocity, fpi, HtAPDRecord2.apd_dry_coef1, HtAPDRecord2.apd_dry_coef2, _
                HtAPDRecord2.apd_dry_coef3, HtAPDRecord2.apd_dry_coef4)
                res2 = res2 * HtAPDRecord2.apd_dry_factor
                fpi2 = HtAPDRecord2.apd_fpi
                ' Interpolate
                res1 = res1 + ((fpi - fpi1) / (fpi2 - fpi1)) * (res2 - res1)
            End If
            ' The interpolation above is linear in fpi with floating division: fpi1 6, fpi2 14,
            ' fpi 10, res1 1.0 and res2 2.0 give 1.5. Pressure drop is per row, hence the
            ' multiply; CalcHT does not scale by Rows.
            CalcAPD = (res1 * Rows)
        Else
            CalcAPD = 0
        End If

    End Function

    Public Function CalcHT(ByRef TubeOD As Integer, ByRef finSur As String, ByRef fpi As Integer, ByRef Rows As Integer, ByRef theFaceVelocity As Double) As Double

        'Purpose:
        'Returns Heat Transfer Resistance

        'It is currently assumed that the Heat Transfer Table has data for 6 FPI and 14 FPI

        Dim res1 As Double
        Dim res2 As Double
        Dim fpi1 As Integer
        Dim fpi2 As Integer

        ' Unlike CalcAPD, the real face velocity is passed here, so records whose max_FV it
        ' exceeds are skipped. Only the dry coefficients are used.
        If SetFinSurface(TubeOD, finSur, Rows, theFaceVelocity) Then
            res1 = CalcResistance(theFaceVelocity, fpi, HtAPDRecord1.ht_dry_coef1, HtAPDRecord1.ht_dry_coef2, _
            HtAPDRecord1.ht_dry_coef3, HtAPDRecord1.ht_dry_coef4)
            res1 = res1 * HtAPDRecord1.ht_dry_factor
            fpi1 = HtAPDRecord1.ht_fpi
            If fpi1 > 0 Then
                res2 = CalcResistance(theFaceVelocity, fpi, HtAPDRecord2.ht_dry_coef1, HtAPDRecord2.ht_dry_coef2, _
                HtAPDRecord2.ht_dry_coef3, HtAPDRecord2.ht_dry_coef4)
                res2 = res2 * HtAPDRecord2.ht_dry_factor
                fpi2 = HtAPDRecord2.ht_fpi
                ' Interpolate
                res1 = res1 + ((fpi - fpi1) / (fpi2 - fpi1)) * (res2 - res1)
            End If
            CalcHT = (res1)
        Else
            CalcHT = 0
        End If

    End Function

    ''' <summary>
    ''' fpi is normalised to 6 and face velocity to 100, so at 6 fpi and 100 the result is c1. At 12
    ''' fpi the leading factor becomes 2^c2 and the velocity exponent c3*2^c4.
    ''' </summary>
    Public Function CalcResistance(ByRef theFaceVelocity As Double, ByRef fpi As Integer, ByRef c1 As Double, ByRef c2 As Double, ByRef c3 As Double, ByRef c4 As Double) As Double

        'Purpose:
        ' Formulae used in both HT and APD calculations to calc resistance

        ' Note that face velocity is /100 per Trane
        CalcResistance = c1 * ((fpi / 6) ^ c2) * ((theFaceVelocity / 100) ^ (c3 * ((fpi / 6) ^ c4)))
    End Function
    Public Function SetConductivity(ByVal strType As String, ByVal lngTubeOD As Long, ByVal strMatl As String, ByVal dblThickness As Double, Optional ByVal strSurface As String = "") As Double
        'Purpose: Retrieve the thermal conductivity from the file of given parameters.
        'Note: If both surface entries are blank then default to any surface.

        Dim intX As Integer

        ' Returns 0 when any key input is zero or empty, or when no record matches. The first
        ' matching record wins.
        SetConductivity = 0

        If (lngTubeOD = 0) Or (strMatl = "") Or (dblThickness = 0) Then Exit Function

        For intX = 0 To gNumFinTubes - 1
            ' Only strMatl is upper-cased, so file materials must be upper case to match.
            ' RecordType and Surface compare case-sensitively, and TubeOD and thickness need exact
            ' equality.
            If (Trim(gFinsAndTubes(intX).RecordType) = strType) And (lngTubeOD = gFinsAndTubes(intX).TubeOD) And (Trim(UCase(strMatl)) = Trim(gFinsAndTubes(intX).Material)) And (dblThickness = gFinsAndTubes(intX).Thickness) Then
                If (strSurface = "") Or (strSurface = Trim(gFinsAndTubes(intX).Surface)) Then
                    SetConductivity = gFinsAndTubes(intX).Conductivity
                    Exit For
                End If
            End If
        Next intX

    End Function

End Module
