''' <summary>
''' Carries table and column names and a SQL fragment that clsControls.Salvare splices as raw text
''' into its save batch. ValueTable is the table written to, DenIdTable is the column matched
''' against the record id, and strSave_GET_Id is placed in the batch header before the table
''' variable. Nothing is quoted or checked, so each value must already be valid SQL in its place.
''' Every property only stores its field.
''' </summary>
Public Class clsDBSettings
    Private mvarNomTable As String
    Private mvarValueTable As String
    Private mvarDenIdTable As String
    Private mvarDenIdNomTable As String
    Private mvarDenWhereIdNomTable As String
    Private mvarstrSave_GET_Id As String

    Public Property NomTable() As String
        Get
            NomTable = mvarNomTable
        End Get
        Set(ByVal value As String)
            mvarNomTable = value
        End Set
    End Property

    Public Property ValueTable() As String
        Get
            ValueTable = mvarValueTable
        End Get
        Set(ByVal value As String)
            mvarValueTable = value
        End Set
    End Property

    Public Property DenIdTable() As String
        Get
            DenIdTable = mvarDenIdTable
        End Get
        Set(ByVal value As String)
            mvarDenIdTable = value
        End Set
    End Property

    Public Property DenIdNomTable() As String
        Get
            DenIdNomTable = mvarDenIdNomTable
        End Get
        Set(ByVal value As String)
            mvarDenIdNomTable = value
        End Set
    End Property


    Public Property strSave_GET_Id() As String
        Get
            strSave_GET_Id = mvarstrSave_GET_Id
        End Get
        Set(ByVal value As String)
            mvarstrSave_GET_Id = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

    End Sub
End Class
