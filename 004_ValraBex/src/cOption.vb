''' <summary>
''' Groups independent Boolean option flags, each False until set by other code; nothing in this
''' class reads or combines them.
''' </summary>
Public Class cOption

    Public MeasureGroup As Boolean

    Public AnalysisGroup As Boolean
    Public MachineGroup As Boolean

    Public AnalysisPile As Boolean

    Public MainXRF As Boolean
    Public MainXRD As Boolean

    Public BaseXRF As Boolean
    Public BaseXRD As Boolean
    Public BaseSC As Boolean

    Public PoleFigure As Boolean

End Class
