' Declares the delegate signatures and enumerations used across the program: callback shapes for
' bars, papers, dialogs, input boxes and formula variables, and value sets for access, edges and
' lines, XRD motors and scans, graph and cell display, background and curve modes, simulation,
' machine and board state, judging and alignment. Several enums set explicit values so that
' members can alias one another or match other constants, and trailing Max members mark how many
' slots a range covers.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Delegate Sub ActionBar(ByVal Bar As cBar)
Public Delegate Sub ActionPaper(ByVal Paper As cPaper)
Public Delegate Sub BuildDialog(ByVal Dialog As cDialog)
Public Delegate Function Check() As Boolean
Public Delegate Sub DialogAction(ByVal Result As DialogResult)
Public Delegate Function FormulaVariable(ByVal Text As String) As Double
Public Delegate Function InputAction(ByVal Text As String) As String
Public Delegate Sub InputBoxAction(ByVal Text As String)
''' <summary>
''' Has the same signature as InputBoxAction, but it is a distinct delegate type, so an instance of
''' one cannot be assigned to a variable of the other without wrapping it.
''' </summary>
Public Delegate Sub InputBoxAction3(ByVal Text As String)

Public Enum TestEnum
    XYZ
    ABC
    DEF
    A123
    ''' <summary>
    ''' Brackets let the keywords True and False serve as member names, and code must qualify them
    ''' as TestEnum.True and TestEnum.False.
    ''' </summary>
    [True]
    [False]
End Enum

Public Enum AccessMode
    ''' <summary>
    ''' Normal
    ''' </summary>
    Normal
    ''' <summary>
    ''' Recipe
    ''' </summary>
    Recipe
    ''' <summary>
    ''' Data
    ''' </summary>
    Data
    ''' <summary>
    ''' Result
    ''' </summary>
    Result
    ''' <summary>
    ''' Measure
    ''' </summary>
    Measure
End Enum

Public Enum AccessType
    [String]
    Number
    [Boolean]
    [Date]
    [Enum]
    ''' <summary>
    ''' Numerical is an alias that takes Number's value 1, so the two names compare equal and the
    ''' enum has only five distinct values.
    ''' </summary>
    Numerical = Number
End Enum

Public Enum Edge
    K = 0
    L1 = 1
    L2 = 2
    L3 = 3
    ''' <summary>
    ''' The engine's edge loops (cXRFEngine.3) run from K to M3 over four slots, so M3 is the last of them.
    ''' </summary>
    M3 = L3
    ''' <summary>
    ''' Max is one past L3, which gives the count of the four edge slots 0 to 3.
    ''' </summary>
    Max = 4
End Enum

Public Enum Line
    Ka1
    Ka2
    Kb1
    Kb13
    Kb3
    Kb2
    Lb3
    Lb4
    Lg3
    Lg2
    Lg23
    Lb1
    Le
    Lg1
    Lg6
    La1
    Lb2
    La2
    Lb5
    Lb6
    Ll
    ''' <summary>
    ''' Max gets 21, the count of the lines listed before it. The entries after it continue from 22,
    ''' so a loop from 0 to Max - 1 never reaches them.
    ''' </summary>
    Max
    KL2
    KL3
    KM2
    KM3
    KM4
    Ka3
    Ka4
    Kb
    Kb4
    Kb5
    Lb9
    Lb10
    Lb15
    Lb17
    Le1
    Lg8
    Ln
    Lr
    M_N
    M_O
    Ma1
    Mb
    Mz3
End Enum

Public Enum MainLine
    K = 0
    L = 1
    M = 2
    Ka = 3
    Kb = 4
    La = 5
    Lb = 6
    Ll = 7
    Le = 8
    Lg = 9
    Ma = 10
    ''' <summary>
    ''' I02 continues implicitly from Ma = 10, so it is 11, and None ends at 17.
    ''' </summary>
    I02
    I03
    Kb13
    Km3
    Km5
    Lb12
    None
End Enum

Public Enum ScanXRDEnum
    Theta
    ThetaD
    Omega
    Angle
    PoleA
    PoleB
    PoleG
End Enum

Public Enum MotorXRD
    Angle1
    Angle2
    PoleA
    PoleB
    PoleG
    AngleX
End Enum

Public Enum MoveModeXRDEnum
    [Step]
    Scan
End Enum

Public Enum ProgramMode
    Maintenance
    Engineer
    [Operator]
End Enum

Public Enum ItemBoxStyle
    Normal
    Title
    Cell
End Enum

Public Enum MarkerMode
    Normal
    MoveX
    MoveY
    X
    Y
End Enum

Public Enum GraphMark
    Dot
    Cross
    Circle
    Box
    Null
    Square
End Enum

Public Enum Boolean3
    ''' <summary>
    ''' True is -1 and False is 0, the same values VB gives CInt(True) and CInt(False), so Null is
    ''' the only value outside the Boolean range.
    ''' </summary>
    [True] = -1
    [False] = 0
    Null = 1
End Enum

Public Enum CellMode
    TextBox
    NumberBox
    CheckBox
    TableBox
    ColorBox
    ActionBox
    Action
    OnOff
    Table
End Enum

Public Enum GraphDragMode
    None
    Drag
    Scroll
    ScrollX
    ScrollY
End Enum

Public Enum CurveUnit
    ppm
    Percent
End Enum

Public Enum ScaleStyle
    None
    Scale
    Scale12
    Line
    Scale1
End Enum

Public Enum GroupBGMode
    Normal
    Line1
    Line3
    Line5
    Line7
    Line9
    None
    Exponential
    Square
    Ten
    MicroXRF_Fit_Background
    MicroXRF_Software_Background
    FP
End Enum

Public Enum GroupCorrectionMode
    None
    ROI1
    ROI12
End Enum

Public Enum GroupXRF
    XRF1
    XRF2
    XRF3
    XRF4
End Enum

Public Enum GroupCurveMode
    ROI
    Ka
    Kb
    La
    Lb
    Net
    FP
    Weight
End Enum

Public Enum GroupScatterMode
    None
    BG
    NetBG
    Total
    Background
End Enum

Public Enum SimulationMCA
    Normal
    MeasureHV
    MeasurePHA
    MeasureXRD
    MeasureSC
End Enum
Public Enum SimulationSC
    Normal
    MeasureHV
    MeasurePHA
    MeasureXRD
    MeasureSC
    MeasureOmega
    MeasureCalib
End Enum
Public Enum MachineStatus
    ''' <summary>
    ''' Values rise with activity, so Off and Error are the only negative states.
    ''' </summary>
    Busy = 2
    Ready = 1
    Wait = 0
    Off = -1
    [Error] = -2
End Enum
''' <summary>
''' ボードの状態（STS）: 未接続なら 0（Command の既定の答え）、エラーの後の未初期化は -2。
''' </summary>
Public Enum HIDResult
    NotOpen = 0
    Reset = -2
End Enum
''' <summary>
''' 判定（cResult.Judge）: 判定のないデータは Null。
''' </summary>
Public Enum eJudge
    ''' <summary>
    ''' NoData takes Boolean3.Null's value 1, so it converts to and from Boolean3.Null with a plain
    ''' cast.
    ''' </summary>
    NoData = Boolean3.Null
End Enum
''' <summary>
''' 表の文字の寄せ（cListViewYY の列）。
''' </summary>
Public Enum eAlign
    Left
    Center
    Right
End Enum
