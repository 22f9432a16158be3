Module modMain
    ''' <summary>
    ''' Returns the control named strName anywhere in the control tree of Controls, or Nothing.
    ''' </summary>
    Public Function GET_Control_from_Controls(ByVal strName As String, ByVal Controls As Object) As Object
        Dim mUtil As New clsUtil
        Dim ctrlFound As Object
        For Each ctrl As Control In Controls
            If ctrl.Name = strName Then Return ctrl
            If mUtil.IsContainerControl(ctrl) Then
                ctrlFound = GET_Control_from_Controls(strName, ctrl.Controls)
                If Not ctrlFound Is Nothing Then Return ctrlFound
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the whole batch in one transaction and returns the id it selects last. On an error the
    ''' transaction is rolled back and the error is shown when bShowMessage is set, else raised.
    ''' </summary>
    Public Function glExecuteSqlTransaction(ByVal strConectare As String, ByVal strEXEC As String, ByVal bShowMessage As Boolean) As Long
        Dim mSqlCn As New SqlClient.SqlConnection(strConectare)
        Dim mTrans As SqlClient.SqlTransaction = Nothing
        Dim lngId As Long = 0
        Try
            mSqlCn.Open()
            mTrans = mSqlCn.BeginTransaction()
            Dim mSqlCmd As New SqlClient.SqlCommand(strEXEC, mSqlCn, mTrans)
            Dim mDataR As SqlClient.SqlDataReader = mSqlCmd.ExecuteReader
            Do
                While mDataR.Read
                    If Not IsDBNull(mDataR.Item(0)) Then lngId = mDataR.Item(0)
                End While
            Loop While mDataR.NextResult
            mDataR.Close()
            mTrans.Commit()
        Catch ex As Exception
            lngId = 0
            If Not mTrans Is Nothing Then mTrans.Rollback()
            If bShowMessage Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Else
                Throw
            End If
        Finally
            mSqlCn.Close()
        End Try
        Return lngId
    End Function

    ''' <summary>
    ''' The number as text with a decimal point and no group separators, as clsControl reads it back.
    ''' </summary>
    Public Function FormatN(ByVal Valoare As Object) As String
        Return CDbl(Valoare).ToString("0.##########", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
