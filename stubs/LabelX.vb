' Stand-in for the commercial label library that no registry serves: only what this program calls,
' a Label whose BackgroundStyle sets the text alignment and the background colour.
Namespace DevComponents.DotNetBar

    Public Enum eStyleTextAlignment
        Near
        Center
        Far
    End Enum

    Public Class LabelX
        Inherits Label

        Public ReadOnly Property BackgroundStyle As ElementStyle

        Public Sub New()
            BackgroundStyle = New ElementStyle(Me)
        End Sub

    End Class

    Public Class ElementStyle

        Private ReadOnly Etichetta As Label

        Friend Sub New(ByVal Etichetta As Label)
            Me.Etichetta = Etichetta
        End Sub

        Public WriteOnly Property TextAlignment As eStyleTextAlignment
            Set(ByVal value As eStyleTextAlignment)
                Etichetta.TextAlign = {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}(value)
            End Set
        End Property

        Public WriteOnly Property BackColor As Color
            Set(ByVal value As Color)
                Etichetta.BackColor = value
            End Set
        End Property

    End Class

End Namespace
