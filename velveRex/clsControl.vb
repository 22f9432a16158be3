''' <summary>
''' Describes one field: its ids, the name read from DenumireCamp, its value type, its required and
''' unique flags, and the control on screen bound to it. The parameterless constructor leaves
''' everything to be set through the properties. The two database constructors read the field's
''' definition row for a given IdTipDetaliu from the table named by clsDBSettings.NomTable and find
''' its control by NumeControl through modMain.GET_Control_from_Controls. The first then only resets
''' that control by type. The second also loads one record's stored value from ValueTable into it,
''' falling back to the same reset when no value is stored.
''' </summary>
Public Class clsControl

    Private mvarId As Long 'local copy
    Private mvarIdDet As Long
    Private mvarNume As String 'local copy
    Private mvarTip As clsUtil.TipValoare 'local copy
    Private mvarIdTipDetaliu As Long 'local copy
    Private mvarIdTipDetaliuParinte As Long 'local copy
    '12.12.2014
    Private mvarCampObligatoriu As Boolean 'local copy
    Private mvarUnic As Boolean 'local copy
    ''' <summary>
    ''' Set to whatever the lookup returns and used late-bound, so members such as value, Text,
    ''' Checked, CheckedItems or MinDate are resolved at run time; a control lacking the member used
    ''' for its type raises an error then.
    ''' </summary>
    Private mvarObject As Object 'local copy

    Public Property Id() As Long
        Get
            Id = mvarId
        End Get
        Set(ByVal vData As Long)
            mvarId = vData
        End Set
    End Property


    Public Property IdDet() As Long
        Get
            IdDet = mvarIdDet
        End Get
        Set(ByVal vData As Long)
            mvarIdDet = vData
        End Set
    End Property


    Public Property Nume() As String
        Get
            Nume = mvarNume
        End Get
        Set(ByVal vData As String)
            mvarNume = vData
        End Set
    End Property


    Public Property Tip() As clsUtil.TipValoare
        Get
            Tip = mvarTip
        End Get
        Set(ByVal vData As clsUtil.TipValoare)
            mvarTip = vData
        End Set
    End Property

    Public Property IdTipDetaliu() As Long
        Get
            IdTipDetaliu = mvarIdTipDetaliu
        End Get
        Set(ByVal vData As Long)
            mvarIdTipDetaliu = vData
        End Set
    End Property

    Public Property IdTipDetaliuParinte() As Long
        Get
            IdTipDetaliuParinte = mvarIdTipDetaliuParinte
        End Get
        Set(ByVal vData As Long)
            mvarIdTipDetaliuParinte = vData
        End Set
    End Property


    Public Property CampObligatoriu() As Boolean
        Get
            CampObligatoriu = mvarCampObligatoriu
        End Get
        Set(ByVal vData As Boolean)
            mvarCampObligatoriu = vData
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until a constructor's lookup or a caller assigns it.
    ''' </summary>
    Public Property Control() As Object
        Get
            Control = mvarObject
        End Get
        Set(ByVal vData As Object)
            mvarObject = vData
        End Set
    End Property

    Public Property Unic() As Boolean
        Get
            Unic = mvarUnic
        End Get
        Set(ByVal vData As Boolean)
            mvarUnic = vData
        End Set
    End Property

    Public Sub New()
        'clasa
    End Sub

    ''' <summary>
    ''' Opens and closes its own connection. The table name is concatenated into the SQL text while
    ''' the id goes in as a parameter. If several rows match, each pass of the loop overwrites the
    ''' fields, so the last row read wins; if none match, every field keeps its default and Control
    ''' stays Nothing.
    ''' </summary>
    Public Sub New(ByVal IdTipDetaliu As Long, ByVal strConectare As String, ByVal Controls As Object, ByVal mySettings As clsDBSettings)
        Dim connSQL As New SqlClient.SqlConnection(strConectare)
        Try
            connSQL.Open()

            Dim myCommand As SqlClient.SqlCommand
            myCommand = New SqlClient.SqlCommand("Select *  from  " & mySettings.NomTable & " where IdTipDetaliu = @IdTipDetaliu")
            myCommand.Parameters.AddWithValue("@IdTipDetaliu", IdTipDetaliu)

            myCommand.Connection = connSQL
            Dim myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
            'Detalii
            Do While myReader.Read()
                ' A NULL in any of these columns makes the conversion throw, and the outer catch
                ' wraps the error.
                mvarIdTipDetaliu = CType(myReader("IdTipDetaliu"), Long)
                mvarNume = CStr(myReader("DenumireCamp"))
                mvarIdTipDetaliuParinte = CType(myReader("IdTipDetaliuParinte"), Long)
                mvarCampObligatoriu = CType(myReader("CampObligatoriu"), Boolean)
                mvarTip = CType(myReader("IdTipCamp"), clsUtil.TipValoare)
                '21.05.2015
                mvarUnic = CType(myReader("Unic"), Boolean)
                mvarObject = modMain.GET_Control_from_Controls(CStr(myReader("NumeControl")), Controls)
                ' Numeric and Combo are set to 0, Text is emptied, Check is unchecked and Lista
                ' has all checked items cleared. A Data control is left as it is in this
                ' constructor.
                If mvarTip = clsUtil.TipValoare.Numeric Then
                    mvarObject.value = 0
                End If
                If mvarTip = clsUtil.TipValoare.Combo Then
                    mvarObject.value = 0
                End If
                If mvarTip = clsUtil.TipValoare.Text Then
                    mvarObject.Text = ""
                End If
                If mvarTip = clsUtil.TipValoare.Check Then
                    mvarObject.Checked = False
                End If
                'lista
                If mvarTip = clsUtil.TipValoare.Lista Then
                    Dim cc As System.Windows.Forms.ListView.CheckedListViewItemCollection
                    cc = mvarObject.CheckedItems
                    If Not cc Is Nothing Then
                        ' A failure here is wrapped with a list-specific message, and the outer
                        ' catch then wraps that exception again.
                        Try
                            Dim lvi As System.Windows.Forms.ListViewItem
                            For Each lvi In cc
                                lvi.Checked = False
                            Next
                        Catch ex As Exception
                            Throw New Exception("Eroare aparuta in constructorul clasei clsControl incarcare lista !", ex)
                        End Try
                    End If
                End If
            Loop
            ' This cleanup runs only when every row was read without error; the catch below closes
            ' just the connection.
            myReader.Close()
            myReader = Nothing
            myCommand.Connection = Nothing
            myCommand.Dispose()
            myCommand = Nothing
            connSQL.Close()
            connSQL.Dispose()
            connSQL = Nothing
        Catch ex As Exception
            connSQL.Close()
            ' The original exception is kept as the inner exception so its detail survives the
            ' generic message.
            Throw New Exception("Eroare aparuta in constructorul clasei clsControl !", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads field IdTipDetaliu and the value stored for record IdDetaliu into the matching
    ''' control, with the same ownership of the connection as the other constructor.
    ''' </summary>
    Public Sub New(ByVal IdTipDetaliu As Long, ByVal IdDetaliu As Long, ByVal strConectare As String, ByVal Controls As Object, ByVal mySettings As clsDBSettings)
        Dim connSQL As New SqlClient.SqlConnection(strConectare)
        Try
            connSQL.Open()

            Dim myCommand As SqlClient.SqlCommand

            '25.02.2016
            Dim str0 As String = "Select distinct  p2.* , Valoare , " & _
                                " case when p2.IdTipCamp = 1 and isnumeric(Valoare)=1 then cast(Replace(Valoare,',','.') as numeric(33,10)) else 0.00 end  as ValoareN , " & _
                                "  case when p2.IdTipCamp = 4 and isDate(Valoare)=1 then cast(Valoare as smalldatetime) else null end  as ValoareDate " & _
                                " from " & mySettings.ValueTable & " p1 (nolock) right join " & mySettings.NomTable & " p2 (nolock) on p1.IdTipDetaliu =  p2.IdTipDetaliu  and p1.Stare = -1 and p1." & mySettings.DenIdTable & " = @IdDetaliu" & _
                                " where p2.IdTipDetaliu =@IdTipDetaliu"

            ' The right join keeps the definition row even when no value row matches, because the
            ' Stare = -1 and record-id tests sit in the ON clause; Valoare is then NULL. ValoareN
            ' turns comma decimals into numbers only when IdTipCamp is 1, for example "3,75"
            ' becomes 3.75 and "abc" becomes 0.00. ValoareDate casts to smalldatetime only when
            ' IdTipCamp is 4 and the text is a date.
            myCommand = New SqlClient.SqlCommand(str0)
            myCommand.Parameters.AddWithValue("@IdDetaliu", IdDetaliu)
            myCommand.Parameters.AddWithValue("@IdTipDetaliu", IdTipDetaliu)

            myCommand.Connection = connSQL
            Dim myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()

            If Not myReader Is Nothing Then
                'Detalii
                Do While myReader.Read()
                    mvarIdTipDetaliu = CType(myReader("IdTipDetaliu"), Long)
                    mvarNume = CStr(myReader("DenumireCamp"))
                    mvarIdTipDetaliuParinte = CType(myReader("IdTipDetaliuParinte"), Long)
                    mvarCampObligatoriu = CType(myReader("CampObligatoriu"), Boolean)
                    mvarTip = CType(myReader("IdTipCamp"), clsUtil.TipValoare)
                    '21.05.2015
                    mvarUnic = CType(myReader("Unic"), Boolean)
                    mvarObject = modMain.GET_Control_from_Controls(CStr(myReader("NumeControl")), Controls)
                    ' The items checked for an earlier record are cleared before this record's are checked.
                    If mvarTip = clsUtil.TipValoare.Lista Then
                        For Each lvi As System.Windows.Forms.ListViewItem In mvarObject.CheckedItems
                            lvi.Checked = False
                        Next
                    End If
                    '11.05.2015 - modificare conditie IsDBNull(myReader("Valoare")) in loc de myReader("ValoareBool") = Nothing
                    If Not IsDBNull(myReader("Valoare")) Then
                        ' Numeric reads ValoareN instead of the raw text, so comma decimals arrive
                        ' already converted.
                        If mvarTip = clsUtil.TipValoare.Numeric Then
                            'modificat 09-02-2016
                            mvarObject.value = CDbl(myReader("ValoareN"))
                        End If
                        If mvarTip = clsUtil.TipValoare.Combo Then
                            ' CInt needs whole-number text such as "7"; anything else throws and
                            ' is wrapped by the outer catch.
                            mvarObject.value = CInt(myReader("Valoare"))
                        End If

                        If mvarTip = clsUtil.TipValoare.Text Then
                            mvarObject.Text = myReader("Valoare").ToString
                        End If
                        If mvarTip = clsUtil.TipValoare.Check Then
                            ' Only the exact text "True" checks the box. Any other stored value
                            ' unchecks it.
                            mvarObject.Checked = (myReader("Valoare") = "True")
                        End If
                        '15.07.2016
                        If mvarTip = clsUtil.TipValoare.Data Then
                            ' A stored value enables the date control.
                            mvarObject.value = myReader("ValoareDate")
                            mvarObject.Enabled = True
                        End If
                        'lista
                        If mvarTip = clsUtil.TipValoare.Lista Then
                            ' A list value is comma-separated keys: "3,8" gives {"3","8"}, and the
                            ' items keyed "k3" and "k8" are checked. Each key must exist in the
                            ' control, or the lookup fails and the outer catch wraps the error.
                            Dim t() As String = Split(CStr(myReader("Valoare")), ",", -1, CompareMethod.Text)
                            Dim i As Long
                            ' Split on an empty string still gives one empty element, so this
                            ' guard keeps a key of just "k" from being looked up.
                            If myReader("Valoare") <> "" Then
                                For i = 0 To UBound(t)
                                    mvarObject.Items("k" & t(i)).Checked = True
                                Next
                                'cazul in care nu este nici un element
                                If UBound(t) = 0 Then
                                    mvarObject.Items("k" & myReader("Valoare")).Checked = True
                                End If
                            End If
                        End If
                    Else
                        ' With no stored value, every type is reset the same way as in the other
                        ' constructor, apart from Data.
                        If mvarTip = clsUtil.TipValoare.Numeric Then
                            mvarObject.value = 0
                        End If
                        If mvarTip = clsUtil.TipValoare.Combo Then
                            mvarObject.value = 0
                        End If
                        If mvarTip = clsUtil.TipValoare.Text Then
                            mvarObject.Text = ""
                        End If
                        If mvarTip = clsUtil.TipValoare.Check Then
                            mvarObject.Checked = False
                        End If
                        'bifeaza data cf MinDate
                        If mvarTip = clsUtil.TipValoare.Data Then
                            ' The date shows MinDate. It stays editable only when IdDetaliu is 0
                            ' or below, for example 0 leaves it enabled and 15 disables it.
                            mvarObject.value = mvarObject.MinDate
                            mvarObject.Enabled = IIf(IdDetaliu > 0, False, True)
                        End If
                        ' Its checked items were cleared above.
                        If mvarTip = clsUtil.TipValoare.Lista Then
                        End If
                    End If
                Loop
                ' The reader, command and connection are released only on the success path; on
                ' error the catch closes just the connection.
                myReader.Close()
                myReader = Nothing
                myCommand.Connection = Nothing
                myCommand.Dispose()
                myCommand = Nothing
                connSQL.Close()
                connSQL.Dispose()
                connSQL = Nothing
            End If
        Catch ex As Exception
            connSQL.Close()
            ' Every failure, including the conversion and key lookup errors above, reaches the
            ' caller as this wrapper with the cause as its inner exception.
            Throw New Exception("Eroare aparuta in constructorul clasei clsControl !", ex)
        End Try
    End Sub

End Class
