''' <summary>
''' Builds a fixed set of cImage objects, one per public field, each from the string handed to the
''' cImage constructor. Field initializers run in declaration order whenever a cImageBAS is
''' instantiated, so a new instance creates all of them at once. Callers reach an image by reading
''' its field directly. Because the fields are public and writable, assigning one replaces it for
''' every holder of that instance. Most strings equal the field name, but BG and BGV pass names
''' ending in .bmp, so renaming a field does not change the string its image is built from.
''' </summary>
Public Class cImageBAS

    Public Pause As New cImage("Pause")
    Public DetailProfile As New cImage("DetailProfile")
    Public ValueD As New cImage("ValueD")
    Public Theta2 As New cImage("Theta2")
    Public HKL As New cImage("HKL")
    Public List As New cImage("List")
    Public Ralvinor As New cImage("Ralvinor")
    ''' <summary>
    ''' Program is built from the same name as Ralvinor, so the two fields hold separate cImage objects
    ''' for one resource. Giving Program its own image means giving it its own string here.
    ''' </summary>
    Public Program As New cImage("Ralvinor")
    Public ZaldefenTo As New cImage("ZaldefenTo")
    Public BG As New cImage("BG.bmp")
    Public BGV As New cImage("BGV.bmp")

    Public Lock As New cImage("Lock")
    Public ExcelCopy As New cImage("ExcelCopy")
    Public CSV As New cImage("CSV")


    Public [New] As New cImage("New")
    Public Open As New cImage("Open")
    Public Save As New cImage("Save")
    Public SaveAs As New cImage("SaveAs")
    Public Print As New cImage("Print")
    Public Preview As New cImage("Preview")

    Public Tool As New cImage("Tool")
    Public ToolWindow As New cImage("ToolWindow")

    Public Zoom As New cImage("Zoom")
    Public ZoomWide As New cImage("ZoomWide")
    Public ZoomPeak As New cImage("ZoomPeak")
    Public ZoomManual As New cImage("ZoomManual")
    Public ZoomQuickX As New cImage("ZoomQuickX")
    Public ZoomQuickY As New cImage("ZoomQuickY")
    Public ZoomQuick As New cImage("ZoomQuick")

    Public Link As New cImage("Link")
    Public Edit As New cImage("Edit")
    Public Arrow As New cImage("Arrow")


    Public XGSet As New cImage("XGSet")
    Public LightON As New cImage("LightON")
    Public LightOFF As New cImage("LightOFF")
    Public SCRead As New cImage("SCRead")
    Public Start As New cImage("Start")
    Public [Stop] As New cImage("Stop")
    Public XGAging As New cImage("XGAging")

    Public Maintenance As New cImage("Maintenance")


    '機能
    Public JALRATOData As New cImage("JALRATOData")
    Public JALRATORecipe As New cImage("JALRATORecipe")
    Public ReportMonitor As New cImage("ReportMonitor")
    Public GraphMonitor As New cImage("GraphMonitor")
    Public ErrorMonitor As New cImage("ErrorMonitor")

    Public Setup As New cImage("Setup")
    Public PointAnalysis As New cImage("PointAnalysis")
    Public ResultAnalysis As New cImage("ResultAnalysis")
    Public BatchAnalysis As New cImage("BatchAnalysis")
    Public Measure As New cImage("Measure")
    Public MeasureGroup As New cImage("MeasureGroup")
    Public Analysis As New cImage("Analysis")
    Public [Option] As New cImage("Option")
    Public Monitor As New cImage("Monitor")

    Public Log As New cImage("Log")
    Public LogY As New cImage("LogY")
    Public BitmapCopy As New cImage("BitmapCopy")
    Public PeakAnalysis As New cImage("PeakAnalysis")
    Public GrayLine As New cImage("GrayLine")
    Public BlackLine As New cImage("BlackLine")
    Public BlueLine As New cImage("BlueLine")
    Public RedLine As New cImage("RedLine")
    Public GreenLine As New cImage("GreenLine")
    Public FlatBG As New cImage("FlatBG")

    Public Pile As New cImage("Pile")

    Public MainAnalysis As New cImage("MainAnalysis")
    Public MainAutoMeasure As New cImage("MainAutoMeasure")
    Public MainCalibrationXRD As New cImage("MainCalibrationXRD")
    Public MainCompare As New cImage("MainCompare")
    Public MainCurve As New cImage("MainCurve")
    Public MainMeasure As New cImage("MainMeasure")
    Public MainMeasureHV As New cImage("MainMeasureHV")
    Public MainMeasurePHA As New cImage("MainMeasurePHA")
    Public MainMeasureSC As New cImage("MainMeasureSC")
    Public MainMonitor As New cImage("MainMonitor")
    Public MainOmegaScan As New cImage("MainOmegaScan")
    Public MainPoleFiguer As New cImage("MainPoleFiguer")
    Public MainXGAging As New cImage("MainXGAging")

    Public MainPile As New cImage("MainPile")

End Class
