' Stand-in for the Sheet of GrapeCity.Win.ElTabelle, the spreadsheet control that no package
' registry serves. Written from what MailSenderForm calls, with a DataGridView doing the work;
' the properties that only style the look keep their value and nothing more.

''' <summary>A spreadsheet: cells hold text and a value, row headers carry captions, button cells notify.</summary>
Public Class Sheet
    Inherits DataGridView

    Private SheetLayout As SheetData

    Public Sub New()
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        EnableHeadersVisualStyles = False                       'row header colours show
        RowHeaders = New Headers(Me)
        ActiveCell = New ActiveCell(Me)
        BindingContext = New BindingContext()                   'else Mono binds the grid at a choice cell's first Items, moving the active cell to (0, 0)
    End Sub

    Public ReadOnly Property RowHeaders As Headers
    Public ReadOnly Property ColumnHeaders As New Headers(Nothing)
    Public ReadOnly Property CornerHeaders As New Headers(Nothing)
    Public ReadOnly Property ActiveCell As ActiveCell
    Public ReadOnly Property ShortCuts As New List(Of ShortCut)

    Public Property ActiveBorder As BorderLine
    Public Property AllowClipboard As Boolean
    Public Property ClipMode As DataTransferMode
    Public Property AutoCalculate As Boolean
    Public Property SyncFormula As Boolean
    Public Property ExitOnArrows As Boolean
    Public Property HighlightEditText As Boolean
    Public Property KeepHighlighted As Boolean
    Public Shadows Property ProcessTabKey As Boolean
    Public Property SelectionType As SelectionType
    Public Property SelectableArea As SelectableArea
    Public Property ViewMode As ViewMode
    Public Property EditType As EditType
    Public Property CrossCursor As Cursor

    ''' <summary>The cell that CellText, CellValue and CellEditor read and write.</summary>
    Public Property CellPosition As New Position(0, 0)

    Public Event CellNotify As EventHandler(Of CellNotifyEventArgs)
    Public Event ValueChanged As EventHandler(Of ValueChangedEventArgs)

    ''' <summary>The layout: rows, widths, button and choice cells.</summary>
    Public Property Data As SheetData
        Get
            Return SheetLayout
        End Get
        Set(value As SheetData)
            SheetLayout = value
            value.Lay(Me)
        End Set
    End Property

    Private ReadOnly Property Cell As DataGridViewCell
        Get
            Return Me(CellPosition.Column, CellPosition.Row)
        End Get
    End Property

    Public Property CellText As String
        Get
            Return Convert.ToString(Cell.Value)
        End Get
        Set(value As String)
            Cell.Value = value
        End Set
    End Property

    ''' <summary>A cell's value; a choice cell's value is the index of its choice.</summary>
    Public Property CellValue As Object
        Get
            Dim choice = TryCast(Cell, DataGridViewComboBoxCell)
            If choice Is Nothing Then Return Cell.Value
            Return choice.Items.IndexOf(choice.Value)
        End Get
        Set(value As Object)
            Dim choice = TryCast(Cell, DataGridViewComboBoxCell)
            If choice Is Nothing Then
                Cell.Value = value
            Else
                choice.Value = choice.Items(CInt(value))
            End If
        End Set
    End Property

    Public ReadOnly Property CellEditor As Editors.TextEditor
        Get
            Return EditorOf(Cell)
        End Get
    End Property

    Friend Function EditorOf(cell As DataGridViewCell) As Editors.TextEditor
        If TypeOf cell Is DataGridViewButtonCell Then Return New Editors.ButtonEditor(Me)
        Return New Editors.TextEditor(Me)
    End Function

    Public Property ActivePosition As Position
        Get
            Return New Position(CurrentCell.ColumnIndex, CurrentCell.RowIndex)
        End Get
        Set(value As Position)
            CurrentCell = Me(value.Column, value.Row)
        End Set
    End Property

    Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
        MyBase.OnCellContentClick(e)
        If e.RowIndex >= 0 AndAlso TypeOf Me(e.ColumnIndex, e.RowIndex) Is DataGridViewButtonCell Then
            RaiseEvent CellNotify(Me, New CellNotifyEventArgs(New Position(e.ColumnIndex, e.RowIndex), CellNotifyEvents.ButtonClicked))
        End If
    End Sub

    Protected Overrides Sub OnCellValueChanged(e As DataGridViewCellEventArgs)
        MyBase.OnCellValueChanged(e)
        RaiseEvent ValueChanged(Me, New ValueChangedEventArgs())
    End Sub

    ''' <summary>Raised for a key pressed on the sheet or in the cell being edited; a handled key goes no further.</summary>
    Public Shadows Event KeyDown As KeyEventHandler

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        RaiseEvent KeyDown(Me, e)
        If Not e.Handled Then MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnEditingControlShowing(e As DataGridViewEditingControlShowingEventArgs)
        RemoveHandler e.Control.KeyDown, AddressOf EditorKeyDown
        AddHandler e.Control.KeyDown, AddressOf EditorKeyDown
        MyBase.OnEditingControlShowing(e)
    End Sub

    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
        RaiseEvent KeyDown(Me, e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim shortCut = ShortCuts.Find(Function(s) s.Keys = keyData)
        If shortCut Is Nothing Then Return MyBase.ProcessCmdKey(msg, keyData)

        Dim column = CurrentCell.ColumnIndex
        Dim row = CurrentCell.RowIndex
        Select Case shortCut.Action
            Case KeyAction.CancelEdit
                CancelEdit()
                EndEdit()
                Focus()                                 'the sheet takes back the focus that the editor had
                Return True
            Case KeyAction.FirstCell
                column = 0
                row = 0
            Case KeyAction.LastCell
                column = ColumnCount - 1
                row = RowCount - 1
            Case KeyAction.FirstRow
                row = 0
            Case KeyAction.LastRow
                row = RowCount - 1
            Case KeyAction.FirstColumn
                column = 0
            Case KeyAction.LastColumn
                column = ColumnCount - 1
        End Select
        CurrentCell = Me(column, row)
        Return True
    End Function
End Class

''' <summary>The sheet's layout, made from the text that the form's resources hold.</summary>
<TypeConverter(GetType(SheetDataConverter))>
Public Class SheetData
    Private ReadOnly Text As String

    Friend Sub New(text As String)
        Me.Text = text
    End Sub

    ' Lines: "Widths <row headers> <column>...", "Rows <count>", "Button <column> <row> <caption>",
    ' "Choice <column> <row> <text of choice 0> <text of choice 1>...".
    Friend Sub Lay(sheet As DataGridView)
        For Each line In Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim word = line.Trim().Split(" "c)
            Select Case word(0)
                Case "Widths"
                    sheet.RowHeadersWidth = CInt(word(1))
                    For Each width In word.Skip(2)
                        sheet.Columns.Add(New DataGridViewTextBoxColumn With {.Width = CInt(width), .SortMode = DataGridViewColumnSortMode.NotSortable})
                    Next
                Case "Rows"
                    sheet.RowCount = CInt(word(1))
                Case "Button"
                    sheet(CInt(word(1)), CInt(word(2))) = New DataGridViewButtonCell With {.Value = word(3)}
                Case "Choice"
                    Dim choice As New DataGridViewComboBoxCell
                    choice.Items.AddRange(word.Skip(3).ToArray())
                    choice.Value = word(3)
                    sheet(CInt(word(1)), CInt(word(2))) = choice
            End Select
        Next
    End Sub
