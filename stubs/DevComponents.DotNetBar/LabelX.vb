' Stand-in for DevComponents.DotNetBar's LabelX, a third-party control that no registry here
' serves: only the members frmAutentificareEntrust's designer calls. Its text shows as a plain
' label's text does; the corner and style settings are kept and draw nothing of their own.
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
    End Class

End Namespace
