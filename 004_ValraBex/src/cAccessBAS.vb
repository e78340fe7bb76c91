''' <summary>
''' Holds the labels and icons for the program's buttons and menu commands as one cAccess instance
''' per command, built when a cAccessBAS is created. Every entry passes the same values in every
''' argument position except three: the MsgX text (a Japanese string plus an English string or
''' Nothing), an img member or Nothing, and the fourteenth argument. That argument is Nothing except
''' in eleven tool entries that pass True, False or Boolean3.False. Indentation groups commands
''' under the entry above them only visually; nothing in the code links a child to its parent.
''' </summary>
Public Class cAccessBAS
    ''' <summary>
    ''' Field initializers run in declaration order each time a cAccessBAS is constructed, so MsgX
    ''' and every img member are evaluated again per instance. To add a command, copy a line and
    ''' change only the text, the image and, if needed, the fourteenth argument.
    ''' </summary>
    Public StartButton As New cAccess(MsgX("開始", "Start"), img.Start, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public StopButton As New cAccess(MsgX("停止", "Stop"), img.Stop, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public PauseButton As New cAccess(MsgX("一時停止", "Pause"), img.Pause, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    ''' <summary>
    ''' PileButton and Pile further down pass identical arguments yet are two distinct cAccess
    ''' objects, so anything set on one is not seen through the other. Both pass Nothing as the
    ''' English text.
    ''' </summary>
    Public PileButton As New cAccess(MsgX("Pile", Nothing), img.Pile, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

    ''' <summary>
    ''' FileMenu and FileExit pass Nothing for the image, while the other File entries each take
    ''' their own img member.
    ''' </summary>
    Public FileMenu As New cAccess(MsgX("ファイル", "File"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' New is a reserved word, so the img member is written as the escaped identifier [New].
        ''' </summary>
        Public FileNew As New cAccess(MsgX("新規", "New"), img.[New], Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FileOpen As New cAccess(MsgX("開く", "Open"), img.Open, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FileSave As New cAccess(MsgX("保存", "Save"), img.Save, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FileSaveAs As New cAccess(MsgX("名前をつけて保存", "SaveAs"), img.SaveAs, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FilePreview As New cAccess(MsgX("印刷プレビュー", "Preview"), img.Preview, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FilePrint As New cAccess(MsgX("印刷", "Print"), img.Print, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public FileExit As New cAccess(MsgX("終了", "Exit"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

    Public ToolMenu As New cAccess(MsgX("ツール", "Tool"), img.Tool, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' From here through PeakAnalysis the fourteenth argument is set explicitly; ToolWindow
        ''' starts with False.
        ''' </summary>
        Public ToolWindow As New cAccess(MsgX("別ウインドウ", "Window"), img.ToolWindow, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, False, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' CursorButton and MoveButton pass True, while EditCursorMove and EditEnterMove below
        ''' carry the same text but pass Nothing. Each pair therefore starts from different values
        ''' in that position.
        ''' </summary>
        Public CursorButton As New cAccess(MsgX("カーソル移動", "Cursor Move"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, True, Nothing, Nothing, Nothing, False)
        Public MoveButton As New cAccess(MsgX("エンターキー移動", "Enter Move"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, True, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' ExcelButton and EditExcel pass exactly the same arguments, including Nothing in the
        ''' fourteenth position.
        ''' </summary>
        Public ExcelButton As New cAccess(MsgX("Excel用にコピー", "Excel Copy"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' This is the only entry passing a Boolean3 value in the fourteenth position; the rest of
        ''' the class uses True, False or Nothing there.
        ''' </summary>
        Public LogYButton As New cAccess(MsgX("ログ表示", "Log"), img.LogY, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Boolean3.False, Nothing, Nothing, Nothing, False)
        Public PeakButton As New cAccess(MsgX("ピークズーム", "Peak"), img.ZoomPeak, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public ManualButton As New cAccess(MsgX("手入力ズーム", "Manual"), img.ZoomManual, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' Of the five line entries, BlackLine, BlueLine and RedLine pass True in the fourteenth
        ''' position, while GrayLine and GreenLine pass False.
        ''' </summary>
        Public GrayLine As New cAccess(MsgX("生データライン", "Raw Line"), img.GrayLine, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, False, Nothing, Nothing, Nothing, False)
        Public BlackLine As New cAccess(MsgX("プロファイルライン", "Profile Line"), img.BlackLine, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, True, Nothing, Nothing, Nothing, False)
        Public BlueLine As New cAccess(MsgX("フィッティングライン", "Fitting Line"), img.BlueLine, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, True, Nothing, Nothing, Nothing, False)
        Public RedLine As New cAccess(MsgX("BGライン", "BG Line"), img.RedLine, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, True, Nothing, Nothing, Nothing, False)
        Public GreenLine As New cAccess(MsgX("ピークライン", "Peak Line"), img.GreenLine, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, False, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' FlatBG and PeakAnalysis pass False in the fourteenth position, like GrayLine.
        ''' </summary>
        Public FlatBG As New cAccess(MsgX("BGを直線で表示する", "Flat BG"), img.FlatBG, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, False, Nothing, Nothing, Nothing, False)
        Public PeakAnalysis As New cAccess(MsgX("ピーク解析", "Peak Analysis"), img.PeakAnalysis, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, False, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' Pile and the three entries under it give only Japanese text, with Nothing for English.
        ''' Those three entries also pass Nothing for the image.
        ''' </summary>
        Public Pile As New cAccess(MsgX("Pile", Nothing), img.Pile, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
            Public PileNetBG As New cAccess(MsgX("重ね合わせ(Net+BG)", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
            Public PileNet As New cAccess(MsgX("重ね合わせ(Net)", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
            Public PileBG As New cAccess(MsgX("重ね合わせ(BG)", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

    ''' <summary>
    ''' Every entry from ZoomButton through BitmapButton and CSVButton supplies an image; CSVSave is
    ''' the first after them with Nothing.
    ''' </summary>
    Public ZoomButton As New cAccess(MsgX("ズーム", "Zoom"), img.Zoom, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public WideButton As New cAccess(MsgX("ワイド", "Wide"), img.ZoomWide, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public QuickButton As New cAccess(MsgX("クイックズーム", "Quick"), img.ZoomQuick, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public QuickXButton As New cAccess(MsgX("クイックX軸ズーム", "X Quick"), img.ZoomQuickX, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public QuickYButton As New cAccess(MsgX("クイックY軸ズーム", "Y Quick"), img.ZoomQuickY, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public LockButton As New cAccess(MsgX("ワイドロック", "Wide Lock"), img.Lock, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    ''' <summary>
    ''' BitmapButton and GraphBitmap at the end of the class pass identical text and image but
    ''' remain separate objects.
    ''' </summary>
    Public BitmapButton As New cAccess(MsgX("ビットマップコピー", "Copy Bitmap"), img.BitmapCopy, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public CSVButton As New cAccess(MsgX("Excel形式でリストコピー", "ExcelCopy(List)"), img.List, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' CSVSave has no image, unlike GraphCSVSave, whose English text is also "CSV Save" but
        ''' which passes img.CSV.
        ''' </summary>
        Public CSVSave As New cAccess(MsgX("CSVセーブ", "CSV Save"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    ''' <summary>
    ''' Keep passes the same string as its Japanese text with Nothing for English. Keep and all
    ''' eight Edit entries below pass Nothing for the image.
    ''' </summary>
    Public Keep As New cAccess(MsgX("Keep", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' EditInsert and EditDelete share their text with Insert and Delete in the Explorer group.
        ''' The two groups are separate fields, so if the wording changes, each must be updated on
        ''' its own.
        ''' </summary>
        Public EditCut As New cAccess(MsgX("切り取り", "Cut"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditCopy As New cAccess(MsgX("コピー", "Copy"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditPaste As New cAccess(MsgX("貼り付け", "Paste"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditInsert As New cAccess(MsgX("挿入", "Insert"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditDelete As New cAccess(MsgX("削除", "Delete"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditCursorMove As New cAccess(MsgX("カーソル移動", "Cursor Move"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditEnterMove As New cAccess(MsgX("エンターキー移動", "Enter Move"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public EditExcel As New cAccess(MsgX("Excel用にコピー", "Excel Copy"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

    ''' <summary>
    ''' Explorer and every entry under it through Print pass Nothing for the image.
    ''' </summary>
    Public Explorer As New cAccess(MsgX("エクスプローラー", "Explorer"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Append As New cAccess(MsgX("追加", "Append"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Insert As New cAccess(MsgX("挿入", "Insert"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Duplicate As New cAccess(MsgX("複写", "Duplicate"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public ItemUp As New cAccess(MsgX("上へ", "Up"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public ItemDown As New cAccess(MsgX("下へ", "Down"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Delete As New cAccess(MsgX("削除", "Delete"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' Cut, Copy and Paste give English words as the first MsgX argument with Nothing as the
        ''' second, whereas EditCut, EditCopy and EditPaste give both Japanese and English.
        ''' </summary>
        Public Cut As New cAccess(MsgX("Cut", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Copy As New cAccess(MsgX("Copy", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Paste As New cAccess(MsgX("Paste", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        ''' <summary>
        ''' RangeAppend, the four marker entries and Print pass only Japanese text, with Nothing for
        ''' English.
        ''' </summary>
        Public RangeAppend As New cAccess(MsgX("領域追加", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public AddMarker As New cAccess(MsgX("マーカー追加", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public MemoMarker As New cAccess(MsgX("マーカーメモ", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public ResetMarker As New cAccess(MsgX("マーカー初期位置", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DeleteMarker As New cAccess(MsgX("マーカー削除", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public Print As New cAccess(MsgX("印刷", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    ''' <summary>
    ''' Load shares its Japanese text with DatabaseLoad but passes Nothing for English, where
    ''' DatabaseLoad passes "Load". Search likewise has Japanese text only.
    ''' </summary>
    Public Load As New cAccess(MsgX("ロード", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public Search As New cAccess(MsgX("検索", Nothing), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    ''' <summary>
    ''' DatabaseMenu and its eight entries pass Nothing for the image; the date-range entries differ
    ''' only in their text.
    ''' </summary>
    Public DatabaseMenu As New cAccess(MsgX("データ", "Data"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseLoad As New cAccess(MsgX("ロード", "Load"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseToday As New cAccess(MsgX("今日", "Today"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseThisWeek As New cAccess(MsgX("今週", "This Week"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseThisMonth As New cAccess(MsgX("今月", "This Month"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseYesterday As New cAccess(MsgX("昨日", "Yesterday"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseLastWeek As New cAccess(MsgX("先週", "Last Week"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseLastMonth As New cAccess(MsgX("先月", "Last Month"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
        Public DatabaseAllDay As New cAccess(MsgX("絞込み", "All Day"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

    ''' <summary>
    ''' Each of the three Graph entries supplies an image. GraphExcelCopy's English text "Excel
    ''' Copy" matches ExcelButton and EditExcel, which have none.
    ''' </summary>
    Public GraphBitmap As New cAccess(MsgX("ビットマップコピー", "Copy Bitmap"), img.BitmapCopy, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public GraphCSVSave As New cAccess(MsgX("CSV形式で保存", "CSV Save"), img.CSV, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)
    Public GraphExcelCopy As New cAccess(MsgX("Excel形式でコピー", "Excel Copy"), img.ExcelCopy, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, AccessType.String, Nothing, Nothing, Nothing, Nothing, False)

End Class
