' Holds one calibration-curve definition: the standard samples, their certified compositions, and
' per-element curve pages and values kept as public fields. NewSetupSample and NewSetupCertify
' build cSetup editors bound to this object. MakeSampleElement then rebuilds Sample and Element
' from the Certify entries, using ToolXRF.AnalysisCertify to find which elements each composition
' names. cCurveValue and cCurvePage are plain field holders with no behaviour of their own.
Imports System.Xml.Serialization

''' <summary>
''' 検量線データ
''' </summary>
Public Class cCurveData

    Public Number As Integer = 1
    Public Sample As String
    Public Element As String
    ''' <summary>
    ''' Each entry is "sample name;composition", and the composition uses the AnalysisCertify
    ''' format.
    ''' </summary>
    Public Certify As New List(Of String)
    Public Page As New List(Of cCurvePage)
    Public Value As New List(Of cCurveValue)
    Public Hide As New List(Of String)
    Public Shared Extension As String = ".curve"

    ''' <summary>
    ''' Returns Nothing in every case.
    ''' </summary>
    Public Function Validate() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' 単位変換（表示用）の取得
    ''' </summary>
    Function TableUnit() As Dictionary(Of String, String)
        Dim Table As New Dictionary(Of String, String)
        Table.Add("ppm", "ppm")
        Table.Add("Percent", "%")
        Return Table
    End Function

    ''' <summary>
    ''' 標準設定セットアップの生成
    ''' </summary>
    ''' <returns></returns>
    Public Function NewSetupSample() As cSetup
        Dim tCurveSample As New cSetup("CurveSample", MsgX("標準試料設定", "Sample Setup"), Me)
        With tCurveSample.Page(Nothing, Nothing).Panel("Item", "項目", Me)
            .Item("Sample", MsgX("試料名", "Sample"))
            .Item("Element", MsgX("元素", "Element"), CellMode.TextBox, New InputAction(AddressOf Basic.InputMultiElement))
            .Item("Number", "繰り返し測定数")
        End With
        Return tCurveSample
    End Function

    ''' <summary>
    ''' 認証値セットアップの生成
    ''' </summary>
    ''' <returns></returns>
    Function NewSetupCertify() As cSetup
        Dim tCurveCertify As New cSetup("CurveCertify", MsgX("認証値設定", "Certify Setup"), Me)
        With tCurveCertify.Page(Nothing, Nothing)
            ' The Multi editor is given this object's Certify list, so it works on the same list
            ' that MakeSampleElement reads.
            .Multi("Certify", "認証値", Certify)
        End With
        Return tCurveCertify
    End Function

    ''' <summary>
    ''' 認証値から試料名と元素名を作成
    ''' </summary>
    Sub MakeSampleElement()
        ' One flag per atom index, so an element named by several samples is recorded once, and
        ' the result follows the mAtom table order rather than the input order.
        Dim ElementReg(mAtom.AtomMax - 1) As Boolean
        Sample = ""
        For Each Text As String In Certify
            Dim Ar() As String = Split(Text, ";")
            Me.Sample = Basic.CSV(Sample, Trim(Ar(0)))
            ' An entry without ';' or with more than one ';' adds only its sample name and no
            ' elements.
            If Ar.Length = 2 Then
                Dim Err As String = Nothing
                ' Err is not checked. A bad composition returns an empty table and simply adds no
                ' elements.
                Dim Table As Dictionary(Of String, String) = ToolXRF.AnalysisCertify(Err, Ar(1))
                For Each elem As String In Table.Keys
                    ElementReg(mAtom.AtomData(elem).Index) = True
                Next
            End If
        Next
        Element = ""
        ' For "A;Fe,Cr18" and "B;Ni,Cr20", Cr, Fe and Ni each appear once in Element, in mAtom
        ' table order.
        For i As Integer = 0 To mAtom.AtomMax - 1
            If ElementReg(i) Then
                Me.Element = Basic.CSV(Element, mAtom.AtomBase(i).Name)
            End If
        Next
    End Sub

End Class

Public Class cCurveValue
    Public Name As String
    Public Index As Integer
    Public Element As String
    Public Value As String
End Class

''' <summary>
''' XRFパラメータ
''' </summary>
''' <remarks></remarks>
Public Class cCurvePage
    Public Element As String
    Public Order As Integer = 1
    Public Origin As Boolean = False
    Public CurveA As String
    Public CurveB As String
    Public CurveC As String
    Public CurveR2 As String

    Public GraphX1 As Double
    Public GraphY1 As Double
    Public GraphX2 As Double
    Public GraphY2 As Double

    Public DataX As New List(Of Double)
    Public DataY As New List(Of Double)
    Public Certify As New List(Of String)

End Class
