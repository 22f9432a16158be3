''' <summary>
''' The button of the dialogs: a Button that carries a value of its own in ButtonValue.
''' </summary>
Public Class lorsadexButton
    Inherits Button

    Private mvarButtonValue As Integer

    Public Property ButtonValue() As Integer
        Get
            Return mvarButtonValue
        End Get
        Set(ByVal value As Integer)
            mvarButtonValue = value
        End Set
    End Property
End Class
