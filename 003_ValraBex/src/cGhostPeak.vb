''' <summary>
''' ゴーストピークの作業データ（Ralvinor.MainGhost）: 何を持つかはどこにも書かれていないので、
''' 他のダイアログのデータと同じ宣言だけを持つ。
''' </summary>
Public Class cGhostPeak
    Inherits cData

    Public Sub New()
        MyBase.New(RecipePath("*" & Extension))
    End Sub

    Public Const Extension = ".GhostPeak"
End Class
