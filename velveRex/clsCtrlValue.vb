''' <summary>
''' Plain holder for one control's name, value type, value text and a procedure name. Every property
''' just reads or writes its own field with no checks, so any value, including Nothing, is kept as
''' given.
''' </summary>
Public Class clsCtrlValue
    Private mvarCtrlName As String 'local copy
    Private mvarCtrlTip As clsUtil.TipValoare 'local copy
    Private mvarCtrlValue As String 'local copy
    Private mvarCtrlProcName As String 'local copy
    Public Property CtrlName() As String
        Get
            CtrlName = mvarCtrlName
        End Get
        Set(ByVal value As String)
            mvarCtrlName = value
        End Set
    End Property


   Public Property CtrlTip() As clsUtil.TipValoare
        Get
            CtrlTip = mvarCtrlTip
        End Get
        Set(ByVal value As clsUtil.TipValoare)
            mvarCtrlTip = value
        End Set
    End Property


    Public Property CtrlValue() As String
        Get
            CtrlValue = mvarCtrlValue
        End Get
        Set(ByVal value As String)
            mvarCtrlValue = value
        End Set
    End Property


    Public Property CtrlProcName() As String
        Get
            CtrlProcName = mvarCtrlProcName
        End Get
        Set(ByVal value As String)
            mvarCtrlProcName = value
        End Set
    End Property


End Class
