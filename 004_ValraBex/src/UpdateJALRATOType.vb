''' SPCのMCAを呼び出すか判定
Public Enum SimulationMCA
    ''' <summary>
    ''' Normal is the first member and so has the value 0, which is what any unassigned variable of
    ''' this enum holds.
    ''' </summary>
    Normal
    MeasureHV
    MeasurePHA
    MeasureXRD
    MeasureSC
End Enum

Public Enum ScaleStyle
    None
    Scale
    Scale12
    Line
    Scale1
End Enum

'''SPCの制御命令
Public Enum iCommandEnum
    ''' <summary>
    ''' Values are given explicitly where they jump: Check 1, Execute 2, Busy 3, Abort 6, Cancel 7,
    ''' ShowMonitor 9, CloseMonitor 10. No member has the value 4, 5 or 8.
    ''' </summary>
    Check = 1
    Execute
    Busy
    Abort = 6
    Cancel
    ShowMonitor = 9
    CloseMonitor
End Enum

Public Enum Boolean3
    ''' <summary>
    ''' True is -1 to match the integer value of a Visual Basic True, and Null takes the next value,
    ''' 1.
    ''' </summary>
    [True] = -1
    [False] = 0
    Null
End Enum

Public Enum CurveUnit
    ppm
    Percent
End Enum

Public Enum MarkerMode
    Normal
    MoveX
    MoveY
    X
    Y
End Enum

Public Enum MainLine
    K
    L
    M
    Ka
    Kb
    La
    Lb
    Ll
    Le
    Lg
    Ma
    I02
    I03
    Kb13
    Km3
    Km5
    Lb12
    None
End Enum

Public Enum ActionBoxStyle
    Normal
    Title
    Cell
End Enum

Public Enum AccessType
    ''' <summary>
    ''' Square brackets let the keywords String, Boolean, Date and Enum serve as member names; the
    ''' values run from 0 to 9 in declaration order.
    ''' </summary>
    [String]
    Number
    [Boolean]
    [Date]
    [Enum]
    Time
    Table
    Text
    Password
    Combo
End Enum

Public Enum GroupCorrectionMode
    None
    ROI1
    ROI12
End Enum

Public Enum iModeJALRATO
    Normal
    Omega
End Enum

Public Enum GroupCurveMode
    ROI
    Ka
    Kb
    La
    Lb
    Net
    FP
    Balance
    Weight
End Enum

Public Enum GroupScatterMode
    None
    BG
    NetBG
    Area
    Net
End Enum

Public Enum GroupBGMode
    ''' <summary>
    ''' Values follow position, so None is 6 and sits between Line9 and BG10mm, and BGAuto is 12.
    ''' </summary>
    Normal
    Line1
    Line3
    Line5
    Line7
    Line9
    None
    BG10mm
    BG30mm
    BG50mm
    BG70mm
    BG90mm
    BGAuto
End Enum

Public Enum MoveModeXRDEnum
    [Step]
    Scan
End Enum

Public Enum GroupXRF
    XRF1
    XRF2
    XRF3
    XRF4
End Enum

Public Enum Edge
    K
    L1
    L2
    L3
    ''' <summary>
    ''' The engine's edge loops (cXRFEngine.3) run from K to M3 over four slots, so M3 is the last of them.
    ''' </summary>
    M3 = L3
    ''' <summary>
    ''' Implicit numbering resumes from M3's value of 3, so L is 4 and Max is 5.
    ''' </summary>
    L
    ''' <summary>
    ''' Max comes last.
    ''' </summary>
    Max
End Enum

Public Enum Line
    ''' <summary>
    ''' No member has an explicit value, so Ka1 is 0 and each later member is one higher, making KM4
    ''' 59 and Max 60. Inserting a member anywhere shifts every value after it.
    ''' </summary>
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
    a1
    a2
    a11
    a12
    b1
    b2
    b3
    b4
    b5
    b5a
    b6
    b7
    b9
    b15
    ee
    g1
    g2
    g3
    g4
    g5
    l
    Ka3
    Ka4
    Kb
    Kb4
    Kb5
    Lb17
    Ln
    Lr
    M_N
    M_O
    Ma1
    Mb
    Mz3
    KL2
    KL3
    KM2
    KM3
    KM4
    ''' <summary>
    ''' Max equals the member count, so new lines go before it.
    ''' </summary>
    Max
End Enum

Public Enum GraphDragMode
    None
    Drag
    Scroll
    ScrollX
    ScrollY
End Enum

Public Enum GraphMark
    Dot
    Cross
    Circle
    Box
    Plot
    Round
End Enum

Public Delegate Sub DialogAction(ByVal Result As System.Windows.Forms.DialogResult)
Public Delegate Sub Action(ByVal Tag As Object)
Public Delegate Sub ActionPaper(ByVal Paper As cPaper)
Public Delegate Function Check() As Boolean
Public Delegate Function FormulaVariable(ByVal Text As String) As Double
Public Delegate Sub InputBoxAction3(ByVal Text As String)
Public Delegate Function InputAction(ByVal Text As String) As String
Public Delegate Function ActionResult() As Boolean

''' 文字の寄せ（cCanvas.BoxText と同じ -1 左, 0 中央, 1 右）
Public Enum eAlign
    Left = -1
    Center = 0
    Right = 1
End Enum

''' 枠の描き方（cCanvas.FrameBox の Step）
Public Enum Style
    ''' <summary>
    ''' The brackets let the keyword String serve as the only member, and its value is 0.
    ''' </summary>
    [String]
End Enum