End Class

Public Class SheetDataConverter
    Inherits TypeConverter

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
        Return New SheetData(CStr(value))
    End Function
End Class

''' <summary>Row, column or corner headers: the look, and for row headers each row's header.</summary>
Public Class Headers
    Private ReadOnly Sheet As DataGridView

    Friend Sub New(sheet As DataGridView)
        Me.Sheet = sheet
    End Sub

    Public Property Style As HeaderStyle
    Public Property GradientStyle As GradientStyle
    Public Property GradientColors As Color()
    Public Property GradientDirection As GradientDirection
    Public Property AllowResize As Boolean

    Default Public ReadOnly Property Item(column As Integer, row As Integer) As RowHeader
        Get
            Return New RowHeader(Sheet.Rows(row).HeaderCell)
        End Get
    End Property
End Class

Public Class RowHeader
    Private ReadOnly Cell As DataGridViewRowHeaderCell

    Friend Sub New(cell As DataGridViewRowHeaderCell)
        Me.Cell = cell
    End Sub

    Public Property Caption As String
        Get
            Return Convert.ToString(Cell.Value)
        End Get
        Set(value As String)
            Cell.Value = value
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return Cell.Style.ForeColor
        End Get
        Set(value As Color)
            Cell.Style.ForeColor = value
        End Set
    End Property
End Class

''' <summary>The active cell: its editor and its text (the text being edited while it is edited).</summary>
Public Class ActiveCell
    Private ReadOnly Sheet As Sheet

    Friend Sub New(sheet As Sheet)
        Me.Sheet = sheet
    End Sub

    ' The editor acts on the edited text at once, so setting it back has nothing left to do.
    Public Property Editor As Editors.TextEditor
        Get
            Return Sheet.EditorOf(Sheet.CurrentCell)
        End Get
        Set(value As Editors.TextEditor)
        End Set
    End Property

    Public ReadOnly Property Text As String
        Get
            Return If(TryCast(Sheet.EditingControl, TextBoxBase)?.Text, Convert.ToString(Sheet.CurrentCell.Value))
        End Get
    End Property
End Class
