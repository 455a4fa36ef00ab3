Module Globals_Calcs

    'Heat Exchanger Globals
    Public numCirOptions As Integer         'Number of circuit options (legal)
    ''' <summary>
    ''' Arrays declared with an upper bound hold one more entry than that bound: 21 slots here, and
    ''' 251 for gFinsAndTubes.
    ''' </summary>
    Public NcircArray(MAXCIROPTIONS) As Integer     'Number of circuits that are legal in one condenser
    'Global Calculated Constants
    Public Const MAX_POINTS As Short = 30 'Max number of heat rejection curve pts
    ''' <summary>
    ''' This five-decimal PI is about 8.4e-7 relative below the true value. It feeds FPM and L_e, so
    ''' swapping in Math.PI shifts results slightly.
    ''' </summary>
    Public Const PI As Double = 3.14159
    Public Const E As Double = 2.718281828
    Public Const GC As Double = 32.17
    Public Const CPA As Double = 0.243
    Public Const DELTATRMAX As Double = 0.25
    Public Const ZZ As Double = 1.1
    Public Const ZZZ As Double = 1.15

    'Condenser Constants (Hard Coded according to PRISAREN as of 1/19/2001)
    Public Const MAX_SC_DELPD As Double = 12     '12"WG Refrigerant Pressure Drop Constraint (Single Coil)
    Public Const MAX_SC_TV As Double = 6             'Total Velocity Representing Traditional Criteria
    ''' <summary>
    ''' ConnSize compares against its limits strictly, so when one of these is passed in, a size
    ''' exactly at it is rejected.
    ''' </summary>
    Public Const MAX_CONN_LL_FPM As Double = 400                 '400 f/m,  Liquid Line, etc
    Public Const MAX_CONN_LL_DT As Double = 2        'Tsat - Trl constraint
    Public Const MAX_CONN_DL_FPM As Double = 150
    Public Const MIN_CONN_HG_FPM As Double = 1000
    Public Const MAX_CONN_HG_FPM As Double = 4000
    Public Const MAX_CONN_HG_DT As Double = 1.5      '1.5 degree F DelT from Tsat

    'Desuperheating Coil Assumptions
    Public Const VMAXDS As Short = 26    'Maximum face velocity
    Public Const Z As Short = 5          'Rows behind the condensing coil
    Public Const MAX_ROWS_DSR As Integer = 6     'Number of rows for desuperheating coil
    ''' <summary>
    ''' These match the 6 and 14 FPI that the heat transfer and pressure drop tables are assumed to
    ''' cover.
    ''' </summary>
    Public Const MIN_FPI_DSR As Integer = 6      'Minimum fpi for DSH Coil
    Public Const MAX_FPI_DSR As Integer = 14     'Maximum fpi for DSH Coil
    Public Const YFBASE As Double = 0.006   'Assumed base thickness of aluminum fin

    'Constants holding circuiting options
    Public Const CC_CROSSFLOW As Short = 0
    Public Const CC_COUNTERFLOW As Short = 1
    Public Const CC_DESUPERHEATER As Short = 2
    Public Const CC_REHEAT As Short = 3

    'Pipe Sizing Algorithm Constants
    Public Const MAXCOILS As Integer = 10

    'Maximum number of circuiting options
    Public Const MAXCIROPTIONS As Integer = 20

    ' Maximum number of fins/tubes in FinTube.dat
    Public Const MAX_FINS_TUBES As Integer = 250

    'Error codes
    Public Const G_CONDENSER_ERR_BASE As Short = 18000
    Public Const ERROR_VB_ERROR As Short = 20000
    Public Const ERROR_PRISAREN_ERROR As Short = 10000
    Public Const ERROR_BAD_INPUTS As Short = 1000
    Public Const ERROR_NONE As Short = 0
    Public Const ERROR_EXCEEDED_MAXPD As Short = 1
    Public Const ERROR_ILLEGAL_REFRIGERANT As Short = 2
    Public Const ERROR_ILLEGAL_FACE_VELOCITY As Short = 3
    Public Const ERROR_ILLEGAL_COILTYPE As Short = 4
    Public Const ERROR_ILLEGAL_COILTYPE_ROWS As Short = 5
    Public Const ERROR_ILLEGAL_CIRCUITING As Short = 6
    Public Const ERROR_CANT_FIND_SURFACE As Short = 7
    Public Const ERROR_EXECUTE_UNKNOWN As Short = 8

    ' Instantiation of Single Condenser Object throughout the Namespace
    Public condCoil As New clsCondenser

End Module
