' Stand-in for the ComponentOne TrueDBGrid (outside code, not available here): only the members
' this program calls. Enums, columns, splits and event arguments; the control is in C1TrueDBGrid.vb.
Imports System.Collections.ObjectModel

Namespace C1.Win.C1TrueDBGrid

    Public Enum SizeModeEnum
        Scalable
        Exact
        NumberOfColumns
    End Enum

    Public Enum ScrollBarStyleEnum
        None
        Automatic
        Always
    End Enum

    Public Enum AlignHorzEnum
        General
        Near
        Center
        Far
        Justify
    End Enum

    Public Enum MarqueeEnum
        DottedCellBorder
        SolidCellBorder
        HighlightRow
        NoMarquee
        FloatingEditor
    End Enum

    Public Enum PresentationEnum
        Normal
        CheckBox
    End Enum

    ''' <summary>A value of a column and what the cell shows for it (a String or an Image).</summary>
    Public Class ValueItem
        Public Property Value As Object
        Public Property DisplayValue As Object
    End Class

    Public Class ValueItems
        Public ReadOnly Property Values As New List(Of ValueItem)
        Public Property Presentation As PresentationEnum = PresentationEnum.Normal
    End Class

    ''' <summary>Cell or caption style: the image drawn in a button cell and the alignment.</summary>
    Public Class Style
        Public Property ForegroundImage As Image
        Public Property HorizontalAlignment As AlignHorzEnum = AlignHorzEnum.General
    End Class

    Public Class GridScrollBar
        Private ReadOnly _changed As Action
        Private _style As ScrollBarStyleEnum = ScrollBarStyleEnum.Automatic

        Friend Sub New(Optional changed As Action = Nothing)
            _changed = changed
        End Sub

        Public Property Style As ScrollBarStyleEnum
            Get
                Return _style
            End Get
            Set(value As ScrollBarStyleEnum)
                _style = value
                If _changed IsNot Nothing Then _changed()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A column of data. Value reads and writes this column in the grid's current row: the field
    ''' named DataField of the bound row, or the cell of an unbound column; DBNull when empty.
    ''' </summary>
    Public Class C1DataColumn
        Friend Owner As C1TrueDBGrid

        Public Property Caption As String = ""
        Public Property DataField As String = ""
        ''' <summary>"Short Date", a .NET format string, or empty.</summary>
        Public Property NumberFormat As String = ""
        ''' <summary>Maximum text length while editing; 0 for none.</summary>
        Public Property DataWidth As Integer
        Public ReadOnly Property ValueItems As New ValueItems

        ''' <summary>The text of this column in the current row, as being edited.</summary>
        Public ReadOnly Property Text As String
            Get
                Return If(Owner Is Nothing, "", Owner.GetColumnText(Me))
            End Get
        End Property

        Public Property Value As Object
            Get
                If Owner Is Nothing Then Return DBNull.Value
                Return Owner.GetColumnValue(Me)
            End Get
            Set(value As Object)
                If Owner IsNot Nothing Then Owner.SetColumnValue(Me, value)
            End Set
        End Property
    End Class

    Public Class C1DataColumnCollection
        Inherits Collection(Of C1DataColumn)
        Private ReadOnly _owner As C1TrueDBGrid

        Friend Sub New(owner As C1TrueDBGrid)
            _owner = owner
        End Sub

        Public Shadows Function Add(column As C1DataColumn) As Integer
            MyBase.Add(column)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As C1DataColumn)
            item.Owner = _owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    ''' <summary>How one split shows one column.</summary>
    Public Class C1DisplayColumn
        Friend ReadOnly OwnerSplit As Split

        Friend Sub New(column As C1DataColumn, split As Split)
            DataColumn = column
            OwnerSplit = split
        End Sub

        Public ReadOnly Property DataColumn As C1DataColumn
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 100
        Public Property Locked As Boolean
        Public Property Button As Boolean
        Public Property ButtonAlways As Boolean
        Public ReadOnly Property Style As New Style
    End Class

    ''' <summary>One display column per column of the grid, made when first asked for.</summary>
    Public Class C1DisplayColumnCollection
        Private ReadOnly _split As Split
        Private ReadOnly _map As New Dictionary(Of C1DataColumn, C1DisplayColumn)

        Friend Sub New(split As Split)
            _split = split
        End Sub

        Default Public ReadOnly Property Item(column As C1DataColumn) As C1DisplayColumn
            Get
                Dim d As C1DisplayColumn = Nothing
                If Not _map.TryGetValue(column, d) Then
                    d = New C1DisplayColumn(column, _split)
                    _map.Add(column, d)
                End If
                Return d
            End Get
        End Property
    End Class

    ''' <summary>A group of columns with a caption drawn above them.</summary>
    Public Class Split
        Private ReadOnly _owner As C1TrueDBGrid
        Private _caption As String = ""
        Private _captionHeight As Integer = 20

        Friend Sub New(owner As C1TrueDBGrid)
            _owner = owner
            DisplayColumns = New C1DisplayColumnCollection(Me)
        End Sub

        ''' <summary>May hold Environment.NewLine for two lines.</summary>
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                _owner.UpdateCaptionBand()
            End Set
        End Property

        Public Property CaptionHeight As Integer
            Get
                Return _captionHeight
            End Get
            Set(value As Integer)
                _captionHeight = value
                _owner.UpdateCaptionBand()
            End Set
        End Property

        Public ReadOnly Property CaptionStyle As New Style
        Public ReadOnly Property ColumnCaptionHeight As Integer
            Get
                Return _owner.Grid.ColumnHeadersHeight
            End Get
        End Property
        Public Property SplitSizeMode As SizeModeEnum = SizeModeEnum.Scalable
        Public ReadOnly Property HScrollBar As New GridScrollBar
        Public ReadOnly Property VScrollBar As New GridScrollBar
        Public ReadOnly Property DisplayColumns As C1DisplayColumnCollection
    End Class

    Public Class SplitCollection
        Inherits Collection(Of Split)

        Public ReadOnly Property ColCount As Integer
            Get
                Return Count
            End Get
        End Property
    End Class

    Public Class ColEventArgs
        Inherits EventArgs

        Public Sub New(column As C1DisplayColumn)
            Me.Column = column
        End Sub

        Public ReadOnly Property Column As C1DisplayColumn
    End Class

    Public Class BeforeColUpdateEventArgs
        Inherits ColEventArgs

        Public Sub New(column As C1DisplayColumn)
            MyBase.New(column)
        End Sub

        ''' <summary>True cancels the edit and restores the cell's old value.</summary>
        Public Property Cancel As Boolean
    End Class

End Namespace
