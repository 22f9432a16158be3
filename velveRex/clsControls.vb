''' <summary>
''' Keeps a typed list of clsControl items loaded from a SQL query and saves their entered values to
''' the database as one batch. Each loading constructor opens its own connection, runs the query,
''' and creates one clsControl per row from that row's first column, passing on the connection
''' string, controls object and settings; the second constructor also stores the detail id. Salvare
''' walks the items in list order, stops at the first empty required field, and builds one SQL row
''' per item into a table variable. Depending on IdDet it either inserts every row or replaces only
''' changed values, and the returned id becomes the new IdDet.
''' </summary>
Public Class clsControls
    Inherits CollectionBase
    Private mvarId As Long
    ''' <summary>
    ''' 0 means the record has not been saved yet, so Salvare takes the plain insert path; after a
    ''' save it holds the id returned by the batch.
    ''' </summary>
    Private mvarIdDet As Long
    Public Property Id() As Long
        Get
            Id = mvarId
        End Get
        Set(ByVal value As Long)
            mvarId = value
        End Set
    End Property
    Public Property IdDet() As Long
        Get
            IdDet = mvarIdDet
        End Get
        Set(ByVal value As Long)
            mvarIdDet = value
        End Set
    End Property
    Public Sub Add(mCtrl As clsControl)
        List.Add(mCtrl)
    End Sub

    Public Sub Remove(ByVal index As Integer)
        ' An out-of-range index shows a message and leaves the list unchanged instead of throwing;
        ' with 3 items, index 3 or -1 is refused.
        If (index > Count - 1 Or index < 0) Then
            MessageBox.Show("Index not valid!")
        Else
            List.RemoveAt(index)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As clsControl
        Get
            ' There is no range check here, so a bad index raises the underlying list's exception,
            ' unlike Remove.
            Item = CType(List.Item(index), clsControl)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal strSQL As String, ByVal strConectare As String, ByVal controls As Object, ByVal mySettings As clsDBSettings)
        MyBase.New()

        ' Created outside the Try so the Catch can still close it.
        Dim mSqlCn As New SqlClient.SqlConnection(strConectare)
        Try
            mSqlCn.Open()

            Dim mDataR As SqlClient.SqlDataReader
            Dim mSqlCmd As SqlClient.SqlCommand
            Dim mCtrl As clsControl

            mSqlCmd = New SqlClient.SqlCommand(strSQL)
            mSqlCmd.Connection = mSqlCn

            mDataR = mSqlCmd.ExecuteReader

            If Not mDataR Is Nothing Then
                While mDataR.Read
                    ' Only the first column of each row is read, and it becomes the new control's
                    ' key alongside the shared connection string, controls object and settings.
                    mCtrl = New clsControl(mDataR.Item(0), strConectare, controls, mySettings)
                    Add(mCtrl)
                End While
                mDataR.Close()
                mDataR = Nothing
            End If

            mSqlCmd.Connection = Nothing
            mSqlCmd.Dispose()
            mSqlCmd = Nothing

            mSqlCn.Close()
            mSqlCn.Dispose()
            mSqlCn = Nothing
        Catch ex As Exception
            mSqlCn.Close()
            ' Any failure is rethrown wrapped, with the original kept as the inner exception.
            Throw New Exception("Eroare aparuta in constructorul clasei !", ex)
        End Try
    End Sub

    Public Sub New(ByVal strSQL As String, ByVal IdDetaliu As Long, ByVal strConectare As String, ByVal controls As Object, ByVal mySettings As clsDBSettings)
        MyBase.New()
        ' Stored before the query runs and also passed to every created control; Salvare later
        ' copies it into each control's Id.
        mvarIdDet = IdDetaliu

        Dim mSqlCn As New SqlClient.SqlConnection(strConectare)
        Try
            mSqlCn.Open()

            Dim mDataR As SqlClient.SqlDataReader
            Dim mSqlCmd As SqlClient.SqlCommand
            Dim mCtrl As clsControl

            mSqlCmd = New SqlClient.SqlCommand(strSQL)
            mSqlCmd.Connection = mSqlCn

            mDataR = mSqlCmd.ExecuteReader

            If Not mDataR Is Nothing Then
                While mDataR.Read
                    mCtrl = New clsControl(mDataR.Item(0), IdDetaliu, strConectare, controls, mySettings)
                    Add(mCtrl)
                End While
                mDataR.Close()
                mDataR = Nothing
            End If

            mSqlCmd.Connection = Nothing
            mSqlCmd.Dispose()
            mSqlCmd = Nothing

            ' Empties every connection pool of the process, not only this connection's, before
            ' closing.
            SqlClient.SqlConnection.ClearAllPools()
            mSqlCn.Close()
            mSqlCn.Dispose()
            mSqlCn = Nothing
        Catch ex As Exception
            mSqlCn.Close()
            Throw New Exception("Eroare aparuta in constructorul clasei !", ex)
        End Try

        mySettings = Nothing
    End Sub

    Public Function Salvare(ByVal strConnect As String, ByVal IdUser As Long, ByVal mySettings As velveRex.clsDBSettings, Optional ByVal ShowConfirmationMessage As Boolean = True) As Boolean
        Dim i As Integer
        Dim ctrl As clsControl
        Dim SqlStr As String = ""
        Dim retVal As Boolean = False
        Dim strSQL, strInsert As String
        'Adaugarea unei valori noi in baza de date
        Try

            If Id <> 0 Then
            End If

            ' This is the batch header. Nocount on keeps row counts out, so the final Select @Id
            ' is what the caller reads. The settings fragment follows, and then the table variable
            ' is opened for the per-item rows appended below.
            SqlStr &= "  Declare @Id as int ; set nocount on " & mySettings.strSave_GET_Id & " Declare @mTable as tp_Table_Detalii insert into @mTable "

            strInsert = ""
            Dim index As Integer
            For i = 0 To List.Count - 1

                ctrl = CType(List(i), clsControl)
                ' Each item is stamped with the current detail id before its row is built.
                ctrl.Id = Me.mvarIdDet

                ' Every branch appends one row of @Id, IdTipDetaliu, 0, the value as quoted text,
                ' -1, IdUser and getdate(). A union is added after every list index except the
                ' last, so three items give row union row union row.
                If ctrl.Tip = clsUtil.TipValoare.Text Then
                    ' An empty required field shows a message only when asked, focuses the control
                    ' and leaves with False, so nothing is sent to the database.
                    If ctrl.CampObligatoriu And ctrl.Control.text = "" Then
                        If ShowConfirmationMessage Then MsgBox("Introduceti o descriere ! ", MsgBoxStyle.Information)
                        ctrl.Control.select()
                        Exit Function
                    Else
                        ' Single quotes are doubled so the text stays inside the literal: O'Neil
                        ' becomes 'O''Neil'.
                        strInsert = strInsert & " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , '" & Replace(ctrl.Control.text, "'", "''") & "',-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    End If
                End If


                If ctrl.Tip = clsUtil.TipValoare.Combo Then
                    ' A combo value of 0 counts as no selection.
                    If ctrl.CampObligatoriu And ctrl.Control.value = 0 Then
                        If ShowConfirmationMessage Then MsgBox("Selectati o valoare din lista " & LCase(ctrl.Nume) & " !", MsgBoxStyle.Information)
                        ctrl.Control.select()
                        Exit Function
                    Else
                        strInsert &= " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , '" & ctrl.Control.value & "',-1 , " & IdUser & ", getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    End If
                End If


                If ctrl.Tip = clsUtil.TipValoare.Numeric Then
                    ' A required numeric field is only enforced while the control is enabled; a
                    ' disabled one is saved even at 0.
                    If ctrl.CampObligatoriu And ctrl.Control.value = 0 And ctrl.Control.Enabled = True Then
                        If ShowConfirmationMessage Then MsgBox("Introduceti o valoare in campul " & LCase(ctrl.Nume) & " ! ", MsgBoxStyle.Information)
                        ctrl.Control.select()
                        Exit Function
                    Else
                        strInsert = strInsert & " Select @Id, " & ctrl.IdTipDetaliu & ", 0 , '" & FormatN(ctrl.Control.value) & "',-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    End If
                End If

                If ctrl.Tip = clsUtil.TipValoare.Check Then
                    ' Check boxes are never required and store True or False as text.
                    strInsert = strInsert & " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , '" & ctrl.Control.Checked.ToString & "',-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                End If

                If ctrl.Tip = clsUtil.TipValoare.Data Then
                    ' The slashes are escaped in the format so they stay literal whatever the
                    ' culture's date separator, so day 5 of March is written as 03/05 followed by
                    ' the year. A disabled date control stores SQL null instead.
                    If ctrl.Control.Enabled Then
                        strInsert &= " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , '" & Format(ctrl.Control.value, "MM\/dd\/yyyy") & "',-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    Else
                        strInsert &= " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , null ,-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    End If

                End If


                If ctrl.Tip = clsUtil.TipValoare.Lista Then
                    Dim strVals As String = ""
                    Dim ctl As System.Windows.Forms.ListView.CheckedListViewItemCollection
                    ctl = ctrl.Control.CheckedItems


                    ' Checked item texts are joined with a comma after each one, with quotes
                    ' doubled.
                    For index = 0 To ctl.Count - 1
                        strVals &= Replace(ctl.Item(index).Text, "'", "''") & ","
                    Next index

                    ' Drops the trailing comma, so a,b, becomes a,b. A lone comma from one empty
                    ' checked item has length 1, so it is kept and passes the required check.
                    If Len(strVals) > 1 Then strVals = Mid(strVals, 1, Len(strVals) - 1)

                    If ctrl.CampObligatoriu And strVals = "" Then
                        If ShowConfirmationMessage Then MsgBox("Selectati o valoare din lista " & LCase(ctrl.Nume) & " !", MsgBoxStyle.Information)
                        ctrl.Control.select()
                        Exit Function
                    Else
                        strInsert = strInsert & " Select @Id , " & ctrl.IdTipDetaliu & ", 0 , '" & strVals & "',-1 , " & IdUser & " , getdate() " & IIf(i = Me.List.Count - 1, "", " union ") & vbNewLine
                    End If
                End If

            Next


            strSQL = "Declare @mTable as tp_Table_Detalii insert into @mTable " & strInsert

            ' For a new record, all rows are inserted as they are, then Select @Id returns the id.
            If IdDet = 0 Then
                SqlStr &= strInsert & " Insert into " & mySettings.ValueTable & " Select *  from @mTable   Set nocount off  Select @Id"
            Else

                ' For an existing record, the update sets Stare to 0 where the record's current
                ' value (Stare -1, same IdTipDetaliu) differs from the new one or has no current
                ' row, and the insert adds only those new rows. A null new value is compared
                ' against 'null' plus the old text, so it always counts as changed; 'A' against
                ' 'A' is skipped, while 'A' against 'B' is replaced.
                SqlStr &= strInsert & " Update " & mySettings.ValueTable & " set Stare = 0 " & _
                            "from @mTable m left join  " & mySettings.ValueTable & _
                            " t on t.IdTipDetaliu = m.IdTipDetaliu and t." & mySettings.DenIdTable & " = m.IdPrincipal and " & _
                            " t.Stare =-1 and t." & mySettings.DenIdTable & " = " & IdDet & " where isnull(t.Valoare,'') <> isnull(m.Valoare, 'null' + isnull(t.Valoare,'')) " & _
                            " or t.Id is null    insert into " & mySettings.ValueTable & _
                            " Select distinct m.*  from @mTable m left join  " & mySettings.ValueTable & _
                            " t on t.IdTipDetaliu = m.IdTipDetaliu and t." & mySettings.DenIdTable & " = m.IdPrincipal and " & _
                            " t.Stare =-1 and t." & mySettings.DenIdTable & " = " & IdDet & " where isnull(t.Valoare,'') <> isnull(m.Valoare, 'null' + isnull(t.Valoare,'')) " & _
                            " or t.Id is null   Set nocount off  Select @Id "
            End If

            ' The batch result becomes IdDet, so later calls take the update path. Only a value
            ' above 0 counts as success; otherwise False is returned with no message.
            IdDet = glExecuteSqlTransaction(strConnect, SqlStr, ShowConfirmationMessage)

            If IdDet > 0 Then
                retVal = True
                If ShowConfirmationMessage Then MsgBox("Inregistrarea a fost salvata in baza de date !", MsgBoxStyle.Information)
            End If

            Salvare = retVal
        Catch exc As Exception
            ' With messages on, the error is shown and False returned; with messages off it is
            ' rethrown wrapped, so silent callers must catch it.
            Salvare = False
            If ShowConfirmationMessage Then
                MsgBox(exc.Message, MsgBoxStyle.Critical)
            Else
                Throw New Exception("Eroare aparuta la salvarea informatiilor in baza de date! ", exc)
            End If
        End Try

    End Function

End Class
