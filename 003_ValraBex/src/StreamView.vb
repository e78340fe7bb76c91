''' <summary>
''' Shows the lines of a cStream in a monospaced list box and stacks item boxes inside a panel. The
''' stream view rebuilds the list from Stream.List when the stream raises BuildEvent and appends a
''' line on AddEvent, passing 1000 to ListTerminal each time. A right-click menu either clears the
''' stream or writes its lines to a chosen file. The panel view adds cItemBox members through Item,
''' totals their setup sizes in ControlSetup, and then ControlResize stacks them and aligns the
''' visible boxes to the largest title and unit sizes.
''' </summary>
Public Class cStreamView
  Inherits cControl

  Public WithEvents Stream As cStream
  Public WithEvents ListBox As New ListBox
  Public WithEvents ListClear As New cAction(Resource.msg.ListClear, Nothing, Nothing, Nothing, True, True, Nothing, False, Nothing)
  Public WithEvents ListSave As New cAction(Resource.msg.ListSave, Nothing, Nothing, Nothing, True, True, Nothing, False, Nothing)

  Public Sub New(ByVal Stream As cStream, ByVal Ratio As Double)

    Me.Stream = Stream
    Me.Ratio = Ratio

    ListBox.Font = New Font(FontFamily.GenericMonospace.Name, 9)
    ListBox.Dock = DockStyle.Fill
    Me.Control.Controls.Add(ListBox)

  End Sub

  Private Sub Stream_AddLine(ByVal Text As String) Handles Stream.AddEvent
    ListTerminal(ListBox, Text, 1000)
  End Sub

  Private Sub Stream_ClearStream() Handles Stream.BuildEvent
    ListBox.Items.Clear()
    For Each Text As String In Stream.List
      ListTerminal(ListBox, Text, 1000)
    Next
  End Sub

  Private Sub ListClear_Action() Handles ListClear.Action
    ' Only the stream is cleared here; the list box changes only through the AddEvent and
    ' BuildEvent handlers.
    Stream.Clear()
  End Sub

  Private Sub ListSave_Action() Handles ListSave.Action
    Dim FileName As String = Basic.SaveDialog(mTool.DataPath("*.csv"), "StreamView.ListSave")
    If FileName <> "" Then
      Using Output As New cFile(FileName, OpenMode.Output, False)
        ' The file gets Stream.List, not the list box items, with one Write call per item.
        For Each Item As String In Stream.List
          Output.Write(Item)
        Next
      End Using
    End If
  End Sub

  Private Sub ListBox_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox.MouseUp
    If e.Button = System.Windows.Forms.MouseButtons.Right Then
      With New cMenu
        .Item(ListClear, Nothing, True)
        .Item()
        .Item(ListSave, Nothing, True)
        .Show(ListBox)
      End With
    End If
  End Sub

End Class

Public Class cPanelView
  Inherits cControl

  Public Sub Clear()
    Member.Clear()
    Control.Controls.Clear()
    MasterSetup()
  End Sub

  Public Function Item(ByVal Data As cCore, ByVal Access As cAccess, Optional ByVal Style As ItemBoxStyle = ItemBoxStyle.Normal, Optional ByVal Active As Boolean = True, Optional ByVal Build As Boolean = False) As cAction
    Dim ItemBox As New cItemBox(Data, Access.Copy, Active, Style)
    ItemBox.BuildFlag = Build
    AddControl(ItemBox)
    Return ItemBox.ItemAction
  End Function

  Public Sub Item(ByVal Action As cAction)
    Dim ItemBox As New cItemBox(Action)
    AddControl(ItemBox)
  End Sub

  Public Overrides Function ControlSetup() As Integer
    ' The total starts at 1 and adds each member's setup plus 1. For example, setups of 20 and 30
    ' give 1+21+31 = 53, the same height ControlResize reaches with its 1-pixel top margin and
    ' 1-pixel gaps.
    Dim Setup As Integer = 1
    For Each SubControl As cControl In Member
      Setup += SubControl.ControlSetup + 1
    Next

    SetupSize = Setup
    ControlResize()
    Return Setup
  End Function

  Public Overrides Sub ControlResize()
    Dim CellWidth As Integer = Control.Width
    Dim CellHeight As Integer
    Dim TitleSize As Integer
    Dim UnitSize As Integer
    Dim Top As Integer = 1

    ' The rows are laid out top to bottom at full width, each one as tall as its SetupSize.
    For Each SubControl As cControl In Member
      SubControl.Control.Dock = DockStyle.None
      SubControl.Control.Location = New Drawing.Point(0, Top)
      CellHeight = SubControl.SetupSize
      SubControl.Control.Size = New Drawing.Size(CellWidth, CellHeight)
      Top += CellHeight + 1
    Next

    ' The cast requires every member to be a cItemBox. The first pass finds the largest title and
    ' unit sizes among the visible boxes, and the second pass applies them so the columns line up.
    For Each SubControl As cControl In Member
      With CType(SubControl, cItemBox)
        If .Visible And isObject(.CellBox) Then
          .CalcSize()
          TitleSize = Math.Max(TitleSize, .TitleSize)
          UnitSize = Math.Max(UnitSize, .UnitSize)
        End If
      End With
    Next

    For Each SubControl As cControl In Member
      With CType(SubControl, cItemBox)
        If .Visible And isObject(.CellBox) Then
          .SetSize(TitleSize, UnitSize)
        End If
      End With
    Next

  End Sub

End Class
