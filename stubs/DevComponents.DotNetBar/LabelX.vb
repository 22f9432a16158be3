' Stand-in for DevComponents.DotNetBar's LabelX, a third-party control that no registry here
' serves: only the members frmAutentificareEntrust's designer calls. Its text shows as a plain
' label's text does, without LabelX's text-markup tags; the corner and style settings are kept
' and draw nothing of their own.
Namespace DevComponents.DotNetBar

    Public Enum eCornerType
        Square
    End Enum

    Public Enum eDotNetBarStyle
        StyleManagerControlled
    End Enum

    Public Class ElementStyle
        Public Property CornerType As eCornerType
    End Class

    Public Class LabelX
        Inherits Label

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Style As eDotNetBarStyle

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = System.Text.RegularExpressions.Regex.Replace(If(value, ""), "<[^>]*>", "")
            End Set
        End Property
    End Class

End Namespace
