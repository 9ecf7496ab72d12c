' Stand-in for the DevComponents DotNetBar PanelEx (outside code, not available here): only the
' members this program calls, built on Panel.
Namespace DevComponents.DotNetBar

    Public Enum eStyleBorderType
        None
        Solid
    End Enum

    ''' <summary>A Panel whose Style.Border sets its BorderStyle (None or FixedSingle).</summary>
    Public Class PanelEx
        Inherits Panel

        Public ReadOnly Property Style As ElementStyle

        Public Sub New()
            Style = New ElementStyle(Me)
        End Sub
    End Class

    Public Class ElementStyle
        Private ReadOnly _owner As Panel
        Private _border As eStyleBorderType

        Friend Sub New(owner As Panel)
            _owner = owner
        End Sub

        Public Property Border As eStyleBorderType
            Get
                Return _border
            End Get
            Set(value As eStyleBorderType)
                _border = value
                _owner.BorderStyle = If(value = eStyleBorderType.None, BorderStyle.None, BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

End Namespace
