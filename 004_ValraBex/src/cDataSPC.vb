' Holds one measurement record made of sample information, a judgment result, a spectrum with XRF
' and XRD entries, and an optional picture. It reads that record from an XRD text export or a
' zipped archive, writes it back through the work folder, and registers it in the database.
' Loading, saving and the Execute methods all work on the shared Spectrum lists, and renumbering
' or adding entries always ends in Spectrum.Build. Printing goes through NewPrinter, which hands
' PrintPage and PrintMargin to cPrinter as page and footer callbacks.
Imports System.IO

'*******************************************************************************
'X線データクラス
'*******************************************************************************
Public Class cDataSPC
	Inherits cData
	'========================================================
	'定数

	Public Shared Extension As String = ".spc"

	'========================================================
	'変数

	Public WithEvents Sample As cSample
	''' <summary>
	''' Result and Spectrum are replaced wholesale by the load methods, so outside handlers that
	''' were attached to the old instances no longer see events from the new ones.
	''' </summary>
	Public WithEvents Result As cResult
	Public WithEvents Spectrum As cSpectrum
	''' <summary>
	''' Held as a copy that is independent of its source file, so the file can be overwritten by a
	''' later save; SaveSub writes it as a JPEG beside the spectrum when it is set.
	''' </summary>
	Public Picture As Bitmap
	''' <summary>
	''' Set only by LoadXRD, to the input file name without folder or extension.
	''' </summary>
	Public CSVName As String			'CSVファイル名

	'========================================================
	'生成メソッド

	'*******************************************************************************
	'生成
	'*******************************************************************************
	Public Sub New()
		' The base class is given the data folder combined with the "*.spc" pattern, not a real
		' file; a later save or load sets the actual Path.
		MyBase.New(Common.DataPath("*" & cDataSPC.Extension))

		' All three parts are created at once so the loaders and printers can reach their members
		' without checking for Nothing.
		Me.Sample = New cSample
		Me.Result = New cResult
		Me.Spectrum = New cSpectrum
	End Sub

	'========================================================
	'読込メソッド

	'*******************************************************************************
	'XRF/XRDデータ読込
	'*******************************************************************************
	Public Shared Function LoadXRD(ByVal Path As String) As cDataSPC
		' A fresh record is built for each call, so the result never shares state with the
		' caller's current data.
		Dim Data As cDataSPC = New cDataSPC
		Dim Line As Integer
		Dim Text As String
		Dim Buffer As String
		Dim Item() As String
		Dim Token As String
		Dim Access As String


		' For example "C:\in\run7.csv" gives "run7".
		Data.CSVName = System.IO.Path.GetFileNameWithoutExtension(Path)

		' Leaves exactly one XRD entry with one measure block, which the With block below and the
		' data-row branch both rely on.
		Data.SingleXRD()

		With Data.XRD(0).Measure(0)

			' Every line is counted, blank and comment lines included, so the number in the error
			' message matches the physical line in the file.
			Using Reader As New cFile(Path, OpenMode.Input)
				Do Until Reader.Eof
					Buffer = Reader.Read
					Line += 1

					Text = Trim(Buffer)

					' Blank lines and lines starting with an apostrophe are skipped; the check
					' uses the trimmed text but splitting uses the raw Buffer.
					If Text <> "" And Left(Text, 1) <> "'" Then
						Item = Split(Buffer, ",")
						' Any remaining line with no comma throws, which aborts the whole load.
						If Item.Count >= 2 Then
							Token = Item(0)
							' Access is everything after the first comma, untrimmed and with later
							' commas kept; "Comment,a,b" gives Token "Comment" and Access "a,b".
							Access = Buffer.Substring(Token.Length + 1)

							' Only the key is trimmed for matching, so values keep their leading
							' and trailing spaces, except Move, which is trimmed before
							' comparison.
							Select Case Trim(Token)
								' A Type line is accepted but ignored.
								Case "Type"
								Case "Sample" : Data.Sample.Sample = Access
								Case "Comment" : Data.Sample.Comment = Access
								Case "Recipe" : Data.Sample.Recipe = Access
								Case "Turret" : Data.Sample.Turret = Access
								Case "Number" : Data.Sample.Number = Access
								Case "DateTime" : Data.Sample.DateTime = Access
								Case "Custom01" : Data.Sample.Custom01 = Access
								Case "Custom02" : Data.Sample.Custom02 = Access
								Case "Custom03" : Data.Sample.Custom03 = Access
								Case "Custom04" : Data.Sample.Custom04 = Access
								Case "Custom05" : Data.Sample.Custom05 = Access
								Case "Custom06" : Data.Sample.Custom06 = Access
								Case "Custom07" : Data.Sample.Custom07 = Access
								Case "Custom08" : Data.Sample.Custom08 = Access
								Case "Custom09" : Data.Sample.Custom09 = Access
								Case "Custom10" : Data.Sample.Custom10 = Access
								Case "Custom11" : Data.Sample.Custom11 = Access
								Case "Custom12" : Data.Sample.Custom12 = Access
								Case "Custom13" : Data.Sample.Custom13 = Access
								Case "Custom14" : Data.Sample.Custom14 = Access
								Case "Custom15" : Data.Sample.Custom15 = Access
								Case "Custom16" : Data.Sample.Custom16 = Access
								Case "Custom17" : Data.Sample.Custom17 = Access
								Case "Custom18" : Data.Sample.Custom18 = Access
								Case "Custom19" : Data.Sample.Custom19 = Access
								Case "Custom20" : Data.Sample.Custom20 = Access
								' The measurement settings below go into the single XRD measure
								' block, while the Sample and Custom keys above go to the sample
								' information.
								Case "ThetaS" : .ThetaS = Access
								Case "Start" : .Start = Access
								Case "Stop" : .Stop = Access
								Case "Step" : .Step = Access
								Case "HighVoltage" : .HighVoltage = Access
								Case "PHALower" : .PHALower = Access
								Case "PHAWindow" : .PHAWindow = Access
								Case "Voltage" : .Voltage = Access
								Case "Current" : .Current = Access
								' Any value other than "Scan" after trimming, including an empty
								' one, selects Step mode.
								Case "Move" : .Move = iif(Trim(Access) = "Scan", MoveModeXRDEnum.Scan, MoveModeXRDEnum.Step)
								Case "Speed" : .Speed = Access
								Case "FixTime" : .FixTime = Access
								Case "FixCount" : .FixCount = Access
								Case "DSlit" : .DSlit = Access
								Case "SSlit" : .SSlit = Access
								Case "RSlit" : .RSlit = Access
								' A line with an empty first field is a data row: field 1 is the
								' angle and field 2 the raw count, so ",20.5,300" adds one point.
								Case ""
									Dim Theta2 As Double
									' The angle is shifted by the AxisTheta2 setting before
									' storing; Val gives 0 for text that does not start with a
									' number, so a bad angle field becomes the offset alone.
									Theta2 = Val(Item(1)) + Val(mSpectrum.str.AxisTheta2)
									Data.XRD(0).Angle.Add(Theta2)
									' The shifted angle is stored twice, in Angle and in
									' BaseAngle, so later code can change Angle and still keep the
									' value as read.
									Data.XRD(0).BaseAngle.Add(Theta2)
									' Item(2) must exist, so a data row with only one comma fails
									' here with an index error rather than the CSV error above.
									Data.XRD(0).Raw.Add(Item(2))

							End Select
						Else
							Throw New Exception("CSV Error:" & Buffer & "(Line=" & Line & ")")
						End If
					End If

				Loop
			End Using

			'ROIカウント計算
			Data.Build()

			'描画エリア設定
			Data.XRD(0).Graph.CalcLimit(Data.XRD(0).Angle, Data.XRD(0).Raw)

			'Option:グラフ位置調整
			With Data.XRD(0).Graph
				' Raises the upper Y limit by 10 percent above what CalcLimit found, e.g. 1000
				' becomes 1100, leaving headroom above the highest peak.
				.GraphY2 = .GraphY2 * 1.1
			End With

		End With

		' The record is not saved here; CSVName and Path still need a save to reach disk.
		Return Data
	End Function

	'========================================================
	'演算メソッド

	'*******************************************************************************
	'検量電圧計算
	'*******************************************************************************
	Public Sub Calc()
		' Works only on the first XRF entry and appends to Energy without clearing it, so a second
		' call adds a second set of values.
		Dim i1 As Integer
		For i1 = 0 To Me.XRF(0).Raw.Count - 1
			' One energy is added per raw channel, by index, so Energy ends up as long as Raw
			' after a single call.
			Me.XRF(0).Energy.Add(Me.XRF(0).ChannelToEnergy(i1))
		Next
	End Sub

	'========================================================
	'保存メソッド

	'*******************************************************************************
	'CSV書込(データベース用）
	'*******************************************************************************
	Public Sub SaveCSVItem(ByVal File As cFile)
		Me.Sample.SaveCSVItem(File)
	End Sub

	'========================================================
	'入出力

	'*******************************************************************************
	'レシピロード
	'*******************************************************************************
	Public Function RecipeLoad(ByVal Name As String) As cDataSPC
		' An empty name returns this same object unchanged, so the caller keeps its current
		' settings.
		If Name <> "" Then
			' Load may return Nothing for a missing recipe file, and the cast then passes Nothing
			' back to the caller.
			Return CType(Me.Load(Common.RecipePath(Name & cDataSPC.Extension)), cDataSPC)
		Else
			Return Me
		End If
	End Function

	'========================================================
	'画面表示

	'*******************************************************************************
	'データ別表示画面生成
	'*******************************************************************************
	Public Overrides Function DataFrame() As cFrame
		' Returns a new screen bound to this record each time it is called.
		Return New cFrameSPC(Me)
	End Function

	'========================================================
	'入出力

	'*******************************************************************************
	'ロード(不完全）
	'*******************************************************************************
	Public Overrides Function Load(ByVal Path As String) As cCore
		' A path with no file name part, such as "" or a bare folder, gives Nothing.
		If IO.Path.GetFileNameWithoutExtension(Path) = "" Then Return Nothing
		' A bare name with no slash is looked up next to the current file with its extension;
		' "abc" with Me.Path "C:\d\x.spc" becomes "C:\d\abc.spc".
		If Path.IndexOfAny("\/".ToCharArray) = -1 Then Path = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Path), Path & IO.Path.GetExtension(Me.Path))
		If Not System.IO.File.Exists(Path) Then Return Nothing

		' The new object has the runtime type of this one, so subclasses load into their own type.
		Dim Data As cDataSPC = NewObject(Me.GetType)
		With Data
			.Path = Path

			' The archive is copied into the work folder first and handled there, so the source
			' file itself is never opened for writing.
			Path = Common.WorkPath("Data.zip")
			FileCopy(Data.Path, Path)
			MakeZipFile(Path)

			' The fixed names below must match the ones SaveSub writes, or the parts will not be
			' found.
			Path = Common.WorkPath("Data\" & "Data" & cSpectrum.Extension)
			.Spectrum = Spectrum.Load(Path)
			' Built right after loading so derived spectrum data are ready before the record is
			' shown or printed.
			.Spectrum.Build()

			Path = IO.Path.ChangeExtension(Path, ".jpg")
			If IO.File.Exists(Path) Then
				' The file bitmap is copied and then disposed so the JPEG in the work folder is
				' not kept locked by the loaded picture.
				Dim Image As New System.Drawing.Bitmap(Path)
				.Picture = New Bitmap(Image)
				Image.Dispose()
			End If

			' Sample and Result are read from files with the same base name as the spectrum and
			' their own extensions.
			.Sample = LoadXML(IO.Path.ChangeExtension(Path, cSample.Extension), GetType(cSample))
			.Result = LoadXML(IO.Path.ChangeExtension(Path, cResult.Extension), GetType(cResult))

		End With

		Return Data
	End Function

	'*******************************************************************************
	'セーブ
	'*******************************************************************************
	Public Overrides Sub Save(ByVal Path As String)
		' The archive is written first so that Me.Path already points at the new file when the CSV
		' engines run.
		Me.SaveSub(Path)
		Me.SaveCSV(Path)
	End Sub
	'-------------------------------------------------------------------------------
	Public Sub SaveSub(ByVal Path As String)
		' An empty path saves over the current file.
		If Path = "" Then Path = Me.Path

		' The work Data folder is the staging area that Load and Load2 read back from after
		' unpacking.
		CreateDirectory(Common.WorkPath("Data"), True)

		Dim Data As String = Common.WorkPath("Data\" & "Data" & cSpectrum.Extension)
		Spectrum.Save(Data)

		SaveXML(IO.Path.ChangeExtension(Data, cSample.Extension), Me.Sample)				'サンプル情報の保存
		' The picture is written only when one is present, so a record without a picture leaves no
		' JPEG behind.
		If isObject(Picture) Then Me.Picture.Save(IO.Path.ChangeExtension(Data, ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

		' The whole work Data folder is packed into Data.zip in the work path, which is then
		' copied to the target.
		MakeZipFile(Common.WorkPath("Data"))

		' The target folder is created if needed before the copy, so a new month folder from
		' AutoSave does not make the save fail.
		CreateDirectory(IO.Path.GetDirectoryName(Path), False)
		Try
			FileCopy(Common.WorkPath("Data.zip"), Path)
			' Me.Path changes only after the copy succeeds, so on failure the record still refers
			' to its old file.
			Me.Path = Path
		Catch ex As Exception
			' Any copy failure, whatever its cause, reaches the caller only as the file-name error
			' message.
			Throw New Exception(Resource.msg.errFileName)
		End Try
	End Sub
	'-------------------------------------------------------------------------------
	Public Sub SaveCSV(ByVal Path As String)
		' Each XRD entry writes its own CSV through its engine, given the target path and this
		' record.
		For Each XRD As cXRD In Spectrum.XRD
			XRD.Engine.SaveCSV(Path, Me)
		Next
	End Sub

	'*******************************************************************************
	'ロード旧式
	'*******************************************************************************
	Public Sub Load2(ByVal Path As String)
		' Loads into this object rather than a new one, and sets the path first because the
		' following copy reads from Me.Path.
		Me.Path = Path										'ルートフォルダー設定

		Path = Common.WorkPath("Data.zip")
		FileCopy(Me.Path, Path)
		MakeZipFile(Path)

		Path = Common.WorkPath("Data\" & "Data" & cSpectrum.Extension)
		Me.Spectrum = Spectrum.Load(Path)									'スペクトル情報
		Me.Spectrum.Build()										'マスターゲセット

		' The old picture is disposed and cleared first, so a record whose archive has no JPEG
		' does not keep the previous picture.
		If isObject(Me.Picture) Then
			Me.Picture.Dispose()
			Me.Picture = Nothing
		End If
		Path = IO.Path.ChangeExtension(Path, ".jpg")
		If IO.File.Exists(Path) Then
			Dim Image As New System.Drawing.Bitmap(Path)
			Me.Picture = New Bitmap(Image)
			Image.Dispose()
		End If

		Me.Sample = LoadXML(IO.Path.ChangeExtension(Path, cSample.Extension), GetType(cSample))	'サンプル情報
		Me.Result = LoadXML(IO.Path.ChangeExtension(Path, cResult.Extension), GetType(cResult))	'判定情報
	End Sub

	'*******************************************************************************
	'セーブ旧式
	'*******************************************************************************
	Public Sub Save2()
		'ファイル名生成

		Dim Name As String = Basic.ActiveFileName(Me.Sample.Sample)
		' The name is the sample time as yyyyMMdd_HHmmss, followed by "_" and the cleaned sample
		' name only when that name is not empty.
		Name = Format(CDate(Me.Sample.DateTime), "yyyyMMdd_HHmmss") & IIf(Name <> "", "_" & Name, "")
		' Files are grouped in a yyyy_MM subfolder of the data folder; CDate throws if
		' Sample.DateTime cannot be read as a date.
		Name = Format(CDate(Me.Sample.DateTime), "yyyy_MM") & "\" & Name

		Name = Common.DataPath(Name)

		' The new file keeps the extension of the current Path.
		Name = Name & IO.Path.GetExtension(Me.Path)

		Me.Save(Name)													'ファイルセーブ
	End Sub

	'*******************************************************************************
	'セーブ
	'*******************************************************************************
	Public Sub AutoSave(Optional ByVal Index As Integer = -1)
		'ファイル名生成

		Dim Path As String = Basic.ActiveFileName(Me.Sample.Sample)
		' Same naming scheme as Save2: sample time, then "_" and the cleaned sample name when
		' there is one.
		Path = Format(CDate(Me.Sample.DateTime), "yyyyMMdd_HHmmss") & IIf(Path <> "", "_" & Path, "")
		Path = Format(CDate(Me.Sample.DateTime), "yyyy_MM") & "\" & Path
		Path = Common.DataPath(Path)
		' Index is zero-based but written one-based, so 0 adds "_1"; the default -1 adds nothing.
		If Index <> -1 Then Path = Path & "_" & (Index + 1)
		Path = Path & IO.Path.GetExtension(Me.Path)
		Me.Save(Path)										'ファイルセーブ

		' Saving comes first so that Me.Path holds the new file when the database record is
		' written.
		Me.SaveDataBase()
		Ralvinor.prg.UpdateDatabase()							'データ総数計算のため、更新
	End Sub

	'*******************************************************************************
	'グループセーブ
	'*******************************************************************************
	Public Sub GroupSave()
		' The result is written to the recipe folder under the sample's recipe name, so later
		' saves for the same recipe overwrite it.
		Me.Result.Save(Common.RecipePath(Me.Sample.Recipe & cResult.Extension))		'結果
	End Sub

	'========================================================
	'操作メソッド

	'*******************************************************************************
	'ROI入力
	'*******************************************************************************
	Public Function InputROI(ByVal Text As String) As String
		Return Nothing
	End Function

	'*******************************************************************************
	'外部データ生成
	'*******************************************************************************
	Public Sub MakeLorbevio()

	End Sub

	'========================================================
	'印刷メソッド

	'*******************************************************************************
	'印刷出力
	'*******************************************************************************
	Public Sub Print()
		' Print and Preview each build a new printer, so each call starts from a fresh page state.
		With Me.NewPrinter
			.Printout()													'印刷処理
		End With
	End Sub

	'*******************************************************************************
	'プレビュー出力
	'*******************************************************************************
	Public Sub Preview()
		With Me.NewPrinter
			.Preview(True)												'印刷処理
		End With
	End Sub

	'*******************************************************************************
	'プリンター生成
	'*******************************************************************************
	Public Function NewPrinter() As cPrinter
		' The document title is the current file name without folder or extension; PrintPage draws
		' the body and PrintMargin the footer of each page.
		Return New cPrinter(IO.Path.GetFileNameWithoutExtension(Me.Path), _
							New ActionPaper(AddressOf Me.PrintPage), _
							New ActionPaper(AddressOf Me.PrintMargin))
	End Function

	'*******************************************************************************
	'ページ印刷
	'*******************************************************************************
	Public Sub PrintPage(ByVal Paper As cPaper)
		'用紙準備
		Paper.Start()											'用紙開始処理
		' A canvas 10 units high is taken from the paper, and the graph area covers all of it.
		Dim Title As cCanvas = Paper.GetCanvas(10, 0, True)
		Dim Area As cCanvas = Title.NewCanvas(0, 0, Title.SizeX - 0, Title.SizeY - 0)
		If True Then
			' Only the first XRD entry is drawn, so this throws when the spectrum has no XRD data.
			With Me.Spectrum.XRD.Item(0)
				Dim Profile As cProfileXRD = New cProfileXRD(.Graph, Nothing)
				' The axis scales come from the shared spectrum settings rather than from this
				' record.
				Profile.ScaleX = mSpectrum.spc.Theta2XRD
				Profile.ScaleY = mSpectrum.spc.IntensityXRD
				Dim cv As cCanvas = Profile.Setup(Area)
				' The graph plots Profile against Angle, not the Raw counts read by LoadXRD.
				Profile.Graph.DrawLine(cv, .Angle, .Profile, Nothing)
				Profile.DrawFrame(cv, ScaleStyle.Scale, ScaleStyle.Scale)
			End With
		End If
	End Sub

	'*******************************************************************************
	'ページ印刷
	'*******************************************************************************
	Public Sub PrintPageXRF(ByVal Paper As cPaper)
		'サンプル情報
		Me.PrintSample(Paper)

		'石英管検査結果
		Me.PrintCustom(Paper)

		' A blank line follows the two tables so the next block starts apart from them.
		Paper.LineFeed()
	End Sub
	'-------------------------------------------------------------------------------
	'タイトルページ印刷
	Private Sub PrintTitle(ByVal Paper As cPaper)
		' The title row is 3 units high, with the title text at the top left and the logo at the
		' top right.
		Dim Canvas As cCanvas = Paper.GetCanvas(3, 0, True)

		'表の部分
		Canvas.FrameText2(Resource.msg.PrintTitle, ContentAlignment.TopLeft, basColor.ColorBlack.NewColor(3))

		Dim Path As String = Common.GetSystemPath("Logo.png")
		If IO.File.Exists(Path) Then
			Using Image As New System.Drawing.Bitmap(Path)
				Dim H As Integer = Canvas.SizeY
				' The logo is scaled to the canvas height while keeping its aspect ratio: a
				' 200x100 image on a 30-high canvas becomes 60 wide.
				Dim W As Integer = CInt((Image.Width * H) / Image.Height)
				Using Pict As cBitmap = New cBitmap(Image, W, H)
					Canvas.FrameImage(Pict, ContentAlignment.TopRight)
				End Using
			End Using
		End If
	End Sub
	'-------------------------------------------------------------------------------
	'サンプル情報
	Private Sub PrintSample(ByVal Paper As cPaper)
		' Two columns: the item label with width 5, then the value.
		Dim Page As cList = New cList
		Page.AddX("", "", Nothing, 5)
		Page.AddX("", "", Nothing, Nothing)

		' The printed rows and their order come from the SampleList setting; each entry is trimmed
		' before it is matched.
		For Each Token As String In mTool.CustomList("Custom", "SampleList")
			Dim Access As String
			Token = Trim(Token)
			Access = ""
			With Me.Spectrum
				' Tokens are compared with the localized labels, so the setting must use the same
				' wording as the resources; a token that matches nothing prints with an empty
				' value.
				Select Case Token
					Case Resource.msg.Sample : Access = Me.Sample.Sample					'サンプル名
					Case Resource.msg.Comment : Access = Me.Sample.Comment					'コメント
					Case Resource.msg.IndexNumber : Access = Me.Sample.Number				'管理番号
					Case Resource.msg.DateTime : Access = Me.Sample.DateTime				'日時
					Case Resource.msg.RecipeName : Access = Me.Sample.Recipe				'レシピ名
					' The group name row prints the recipe name.
					Case Resource.msg.GroupName : Access = Me.Sample.Recipe					'管理番号
					Case Resource.msg.MachineName : Access = Resource.msg.MachineValue		'管理番号
				End Select
			End With

			' A custom field whose title equals the token overrides any value set above, because
			' this loop runs after the Select.
			For Each icc As cAccess In mSpectrum.spc.CustomList
				If icc.Title = Token Then Access = GetMember(Me.Sample, icc.Name)
			Next

			Page.AddY()
			Page.Add(Token)
			' The value is indented by two spaces in the second column.
			Page.Add("  " & Access, -1)
		Next

		Paper.BlockList(Page, Resource.msg.PrintGroupTitle, True)
	End Sub
	'-------------------------------------------------------------------------
	'測定値印刷
	Private Sub PrintMeasure(ByVal Paper As cPaper)
		Dim Page As New cList
		' One label column and then one column per XRF entry, each named after that entry.
		Page.AddX("", "", Nothing, 5)
		For j1 As Integer = 0 To Spectrum.XRF.Count - 1
			Page.AddX("", Spectrum.XRF(j1).Name, Nothing, 5)
		Next
		Page.AddY()
		Page.Add(Resource.msg.PrintVoltage)
		For j1 As Integer = 0 To Spectrum.XRF.Count - 1
			' Each row holds one setting of every XRF entry in column order, with its unit
			' appended.
			Page.Add(Spectrum.XRF(j1).Voltage, 1, , "kV")
		Next
		Page.AddY()
		Page.Add(Resource.msg.PrintCurrent)
		For j1 As Integer = 0 To Spectrum.XRF.Count - 1
			Page.Add(Spectrum.XRF(j1).Current, 1, , "mA")
		Next
		Page.AddY()
		Page.Add(Resource.msg.PrintTime)
		For j1 As Integer = 0 To Spectrum.XRF.Count - 1
			Page.Add(Spectrum.XRF(j1).MeasureTime, 1, , "sec")
		Next
		Page.AddY()
		Page.Add(Resource.msg.PrintDeadRate)
		For j1 As Integer = 0 To Spectrum.XRF.Count - 1
			Page.Add(Spectrum.XRF(j1).DeadRate, 1, , "%")
		Next

		'画像出力
		If isObject(Me.Picture) Then
			' The picture block is given the same height as the table rows.
			Dim Canvas As cCanvas = Paper.GetCanvas(Page.CountY, 0, False)
			Dim w As Integer = Paper.CalcScaleY(1)
			' w is one row high and w2 is the table height plus two rows; the picture area is a w2
			' by w2 square at the right edge.
			Dim w2 As Integer = Paper.CalcScaleY(Page.CountY + 2)

			Dim pg As Integer = 30

			Canvas = Canvas.NewCanvas(Canvas.SizeX - w2 - 1, 0, Canvas.SizeX - 1, Canvas.SizeY - 1)

			' The top row of the square holds the picture title.
			Dim Title As cCanvas = Canvas.NewCanvas(0, 0, Canvas.SizeX - 1, w)				'タイトル
			Title.FrameText2(Resource.msg.PrintPictureTitle, ContentAlignment.MiddleLeft)			'印刷タイトル

			Using Pict As Bitmap = New Bitmap(Me.Picture)
				' The picture is drawn as a square of side w2 - w below the title row, so a
				' non-square picture is stretched to fit.
				Canvas.Image(New cBitmap(Pict, w2 - w, w2 - w), 0, w)
			End Using

		End If

		' The table is printed after the picture is placed, using the same space the picture
		' canvas was taken from.
		Paper.BlockList(Page, Resource.msg.PrintMeasureTitle, False)		'出力

	End Sub
	'-------------------------------------------------------------------------------
	'石英管検査結果･高さ印刷
	Private Sub PrintCustom(ByVal Paper As cPaper)
		Dim Page As cList = New cList
		Page.AddX("", "", Nothing, 5)
		Page.AddX("", "", Nothing, Nothing)

		' The rows and their order come from the CustomList setting, and each token is looked up
		' only in the custom field list.
		For Each Token As String In mTool.CustomList("Custom", "CustomList")
			Dim Access As String
			Token = Trim(Token)
			Access = ""
			With Me.Spectrum
				For Each icc As cAccess In mSpectrum.spc.CustomList
					' When several custom fields share a title, the last one in the list wins.
					If icc.Title = Token Then Access = GetMember(Me.Sample, icc.Name)
				Next
			End With

			Page.AddY()
			Page.Add(Token)
			' The value is indented by four spaces, two more than in the sample table.
			Page.Add("    " & Access, -1)
		Next

		Paper.BlockList(Page, Resource.msg.PrintCustomTitle, True)
	End Sub
	'-------------------------------------------------------------------------------
	'結果印刷
	Private Sub PrintResult(ByVal Paper As cPaper)
		Dim Page As cList = New cList

		Dim cList As cList
		With Page
			' Seven columns of width 3 each, with localized headers.
			.AddX("", Resource.msg.ResultName, Nothing, 3)
			.AddX("", Resource.msg.ResultValue, Nothing, 3)
			.AddX("", Resource.msg.ResultUnit, Nothing, 3)
			.AddX("", Resource.msg.ResultSigma, Nothing, 3)
			.AddX("", Resource.msg.ResultJudge, Nothing, 3)
			.AddX("", Resource.msg.ResultJudgeStandard, Nothing, 3)
			.AddX("", Resource.msg.ResultComment, Nothing, 3)
			If isObject(Me.Result) Then
				For Each ICC As cResultValue In Me.Result.Result
					' Entries flagged Main are left out of this table.
					If Not ICC.Main Then
						.AddY()
						.Add(ICC.Title)
						.Add(ICC.Value, iif(IsNumeric(ICC.Value), 1, 0))
						.Add(ICC.Unit)
						' A sigma of "-" is passed with a different format argument than numeric
						' sigmas.
						.Add(ICC.Sigma, iif(ICC.Sigma = "-", 0, 1))
						' The judgment text is printed in the color belonging to that judgment.
						.Add(ICC.MakeJudge, , , , ICC.ColorJudge.Color)
						.Add(ICC.JudgeStandard)
						.Add("")
					End If
				Next
			End If
		End With

		Paper.BlockList(Page, Resource.msg.PrintResultTitle, True)
		Paper.LineFeed()

		'最終結果表示(総合判定）
		cList = New cList
		With cList
			.AddX("", "", Nothing, 5)
			.AddX("", "", Nothing, 5)
			.AddX("", "", Nothing, Nothing)

			.AddY()
			.Add(Resource.msg.TotalResult)
			' Reads Me.Result even though the table above checked it for Nothing.
			.Add(Me.Result.MakeJudge, , , , basColor.ConvColor(Me.Result.ColorJudge))
			.Add("")
		End With
		Paper.BlockList(cList, Nothing, True)

	End Sub
	'-------------------------------------------------------------------------------
	'マージン印刷
	Public Sub PrintMargin(ByVal Paper As cPaper)
		' Called for every page by the printer built in NewPrinter, to print the page number and
		' the print date.
		Paper.FooterPage()			'ページ番号
		Paper.FooterDate()													'印刷日付
	End Sub

	'========================================================
	'実行

	'*******************************************************************************
	'処理実行
	'*******************************************************************************
	Public Sub Execute()
		With Me
			' The XRF calculation runs only when XRF entries exist; the XRD engines follow, then
			' CalcBuild and Update run in every case.
			If .Spectrum.XRF.Count <> 0 Then .Execute8()

			If .Spectrum.XRD.Count <> 0 Then
				For Each Engine As cXRD In .Spectrum.XRD
					Engine.Engine.Execute()
				Next
			End If

			.CalcBuild()

			Me.Update()
		End With
	End Sub

	'*******************************************************************************
	'処理実行
	'*******************************************************************************
	Public Sub Execute(ByVal progress As cProgress)
		' Each XRF and XRD entry is measured in turn before the results are checked.
		For Each XRF As cXRF In Me.Spectrum.XRF
			progress.MeasureXRF("1", XRF)
		Next
		For Each XRD As cXRD In Me.Spectrum.XRD
			progress.MeasureXRD("1", XRD)
		Next
		' Processing and judging run only when the progress object reports an active start.
		If progress.ActiveStart Then
			' The spectrum is rebuilt before Execute so that newly measured data are in place for
			' the calculations.
			Me.Spectrum.Build()
			Me.Execute()
			' The judgment runs last, on the processed data, and is skipped when there is no
			' Result.
			If isObject(Me.Result) Then Me.Result.Execute(Me, Me.Sample)
		End If
	End Sub

	'========================================================
	'作業スタック

	'*******************************************************************************
	'バックアップ可能データ取得
	'*******************************************************************************
	Public Overrides Function WorkLoad() As cData
		'作業データすべてコピー
		Return Me
	End Function

	'========================================================
	'初期化メソッド

	'*******************************************************************************
	'無効化
	'*******************************************************************************
	Public Overrides Sub Build()
		'データ生成
		Me.Spectrum.Build()

		' The spectrum is rebuilt before the base class checks the data, so the check sees current
		' values.
		MyBase.Build()				'データチェック
	End Sub

	'*******************************************************************************
	'変更チェック
	'*******************************************************************************
	Public Overrides Sub Check()
		'データチェック
		Me.Spectrum.Check()
	End Sub

	'========================================================
	'登録メソッド

	'*******************************************************************************
	'登録
	'*******************************************************************************
	Public Overridable Sub SaveDataBase(Optional ByVal Replace As Boolean = False)
		' XRD データは XRD の項目で、それ以外は XRF の項目で登録する
		If Me.Spectrum.XRD.Count <> 0 Then SaveDataBaseXRD(Replace) Else SaveDataBaseXRF(Replace)
	End Sub

	'========================================================
	'コレクション生成メソッド

	'*******************************************************************************
	'XRFデータ取得
	'*******************************************************************************
	Public Function XRF() As List(Of cXRF)
		' Returns the spectrum's own list, so adding or removing entries through it changes the
		' spectrum; it can be Nothing after ClearXRF.
		Return Me.Spectrum.XRF
	End Function

	'*******************************************************************************
	'XRDデータ取得
	'*******************************************************************************
	Public Function XRD() As List(Of cXRD)
		' Returns the spectrum's own XRD list, so changes made through it change the spectrum
		' directly.
		Return Me.Spectrum.XRD
	End Function

	'*******************************************************************************
	'XRDデータ初期化
	'*******************************************************************************
	Public Sub SingleXRD()
		' Entries are removed one by one until the list is empty, then exactly one new entry is
		' added.
		Do While Me.XRD.Count <> 0
			Me.XRD.RemoveAt(0)
		Loop
		Me.XRD.Add(New cXRD)
		Me.XRD(0).Measure.Add(New cMeasureXRD)
		' Renaming makes the single entry "XRD1" and rebuilds the spectrum.
		Me.RenameXRD()
	End Sub

	'========================================================
	'旧データロードメソッド

	'*******************************************************************************
	'レシピ旧データ読込(レシピ管理で使用）
	'*******************************************************************************
	Public Shared Function Load3(ByVal Path As String) As cSpectrum
		'データ変換

		Dim ic As cSpectrum = LoadXML(Path, GetType(cSpectrum))
		' The source path is kept on the returned spectrum.
		ic.Path = Path																			'パス保存
		Return ic

	End Function

	'========================================================
	'図表制御

	'共通XRF図表制御
	Public Event DrawXRFEvent(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF)

	'*******************************************************************************
	'XRF図表描画
	'*******************************************************************************
	Public Sub DrawXRF(ByVal Canvas As cCanvas, ByVal Graph As cGraph, ByVal XRF As cXRF)
		' The drawing itself is done by the handlers of DrawXRFEvent; with no handler attached
		' nothing is drawn.
		RaiseEvent DrawXRFEvent(Canvas, Graph, XRF)
	End Sub

	'========================================================
	'データ操作

	'*******************************************************************************
	'外部データ追加
	'*******************************************************************************
	Public Sub AddLorbevio(ByVal Data As cSpectrum)
		' Entries are paired by index, so Data must have at least as many XRF entries as this
		' record.
		For ij As Integer = 0 To Me.XRF.Count - 1
			Me.XRF(ij).Engine.AddXRF(Data.XRF(ij))
		Next
	End Sub

	'*******************************************************************************
	'スタックコピー
	'*******************************************************************************
	Public Overridable Sub CalcBuild()
		'データ演算
		For Each XRF As cXRF In Me.XRF
			' Every XRF engine runs first, then every XRD engine.
			XRF.Engine.CalcBuild()										'コピー
		Next
		For Each XRD As cXRD In Me.XRD
			XRD.Engine.CalcBuild()										'コピー
		Next
	End Sub

	'*******************************************************************************
	'XRF追加
	'*******************************************************************************
	Public Function AddXRF() As cXRF
		' The list is created if ClearXRF left it as Nothing.
		If isNothing(Me.XRF) Then Me.Spectrum.XRF = New List(Of cXRF)

		Dim icc As cXRF = New cXRF
		Me.XRF.Add(icc)
		' With two entries already present, the new one is named "XRF3".
		Me.RenameXRF()
		Return icc
	End Function

	'*******************************************************************************
	'XRF削除
	'*******************************************************************************
	Public Sub DeleteXRF(ByVal XRF As cXRF)
		With Me
			For il As Integer = 0 To .XRF.Count - 1
				' Entries are matched by reference, not by value, and only the first match is
				' removed.
				If .XRF(il) Is XRF Then
					.XRF.Remove(XRF)
					Exit For
				End If
			Next
		End With
		' Renumbering runs even when nothing was removed; deleting XRF1 of three leaves XRF1 and
		' XRF2.
		Me.RenameXRF()
	End Sub

	'*******************************************************************************
	'XRFデータ再生成
	'*******************************************************************************
	Public Sub RenameXRF()
		Dim il As Integer
		For Each XRF As cXRF In Me.XRF
			' Names are one-based and follow list order, so they change whenever an entry before
			' them is removed.
			il += 1
			XRF.Name = "XRF" & il
		Next
		' Every rename ends in a spectrum rebuild, so renaming is not a cheap call.
		Me.Spectrum.Build()
	End Sub

	'*******************************************************************************
	'XRFデータを初期化
	'*******************************************************************************
	Public Sub ClearXRF()
		If isObject(Me.XRF) Then
			Do Until Me.XRF.Count = 0
				' Each delete renumbers and rebuilds, so clearing n entries rebuilds the spectrum
				' n times.
				Me.DeleteXRF(Me.XRF(0))
			Loop
			' The list is set to Nothing, not left empty; AddXRF and LoadRecipe create a new list
			' when needed.
			Me.Spectrum.XRF = Nothing
		End If
	End Sub

	'*******************************************************************************
	'XRDデータ再生成
	'*******************************************************************************
	Public Sub RenameXRD()
		Dim il As Integer
		For Each XRD As cXRD In Me.XRD
			il += 1
			XRD.Name = "XRD" & il
		Next
		Me.Spectrum.Build()
	End Sub

	'*******************************************************************************
	'新しいXRF処理
	'*******************************************************************************
	Public Sub Execute8()
		'バランスシフト
		With Me.Spectrum
			' The calculator is created first because it needs the correction setting, then one
			' engine is taken per XRF entry with data.
			Dim ie As cXRFElement = Me.NewElement
			Dim ieg As cXRFEngine() = Me.NewEngine

			'演算実行
			ie.Execute(ieg, .Balance)
			' Blocks until the calculation finishes while still handling window messages so the
			' interface keeps responding.
			Do While ie.Busy
				Application.DoEvents()												'メッセージ捨て
			Loop

			'結果コピー
			Me.ResultExecute(ie, ieg)
		End With
	End Sub
	'-------------------------------------------------------------------------------
	Public Function NewElement() As cXRFElement
		Dim ic As cXRFElement
		With Me.Spectrum
			ic = New cXRFElement(Common.ProgramPath(""), "")
			' The correction setting is taken from the spectrum at creation time; later changes do
			' not reach this calculator.
			ic.Correct = .Correct
		End With
		Return ic
	End Function
	'-------------------------------------------------------------------------------
	Public Function NewEngine() As cXRFEngine()
		'処理データ数設定
		Dim ic As Integer
		For ij As Integer = 0 To Me.XRF.Count - 1
			' Only entries with raw data are counted, and every engine is cleared so the Engine
			' property builds a new one.
			If Me.XRF(ij).Raw.Count <> 0 Then ic += 1
			Me.XRF(ij).Engine_ = Nothing										'再生成のため
		Next

		' With no data at all ic is 0 and the array is empty.
		Dim ieg(ic - 1) As cXRFEngine

		For ij As Integer = 0 To ic - 1
			' The array takes the engines of the first ic entries in list order; with three
			' entries of which two hold data, XRF(0) and XRF(1) are used.
			ieg(ij) = Me.XRF(ij).Engine											'メソッドで自動生成
		Next
		Return ieg
	End Function
	'-------------------------------------------------------------------------------
	Public Sub ResultExecute(ByVal Element As cXRFElement, ByVal Engine() As cXRFEngine)
		For j1 As Integer = 0 To Engine.Count - 1
			' Engine j1 is copied into XRF(j1), so the order here must match the order NewEngine
			' used.
			Me.XRF(j1).Engine.ResultEngine(Engine(j1))							'結果更新
		Next j1

		' Peaks are evaluated and certified after all engine results are in place, and the
		' spectrum is updated last.
		cPeakXRF.Execute(Me.Spectrum)
		cPeakXRF.MakeCertify(Me.Spectrum)

		Me.Spectrum.Update()
	End Sub

	'*******************************************************************************
	'レシピ設定取得
	'*******************************************************************************
	Public Overridable Sub LoadRecipe(ByVal Path As String)
		' The recipe is read as a complete spectrum, and only selected parts of it are copied into
		' this record.
		Dim iRecipe As cSpectrum = Load3(Path)		 						'レシピロード
		With iRecipe

			' The recipe name is the file name without folder or extension.
			Me.Spectrum.Recipe = IO.Path.GetFileNameWithoutExtension(Path)

			Me.Spectrum.Balance = .Balance
			Me.Spectrum.Curve = .Curve

			'XRF項目
			If isNothing(Me.XRF) Then Me.Spectrum.XRF = New List(Of cXRF)
			For j1 As Integer = 0 To .XRF.Count - 1
				' Entries that already exist keep their data and take only the recipe's Analysis;
				' extra recipe entries are moved in whole.
				If j1 < Me.XRF.Count Then
					Me.XRF(j1).Analysis = .XRF(j1).Analysis
				Else
					Me.XRF.Add(.XRF(j1))
					' The moved entry is cleared in the recipe so the two spectra do not share it;
					' with one local entry and three in the recipe, the last two are appended.
					.XRF(j1) = Nothing
				End If
			Next

			' Rebuilt once after all entries are in place.
			Me.Spectrum.Build()

		End With
	End Sub
	'-------------------------------------------------------------------------------
	'レシピ登録
	Public Overridable Sub SaveRecipe(ByVal Path As String)
		' The changes below go to the object returned by Clone, which is then saved in place of
		' the live spectrum.
		Dim iRecipe As cSpectrum = TryCast(Me.Spectrum.Clone, cSpectrum)
		With iRecipe
			.Control = Nothing
			' Control and peak results are cleared so they are not written to the recipe file.
			.Peak.Clear()
			For Each XRF As cXRF In .XRF
				XRF.Engine.MakeRecipe()
			Next
			.Save(Path)

		End With
	End Sub

	'*******************************************************************************
	'データ生成
	'*******************************************************************************
	Public Sub Make()
		With Me
			For Each XRF As cXRF In .XRF
				' Make4 runs on every XRF engine, in list order.
				XRF.Engine.Make4()
			Next
		End With
	End Sub

	'*******************************************************************************
	'旧データオープン（レガシーアプリケーション)
	'*******************************************************************************
	Private Sub SetLegacy(ByVal Text As String, ByRef Access As String, ByVal Name As String, ByVal DateFlag As Boolean)
		' Acts only when the line starts with Name; otherwise Access keeps its value, so the last
		' matching line wins.
		If Left(Text, Len(Name)) = Name Then
			Text = Trim(Mid(Text, Len(Name) + 1))
			If DateFlag Then
				Dim iL() As String = Split(Text, " ")
				Dim iL2() As String = Split(iL(0), "/")
				' A day-first date is turned year-first when the third part has four characters:
				' "a/b/cccc t" becomes "cccc/b/a t". A date value without a time part or without
				' two slashes throws on the index.
				If Len(iL2(2)) = 4 Then
					Text = iL2(2) & "/" & iL2(1) & "/" & iL2(0) & " " & iL(1)
				End If
			End If
			Access = Text
		End If
	End Sub
	'-------------------------------------------------------------------------------
	'面密度データ(EDF形式）を読込
	Public Function EDFLoad(ByVal Path As String) As cSpectrum
		Dim ic As cSpectrum = New cSpectrum

		Dim il As Integer
		Dim Buffer As String
		Dim Buffer2 As String
		Dim Token As String
		Dim Access As String

		'XMLよみこみ（コメント）
		With ic
			' The comment is taken from a .txt file with the same base name as Path.
			Using Reader As New cFile(IO.Path.ChangeExtension(Path, ".txt"), OpenMode.Input)
				For Each Buffer In Reader
					' Only lines that start with the Japanese word for comment are used.
					SetLegacy(Buffer, .Comment, "コメント", False)
				Next
			End Using
		End With

		'XMLよみこみ（判定)
		Using Reader As New cFile(IO.Path.ChangeExtension(Path, ".xml"), OpenMode.Input, True)
			For Each Buffer In Reader
				Buffer2 = Trim(Buffer)
				' Each trimmed line is split at its first ">": Token gets the tag and Access the
				' text up to the next "<".
				il = InStr(Buffer2, ">")
				If il <> -1 Then
					Token = Left(Buffer2, il)
					Access = Mid(Buffer2, il + 1)
					il = InStr(Access, "<")
					If il <> 0 Then Access = Left(Access, il - 1)
				End If
			Next
		End Using

		'データ追加
		Me.AddXRF()										'ブランクデータ追加
		ic.XRF(0).Engine.CSVLoad(Path, ic)					'データロード
		' The system calibration is read after the CSV data, then Make runs Make4 on this record's
		' XRF engines.
		ic.XRF(0).Engine.GetSystemCalibrate(ic)			'装置データ取得
		Me.Make()

		' The returned spectrum gets the input path with the spectrum extension, so a later save
		' writes beside the source file.
		ic.Path = IO.Path.ChangeExtension(Path, cSpectrum.Extension)		'ファイルパス

		' Built before it is returned so it is ready to display.
		ic.Build()

		Return ic
	End Function

	'========================================================
	'データベース操作

	'*******************************************************************************
	'登録
	'*******************************************************************************
	Public Sub SaveDataBaseXRD(Optional ByVal Replace As Boolean = False)
		' Records with no result are not registered.
		If Basic.isNothing(Me.Result) Then Exit Sub

		' A record is keyed by the sample time, the saved file path and the overall judgment;
		' CDate throws if the sample time cannot be read as a date.
		With New cDatabase(Common.DatabasePath(""), CDate(Me.Sample.DateTime), Me.Path, Me.Result.Judge)
			' "_Control" is True when the spectrum's Control value is empty.
			.Add("_Control", (Me.Spectrum.Control = ""))					'管理データ

			'サンプル情報
			.Add(Resource.msg.Sample, Me.Sample.Sample)
			.Add(Resource.msg.Comment, Me.Sample.Comment)
			.Add(Resource.msg.IndexNumber, Me.Sample.Number)
			.Add(Resource.msg.DateTime, Me.Sample.DateTime)
			.Add(Resource.msg.RecipeName, Me.Sample.Recipe)
			' Each custom field is stored under its display title, so renaming a title creates a
			' new column.
			For Each XCC As cAccess In mSpectrum.spc.CustomList
				.Add(XCC.Title, GetMember(Me.Sample, XCC.Name))
			Next

			'判定データ
			.Add(Resource.msg.Judge, Me.Result.MakeJudge)
			.Add(Resource.msg.Identify, Me.Result.Identify2)
			' Every result item adds five columns named by the item name plus a suffix for its
			' value, sigma, judgment, net and background.
			For Each ICC As cResultValue In Me.Result.Result
				.Add(ICC.Name & Resource.msg.ResultValue, ICC.Value)
				.Add(ICC.Name & Resource.msg.ResultSigma, ICC.Sigma)
				.Add(ICC.Name & Resource.msg.ResultJudge, ICC.MakeJudge)
				.Add(ICC.Name & Resource.msg.PeakNet, ICC.Net)
				.Add(ICC.Name & Resource.msg.PeakBG, ICC.BG)
			Next

			' Replace updates an existing record, and Flush writes a new one.
			If Replace Then
				.Replace()
			Else
				.Flush()
			End If

		End With
	End Sub
	'-------------------------------------------------------------------------------
	Public Sub SaveDataBaseXRF(Optional ByVal Replace As Boolean = False)
		' Writes the same columns as SaveDataBaseXRD, for records that have no XRD entries.
		With New cDatabase(Common.DatabasePath(""), CDate(Me.Sample.DateTime), Me.Path, Me.Result.Judge)
			.Add("_Control", (Me.Spectrum.Control = ""))					'管理データ

			'サンプル情報
			.Add(Resource.msg.Sample, Me.Sample.Sample)
			.Add(Resource.msg.Comment, Me.Sample.Comment)
			.Add(Resource.msg.IndexNumber, Me.Sample.Number)
			.Add(Resource.msg.DateTime, Me.Sample.DateTime)
			.Add(Resource.msg.RecipeName, Me.Sample.Recipe)
			For Each XCC As cAccess In mSpectrum.spc.CustomList
				.Add(XCC.Title, GetMember(Me.Sample, XCC.Name))
			Next

			'判定データ
			.Add(Resource.msg.Judge, Me.Result.MakeJudge)
			.Add(Resource.msg.Identify, Me.Result.Identify2)
			' As in the XRD version, every result item adds five columns named by the item name
			' plus a suffix.
			For Each ICC As cResultValue In Me.Result.Result
				.Add(ICC.Name & Resource.msg.ResultValue, ICC.Value)
				.Add(ICC.Name & Resource.msg.ResultSigma, ICC.Sigma)
				.Add(ICC.Name & Resource.msg.ResultJudge, ICC.MakeJudge)
				.Add(ICC.Name & Resource.msg.PeakNet, ICC.Net)
				.Add(ICC.Name & Resource.msg.PeakBG, ICC.BG)
			Next

			' Replace updates an existing record; Flush adds a new one.
			If Replace Then
				.Replace()
			Else
				.Flush()
			End If

		End With
	End Sub

End Class
