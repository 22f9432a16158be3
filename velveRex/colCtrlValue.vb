''' <summary>
''' This class is used to hold a collection of clsCtrlValue objects.
''' </summary>
''' <remarks></remarks>
Public Class colCtrlValue
    Inherits CollectionBase
    ''' <summary>
    ''' Add clsCtrlValue object in the collection
    ''' </summary>
    ''' <param name="mCtrl">clsCtrlValue object</param>
    ''' <remarks></remarks>
    Public Sub Add(mCtrl As clsCtrlValue)
        List.Add(mCtrl)
    End Sub
    ''' <summary>
    ''' Remove an item from the collection
    ''' </summary>
    ''' <param name="index">index of the item to be removed</param>
    ''' <remarks></remarks>
    Public Sub Remove(index As Integer)
        ' An index out of range only shows a message and leaves the list unchanged. It does not
        ' throw.
        If index > Count - 1 Or index < 0 Then
            MessageBox.Show("Index not valid!")
        Else
            List.RemoveAt(index)
        End If
    End Sub
    ''' <summary>
    ''' Returns an item from the collection by index
    ''' </summary>
    ''' <param name="index">index of the item</param>
    ''' <returns>clsCtrlValue object</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(index As Integer) As clsCtrlValue
        Get
            ' The index is not checked here, so a bad index throws from the inner list.
            Return CType(List(index), clsCtrlValue)
        End Get
    End Property
End Class
