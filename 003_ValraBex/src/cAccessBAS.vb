''' <summary>
''' Holds one cAccess per menu, toolbar and edit command. Each field is created by its own New, so
''' every instance of this class gets its own full set. Entries with the same text or image are
''' still separate objects, and setting one never changes another. Apart from the text, the image
''' and the slot after AccessType.String, nearly every entry passes the same arguments. The
''' exceptions are noted at their fields.
''' </summary>
Public Class cAccessBAS

    ''' <summary>
    ''' PileButton and Pile further down are built with identical arguments but are two objects. A
    ''' change made to one is not seen through the other.
    ''' </summary>
    Public PileButton As New cAccess( _
        MsgX("Pile", Nothing), _
        Resource.img.Pile, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public RecipeEdit As New cAccess( _
        MsgX("編集", "Edit"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Field initializers run in declaration order each time a cAccessBAS is constructed, so one
    ''' instance builds 83 cAccess objects, calls MsgX 82 times and reads Resource.img 34 times. If
    ''' any of those calls throws, no cAccessBAS instance is returned. Moving a field therefore
    ''' changes when its MsgX call runs. RecipeDuplicate's first text differs from the shorter one
    ''' used by Duplicate further down, though both supply "Duplicate" as the second text.
    ''' </summary>
    Public RecipeDuplicate As New cAccess( _
        MsgX("複写作成", "Duplicate"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' RecipeRename is the only entry with these rename texts. Like the other recipe commands, it
    ''' passes Nothing for the image, so code that reads its image gets Nothing rather than a
    ''' bitmap.
    ''' </summary>
    Public RecipeRename As New cAccess( _
        MsgX("名前変更", "Rename"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' RecipeDelete closes the recipe group. All four recipe commands, from RecipeEdit to
    ''' RecipeDelete, pass Nothing for the image and Nothing after AccessType.String, so only their
    ''' texts distinguish them.
    ''' </summary>
    Public RecipeDelete As New cAccess( _
        MsgX("削除", "Delete"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public FileMenu As New cAccess( _
        MsgX("ファイル", "File"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' New is a Visual Basic keyword, so the resource member name has to be bracketed to compile.
    ''' </summary>
    Public FileNew As New cAccess( _
        MsgX("新規", "New"), _
        Resource.img.[New], _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Open is not a keyword, so unlike FileNew the resource member needs no brackets here. The
    ''' rest of the arguments match FileNew exactly.
    ''' </summary>
    Public FileOpen As New cAccess( _
        MsgX("開く", "Open"), _
        Resource.img.Open, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' FileSave is the only entry that uses Resource.img.Save. TabRecipeSave also reads "Save" in
    ''' English but takes the SaveAs image instead.
    ''' </summary>
    Public FileSave As New cAccess( _
        MsgX("保存", "Save"), _
        Resource.img.Save, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' The second text "SaveAs" has no space, whereas multi-word entries such as "Cursor Move" and
    ''' "Copy Bitmap" do. Any code that matches on the English text must use this exact spelling.
    ''' </summary>
    Public FileSaveAs As New cAccess( _
        MsgX("名前をつけて保存", "SaveAs"), _
        Resource.img.SaveAs, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' FilePreview is the only entry built with Resource.img.Preview. Apart from its texts and
    ''' image, its arguments are the plain pattern used by most commands.
    ''' </summary>
    Public FilePreview As New cAccess( _
        MsgX("印刷プレビュー", "Preview"), _
        Resource.img.Preview, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' FilePrint and Print below share the first text. FilePrint also supplies an English text and
    ''' the Print image, while Print has neither, so the two entries can display differently.
    ''' </summary>
    Public FilePrint As New cAccess( _
        MsgX("印刷", "Print"), _
        Resource.img.Print, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Within the file group, FileNew through FilePrint each carry an image. FileMenu and FileExit
    ''' are the two that pass Nothing.
    ''' </summary>
    Public FileExit As New cAccess( _
        MsgX("終了", "Exit"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public ToolMenu As New cAccess( _
        MsgX("ツール", "Tool"), _
        Resource.img.Tool, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ToolWindow passes False after AccessType.String, where plain commands pass Nothing. FlatBG,
    ''' PeakAnalysis, TabRecipeEdit and TabRecipeLink do the same.
    ''' </summary>
    Public ToolWindow As New cAccess( _
        MsgX("別ウインドウ", "Window"), _
        Resource.img.ToolWindow, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' CursorButton and MoveButton pass True after AccessType.String. EditCursorMove and
    ''' EditEnterMove below carry the same texts but pass Nothing, so the two pairs are not
    ''' interchangeable.
    ''' </summary>
    Public CursorButton As New cAccess( _
        MsgX("カーソル移動", "Cursor Move"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' MoveButton passes True after AccessType.String, matching CursorButton. Its edit-menu twin,
    ''' EditEnterMove, passes Nothing in that slot.
    ''' </summary>
    Public MoveButton As New cAccess( _
        MsgX("エンターキー移動", "Enter Move"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ExcelButton and EditExcel pass identical arguments, including no image and Nothing after
    ''' AccessType.String. Unlike the cursor and enter-move pairs, these two differ only in being
    ''' separate objects.
    ''' </summary>
    Public ExcelButton As New cAccess( _
        MsgX("Excel用にコピー", "Excel Copy"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' LogYButton is the only entry that passes a Boolean3 value after AccessType.String. The line
    ''' and toggle entries pass a plain Boolean there, and the rest pass Nothing.
    ''' </summary>
    Public LogYButton As New cAccess( _
        MsgX("ログ表示", "Log"), _
        Resource.img.LogY, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Boolean3.False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' PeakButton passes Nothing after AccessType.String. So even though it sits next to LogYButton
    ''' on the same toolbar, it carries no Boolean3 or Boolean state in that slot.
    ''' </summary>
    Public PeakButton As New cAccess( _
        MsgX("ピークズーム", "Peak"), _
        Resource.img.ZoomPeak, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ManualButton uses ZoomManual, one of the five Zoom-prefixed images alongside ZoomPeak,
    ''' ZoomWide, ZoomQuick, ZoomQuickX and ZoomQuickY, plus the plain Zoom image.
    ''' </summary>
    Public ManualButton As New cAccess( _
        MsgX("手入力ズーム", "Manual"), _
        Resource.img.ZoomManual, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' GrayLine and GreenLine pass False after AccessType.String, while BlackLine, BlueLine and
    ''' RedLine pass True. Keep this slot in step with whatever reads it when adding a line type.
    ''' </summary>
    Public GrayLine As New cAccess( _
        MsgX("生データライン", "Raw Line"), _
        Resource.img.GrayLine, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' BlackLine passes True after AccessType.String, as do BlueLine and RedLine. Only GrayLine and
    ''' GreenLine among the line entries pass False.
    ''' </summary>
    Public BlackLine As New cAccess( _
        MsgX("プロファイルライン", "Profile Line"), _
        Resource.img.BlackLine, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' BlueLine is the second of the three line entries that pass True in the slot after
    ''' AccessType.String. Its arguments match BlackLine apart from its texts and image.
    ''' </summary>
    Public BlueLine As New cAccess( _
        MsgX("フィッティングライン", "Fitting Line"), _
        Resource.img.BlueLine, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' RedLine's first text already contains the Latin letters "BG", which also appear in the
    ''' second text "BG Line". RedLine passes True after AccessType.String.
    ''' </summary>
    Public RedLine As New cAccess( _
        MsgX("BGライン", "BG Line"), _
        Resource.img.RedLine, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, True, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' GreenLine passes False after AccessType.String, matching GrayLine and not the other three
    ''' line entries. Swapping this value changes which of the five line entries start out alike.
    ''' </summary>
    Public GreenLine As New cAccess( _
        MsgX("ピークライン", "Peak Line"), _
        Resource.img.GreenLine, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' FlatBG's first text is a full phrase, while its second text is the short "Flat BG". It
    ''' passes False after AccessType.String, just like GreenLine.
    ''' </summary>
    Public FlatBG As New cAccess( _
        MsgX("BGを直線で表示する", "Flat BG"), _
        Resource.img.FlatBG, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' PeakAnalysis passes False after AccessType.String, the same as ToolWindow, FlatBG and the
    ''' two TabRecipe toggles. It is the only entry that uses Resource.img.PeakAnalysis.
    ''' </summary>
    Public PeakAnalysis As New cAccess( _
        MsgX("ピーク解析", "Peak Analysis"), _
        Resource.img.PeakAnalysis, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Among the Pile group, only Pile and PileButton carry an image. The three overlay entries
    ''' that follow pass Nothing for it.
    ''' </summary>
    Public Pile As New cAccess( _
        MsgX("Pile", Nothing), _
        Resource.img.Pile, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' The second MsgX argument is Nothing, so no English text is supplied. The Pile, Keep, Cut,
    ''' Copy, Paste, marker, Print, Load and Search entries do the same.
    ''' </summary>
    Public PileNetBG As New cAccess( _
        MsgX("重ね合わせ(Net+BG)", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' PileNet shares the first-text prefix of PileNetBG and PileBG and differs only in the
    ''' bracketed suffix. It has no image and no second text.
    ''' </summary>
    Public PileNet As New cAccess( _
        MsgX("重ね合わせ(Net)", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' PileBG completes the three overlay entries. All three pass identical arguments apart from
    ''' the first MsgX text.
    ''' </summary>
    Public PileBG As New cAccess( _
        MsgX("重ね合わせ(BG)", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ZoomButton uses the plain Zoom image, while the other zoom entries use the Zoom-prefixed
    ''' variants. It keeps True as the last Boolean before AccessMode.
    ''' </summary>
    Public ZoomButton As New cAccess( _
        MsgX("ズーム", "Zoom"), _
        Resource.img.Zoom, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' WideButton and LockButton both have "Wide" in their second texts but different images:
    ''' ZoomWide and Lock. They are independent objects.
    ''' </summary>
    Public WideButton As New cAccess( _
        MsgX("ワイド", "Wide"), _
        Resource.img.ZoomWide, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' QuickButton's siblings QuickXButton and QuickYButton use the ZoomQuickX and ZoomQuickY
    ''' images. Apart from the last Boolean before AccessMode, their arguments match this entry's.
    ''' </summary>
    Public QuickButton As New cAccess( _
        MsgX("クイックズーム", "Quick"), _
        Resource.img.ZoomQuick, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' QuickXButton and QuickYButton are the only entries whose last Boolean before AccessMode is
    ''' False. QuickButton keeps True there.
    ''' </summary>
    Public QuickXButton As New cAccess( _
        MsgX("クイックX軸ズーム", "X Quick"), _
        Resource.img.ZoomQuickX, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, False, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' QuickYButton mirrors QuickXButton exactly except for its texts and image. Changing one of
    ''' the two False values without the other would make the X and Y quick-zoom entries start out
    ''' differently.
    ''' </summary>
    Public QuickYButton As New cAccess( _
        MsgX("クイックY軸ズーム", "Y Quick"), _
        Resource.img.ZoomQuickY, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, False, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' LockButton is the only entry that uses Resource.img.Lock. Its arguments otherwise follow the
    ''' plain pattern with Nothing after AccessType.String.
    ''' </summary>
    Public LockButton As New cAccess( _
        MsgX("ワイドロック", "Wide Lock"), _
        Resource.img.Lock, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' GraphBitmap near the end repeats this text and image as a separate object.
    ''' </summary>
    Public BitmapButton As New cAccess( _
        MsgX("ビットマップコピー", "Copy Bitmap"), _
        Resource.img.BitmapCopy, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' CSVButton uses the List image, not the CSV image used by GraphCSVSave. Its second text
    ''' "ExcelCopy(List)" is written without spaces.
    ''' </summary>
    Public CSVButton As New cAccess( _
        MsgX("Excel形式でリストコピー", "ExcelCopy(List)"), _
        Resource.img.List, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' CSVSave has no image. GraphCSVSave uses Resource.img.CSV and a different first text.
    ''' </summary>
    Public CSVSave As New cAccess( _
        MsgX("CSVセーブ", "CSV Save"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Keep closes the toolbar group. Its first text is already a Latin word and it passes no
    ''' second text, the same as Pile.
    ''' </summary>
    Public Keep As New cAccess( _
        MsgX("Keep", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public EditCut As New cAccess( _
        MsgX("切り取り", "Cut"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditCopy supplies both texts separately, while Copy further down passes the English word as
    ''' its only text. All three copy-style edit entries carry no image.
    ''' </summary>
    Public EditCopy As New cAccess( _
        MsgX("コピー", "Copy"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditPaste and Paste below differ only in their MsgX arguments, so code that reads the second
    ''' text finds Nothing only on Paste.
    ''' </summary>
    Public EditPaste As New cAccess( _
        MsgX("貼り付け", "Paste"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditInsert follows the plain argument pattern with no image. Every edit entry from EditCut
    ''' to EditExcel shares that pattern, apart from its texts.
    ''' </summary>
    Public EditInsert As New cAccess( _
        MsgX("挿入", "Insert"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditDelete, RecipeDelete and Delete share the same texts but are three separate objects.
    ''' </summary>
    Public EditDelete As New cAccess( _
        MsgX("削除", "Delete"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Apart from its texts, EditCursorMove's arguments are the same as the plain edit commands
    ''' around it. Making it match CursorButton would mean passing True after AccessType.String.
    ''' </summary>
    Public EditCursorMove As New cAccess( _
        MsgX("カーソル移動", "Cursor Move"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditEnterMove has the same argument pattern as EditCursorMove, with Nothing after
    ''' AccessType.String. Its state therefore starts independent of MoveButton's True.
    ''' </summary>
    Public EditEnterMove As New cAccess( _
        MsgX("エンターキー移動", "Enter Move"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' EditExcel is the last edit entry. It is a distinct object from ExcelButton even though every
    ''' argument is identical, so enabling one leaves the other as it was.
    ''' </summary>
    Public EditExcel As New cAccess( _
        MsgX("Excel用にコピー", "Excel Copy"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public Explorer As New cAccess( _
        MsgX("エクスプローラー", "Explorer"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Append has no counterpart with the same texts elsewhere in the class. It uses the plain
    ''' pattern with no image.
    ''' </summary>
    Public Append As New cAccess( _
        MsgX("追加", "Append"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Insert shares its texts with EditInsert.
    ''' </summary>
    Public Insert As New cAccess( _
        MsgX("挿入", "Insert"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Duplicate's first text is shorter than RecipeDuplicate's, but both use "Duplicate" as the
    ''' second text. So a lookup by English text alone would not tell them apart.
    ''' </summary>
    Public Duplicate As New cAccess( _
        MsgX("複写", "Duplicate"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ItemUp and ItemDown form a pair with no images. They differ from each other only in their
    ''' MsgX texts.
    ''' </summary>
    Public ItemUp As New cAccess( _
        MsgX("上へ", "Up"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ItemDown is identical to ItemUp except for its texts. The two are separate objects, so each
    ''' must be updated on its own.
    ''' </summary>
    Public ItemDown As New cAccess( _
        MsgX("下へ", "Down"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Delete is the third entry with these exact texts, after RecipeDelete and EditDelete.
    ''' Updating one of them leaves the other two unchanged.
    ''' </summary>
    Public Delete As New cAccess( _
        MsgX("削除", "Delete"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Cut, Copy and Paste pass their English word as the first MsgX argument. EditCut, EditCopy
    ''' and EditPaste pass Japanese and English separately.
    ''' </summary>
    Public Cut As New cAccess( _
        MsgX("Cut", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Copy passes only the English word as its first MsgX text. This is the same style as Cut and
    ''' Paste, and unlike EditCopy.
    ''' </summary>
    Public Copy As New cAccess( _
        MsgX("Copy", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Paste completes the English-only trio of Cut, Copy and Paste. Each of the three passes
    ''' Nothing for its image and for its second text.
    ''' </summary>
    Public Paste As New cAccess( _
        MsgX("Paste", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public AddMarker As New cAccess( _
        MsgX("マーカー追加", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Like AddMarker above, the marker entries supply only the first MsgX text.
    ''' </summary>
    Public MemoMarker As New cAccess( _
        MsgX("マーカーメモ", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' ResetMarker uses the same plain argument pattern as the other marker entries. Only its
    ''' single MsgX text sets it apart.
    ''' </summary>
    Public ResetMarker As New cAccess( _
        MsgX("マーカー初期位置", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DeleteMarker is the last of the four marker entries. Like RecipeDelete, EditDelete and
    ''' Delete it removes something, but it has different text, so it is not interchangeable with
    ''' them.
    ''' </summary>
    Public DeleteMarker As New cAccess( _
        MsgX("マーカー削除", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public Print As New cAccess( _
        MsgX("印刷", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Load passes only a first text. DatabaseLoad repeats that text with an English one, so the
    ''' two can display differently.
    ''' </summary>
    Public Load As New cAccess( _
        MsgX("ロード", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' Search is the only search entry. It passes no image and no second text.
    ''' </summary>
    Public Search As New cAccess( _
        MsgX("検索", Nothing), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public DatabaseMenu As New cAccess( _
        MsgX("データ", "Data"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseLoad has the same first text as Load but also supplies English.
    ''' </summary>
    Public DatabaseLoad As New cAccess( _
        MsgX("ロード", "Load"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' None of the date entries carries a date or range. Today, This Week, This Month, Yesterday,
    ''' Last Week and Last Month differ from each other only by their texts.
    ''' </summary>
    Public DatabaseToday As New cAccess( _
        MsgX("今日", "Today"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseThisWeek passes the same non-text arguments as DatabaseToday, so it holds no week
    ''' boundary of its own.
    ''' </summary>
    Public DatabaseThisWeek As New cAccess( _
        MsgX("今週", "This Week"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseThisMonth follows the same pattern as DatabaseToday, differing only in its texts.
    ''' </summary>
    Public DatabaseThisMonth As New cAccess( _
        MsgX("今月", "This Month"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseYesterday, like the rest of the date entries, passes Nothing for the image and
    ''' Nothing after AccessType.String.
    ''' </summary>
    Public DatabaseYesterday As New cAccess( _
        MsgX("昨日", "Yesterday"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseLastWeek is another date entry separated from the others only by its texts.
    ''' </summary>
    Public DatabaseLastWeek As New cAccess( _
        MsgX("先週", "Last Week"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseLastMonth follows the same argument pattern as the other date entries.
    ''' </summary>
    Public DatabaseLastMonth As New cAccess( _
        MsgX("先月", "Last Month"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' DatabaseAllDay passes the same arguments as the six date entries before it and likewise
    ''' carries no range. Its first and second texts are the only things that set it apart.
    ''' </summary>
    Public DatabaseAllDay As New cAccess( _
        MsgX("絞込み", "All Day"), _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public TabRecipeName As New cAccess( _
        "", _
        Nothing, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, "", Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' TabRecipeName above is the only entry whose first argument is a plain string rather than
    ''' MsgX text. It also passes a string after AccessType.String, where TabRecipeEdit and
    ''' TabRecipeLink pass False.
    ''' </summary>
    Public TabRecipeEdit As New cAccess( _
        MsgX("編集", "Edit"), _
        Resource.img.Edit, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' TabRecipeLink passes False after AccessType.String, matching TabRecipeEdit. It is the only
    ''' entry that uses Resource.img.Link.
    ''' </summary>
    Public TabRecipeLink As New cAccess( _
        MsgX("リンク", "Link"), _
        Resource.img.Link, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, False, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' TabRecipeSave uses the SaveAs image, the same as FileSaveAs, not the Save image.
    ''' </summary>
    Public TabRecipeSave As New cAccess( _
        MsgX("セーブ", "Save"), _
        Resource.img.SaveAs, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
    Public GraphBitmap As New cAccess( _
        MsgX("ビットマップコピー", "Copy Bitmap"), _
        Resource.img.BitmapCopy, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' GraphCSVSave's second text "CSV Save" is the same as CSVSave's, while their first texts and
    ''' images differ. Matching on the English text alone would therefore not distinguish them.
    ''' </summary>
    Public GraphCSVSave As New cAccess( _
        MsgX("CSV形式で保存", "CSV Save"), _
        Resource.img.CSV, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    ''' <summary>
    ''' GraphExcelCopy is the only entry with Resource.img.ExcelCopy. Its second text "Excel Save"
    ''' matches neither ExcelButton's "Excel Copy" nor CSVButton's "ExcelCopy(List)".
    ''' </summary>
    Public GraphExcelCopy As New cAccess( _
        MsgX("Excel形式でコピー", "Excel Save"), _
        Resource.img.ExcelCopy, _
        Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, True, True, True, _
        AccessMode.Normal, AccessType.String, Nothing, Nothing, Nothing, Nothing _
    )
    '------------------------------------------------------------------------------------------------------------
End Class
