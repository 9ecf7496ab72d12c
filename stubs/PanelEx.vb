' Stand-in for the DevComponents DotNetBar PanelEx (outside code, not available here): only the
' members this program calls, built on Panel.
Namespace DevComponents.DotNetBar

    Public Enum eBorderType
        None
        SingleLine
    End Enum

    Public Enum eStyleBorderType
        None
    End Enum

    ''' <summary>A Panel whose Style.Border sets its BorderStyle (None or FixedSingle).</summary>
    Public Class PanelEx
        Inherits Panel

        Public ReadOnly Property Style As ItemStyle

        Public Sub New()
            Style = New ItemStyle(Me)
        End Sub
    End Class

    Public Class ItemStyle
        Private ReadOnly _owner As Panel
        Private _border As eBorderType

        Friend Sub New(owner As Panel)
            _owner = owner
        End Sub

        Public Property Border As eBorderType
            Get
                Return _border
            End Get
            Set(value As eBorderType)
                _border = value
                _owner.BorderStyle = If(value = eBorderType.None, BorderStyle.None, BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

End Namespace
