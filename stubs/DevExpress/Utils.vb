' Stand-in for DevExpress WinForms (see README): the Utils types that the program's forms use,
' built on System.Windows.Forms.

Namespace Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    ''' <summary>
    ''' A tooltip of several items; the bar item that carries it shows their texts, one a line.
    ''' </summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of ToolTipItem)

        Friend ReadOnly Property Text As String
            Get
                Return String.Join(Environment.NewLine, Items.Select(Function(i) i.Text))
            End Get
        End Property
    End Class

    Public Class ToolTipItem
        Public Property Text As String = String.Empty
        ''' <summary>
        ''' Kept only: the text is always shown as it is written.
        ''' </summary>
        Public Property AllowHtmlText As DefaultBoolean = DefaultBoolean.Default
    End Class

    ''' <summary>
    ''' The appearance of a part of a control; Changed tells its owner to show the new font.
    ''' </summary>
    Public Class AppearanceObject
        Private _font As Font = Control.DefaultFont
        Public Event Changed As EventHandler

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

End Namespace

Namespace Utils.Svg
    ''' <summary>
    ''' A vector image. The stand-in draws none: items that have only an SvgImage show no picture.
    ''' </summary>
    Public Class SvgImage
    End Class
End Namespace
