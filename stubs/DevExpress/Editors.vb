Imports System.ComponentModel
' Stand-in for DevExpress WinForms (see README): the editors and the form class that the
' program's forms use, built on System.Windows.Forms controls.

Namespace XtraEditors

    Public Class XtraForm
        Inherits Form

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub

        Public ReadOnly Property IconOptions As FormIconOptions
    End Class

    Public Class FormIconOptions
        Private ReadOnly _form As Form

        Friend Sub New(form As Form)
            _form = form
        End Sub

        Public Property Icon As Icon
            Get
                Return _form.Icon
            End Get
            Set(value As Icon)
                If value IsNot Nothing Then _form.Icon = value
            End Set
        End Property
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    Public Class MarqueeProgressBarControl
        Inherits ProgressBar

        Public Sub New()
            Style = ProgressBarStyle.Marquee
        End Sub

        Public ReadOnly Property Properties As New Repository.RepositoryItem
        Public Property EditValue As Object
    End Class

    Public Class PictureEdit
        Inherits PictureBox

        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
        End Sub

        Public ReadOnly Property Properties As New Repository.RepositoryItemPictureEdit

        ''' <summary>
        ''' The picture shown; anything that is not an Image shows none.
        ''' </summary>
        Public Property EditValue As Object
            Get
                Return Image
            End Get
            Set(value As Object)
                Image = TryCast(value, Image)
            End Set
        End Property
    End Class

End Namespace

Namespace XtraEditors.Controls
    Public Enum CameraMenuItemVisibility
        Auto
        Always
        Never
    End Enum
End Namespace

Namespace XtraEditors.Repository

    ''' <summary>
    ''' The editor settings of a control or a grid column. EditValueChanged fires while the user
    ''' changes a value in the editor, before the value is posted.
    ''' </summary>
    Public Class RepositoryItem
        Implements ISupportInitialize

        Public Event EditValueChanged As EventHandler

        Friend Sub RaiseEditValueChanged(sender As Object)
            RaiseEvent EditValueChanged(sender, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        ''' <summary>
        ''' Kept only: the stand-in has no camera menu.
        ''' </summary>
        Public Property ShowCameraMenuItem As Controls.CameraMenuItemVisibility
    End Class

End Namespace
