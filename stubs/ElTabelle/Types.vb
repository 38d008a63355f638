' Stand-in for the small types of GrapeCity.Win.ElTabelle that MailSenderForm names:
' positions, event arguments, shortcuts, editors and the enums, with only the members it uses.

Public Class Position
    Public Sub New(column As Integer, row As Integer)
        Me.Column = column
        Me.Row = row
    End Sub

    Public ReadOnly Property Column As Integer
    Public ReadOnly Property Row As Integer
End Class

Public Class CellNotifyEventArgs
    Inherits EventArgs

    Public Sub New(position As Position, name As CellNotifyEvents)
        Me.Position = position
        Me.Name = name
    End Sub

    Public ReadOnly Property Position As Position
    Public ReadOnly Property Name As CellNotifyEvents
End Class

Public Class ValueChangedEventArgs
    Inherits EventArgs
End Class

Public Class ShortCut
    Public Sub New(keys As Keys, action As KeyAction)
        Me.Keys = keys
        Me.Action = action
    End Sub

    Friend ReadOnly Keys As Keys
    Friend ReadOnly Action As KeyAction
End Class

Public Class BorderLine
    Public Sub New(color As Color, style As BorderLineStyle)
        Me.Color = color
        Me.Style = style
    End Sub

    Friend ReadOnly Color As Color
    Friend ReadOnly Style As BorderLineStyle
End Class

Public Enum CellNotifyEvents
    ButtonClicked
End Enum

Public Enum KeyAction
    CancelEdit
    FirstCell
    LastCell
    FirstRow
    LastRow
    FirstColumn
    LastColumn
End Enum

Public Enum HeaderStyle
    Flat
    Office2007
End Enum

Public Enum GradientStyle
    Horizontal
    Vertical
End Enum

Public Enum GradientDirection
    Horizontal
End Enum

Public Enum BorderLineStyle
    Dotted
End Enum

Public Enum DataTransferMode
    External
End Enum

Public Enum SelectionType
    [Single]
End Enum

Public Enum SelectableArea
    DataArea
End Enum

Public Enum ViewMode
    Normal
End Enum

Public Enum EditType
    InPlace
End Enum

Namespace Editors
    ''' <summary>Edits a cell's text: acts on the text box of the cell being edited, and on nothing when none is.</summary>
    Public Class TextEditor
        Private ReadOnly Sheet As DataGridView

        Friend Sub New(sheet As DataGridView)
            Me.Sheet = sheet
        End Sub

        Private ReadOnly Property Box As TextBoxBase
            Get
                Return TryCast(Sheet.EditingControl, TextBoxBase)
            End Get
        End Property

        ' Moving the start keeps the length, as in a text box.
        Public Property SelectionStart As Integer
            Get
                Return If(Box Is Nothing, 0, Box.SelectionStart)
            End Get
            Set(value As Integer)
                Box?.Select(value, Box.SelectionLength)
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Return If(Box Is Nothing, 0, Box.SelectionLength)
            End Get
            Set(value As Integer)
                If Box IsNot Nothing Then Box.SelectionLength = value
            End Set
        End Property

        Public ReadOnly Property CursorPosition As Integer
            Get
                Return SelectionStart
            End Get
        End Property
    End Class

    ''' <summary>A cell that shows a button; its caption is its text.</summary>
    Public Class ButtonEditor
        Inherits TextEditor

        Friend Sub New(sheet As DataGridView)
            MyBase.New(sheet)
        End Sub
    End Class
End Namespace
