Imports dralaLio.clsMain

Public Class clsLoginThread

    Private mServer As String
    Private mBazadeDate As String
    Private mUtilizator As String
    Private mParola As String
    Private mConectat As Boolean
    ''' <summary>
    ''' Checked at the top of both loops in ThreadProc; setting Renunta to True before a loop starts
    ''' skips that loop.
    ''' </summary>
    Private bRenunta As Boolean
    Private mIdUser As Long

    Public ReadOnly Property Server() As String
        Get
            Server = mServer
        End Get
    End Property

    Public ReadOnly Property BazadeDate() As String
        Get
            BazadeDate = mBazadeDate
        End Get
    End Property

    Public ReadOnly Property Utilizator() As String
        Get
            Utilizator = mUtilizator
        End Get
    End Property

    Public ReadOnly Property Parola() As String
        Get
            Parola = mParola
        End Get
    End Property

    Public ReadOnly Property Conectat() As Boolean
        Get
            Conectat = mConectat
        End Get
    End Property

    Public Property Renunta() As Boolean
        Get
            Renunta = bRenunta
        End Get
        Set(value As Boolean)
            bRenunta = value
        End Set
    End Property

    Public ReadOnly Property IdUser() As Long
        Get
            IdUser = mIdUser
        End Get
    End Property

    Public Sub New(ByVal Server As String, ByVal BazadeDate As String, ByVal Utilizator As String, ByVal Parola As String)
        MyBase.New()
        mServer = Server
        mBazadeDate = BazadeDate
        mUtilizator = Utilizator
        mParola = Parola
    End Sub

    ''' <summary>
    ''' Raised from the Finally of ThreadProc, so handlers run on the thread that ran ThreadProc and
    ''' are reached on every exit, whether or not the login succeeded.
    ''' </summary>
    Public Delegate Sub Thread_FinalizatEventHandler()
    Public Event Thread_Finalizat As Thread_FinalizatEventHandler

    ''' <summary>
    ''' Runs in two phases. First it connects with the password as typed and, when the login exists,
    ''' sets the login's password to the encoded form. Then it connects with the encoded form and
    ''' looks up the user id.
    ''' </summary>
    Public Sub ThreadProc()
        Dim err As Boolean
        Dim Sql As String, ParolaBase64 As String
        Dim mCls As New dralaLio.clsMain
        Dim mSqlCn As SqlClient.SqlConnection = Nothing
        ' Encoded once with dralaLio's base64Encode; the same text is used as the new login
        ' password and for the second connection.
        ParolaBase64 = mCls.base64Encode(mParola)

        Try

            mIdUser = -1
            ' err turns True after one pass, so this loop runs at most once. Any failure, such as
            ' the typed password being refused, only closes the connection, and the second phase
            ' runs anyway.
            Do Until bRenunta Or err

                mSqlCn = New SqlClient.SqlConnection("UID=" & mUtilizator & ";PWD=" & mParola & ";SERVER=" & mServer & ";APP=;WSID=;DATABASE=" & mBazadeDate)
                mSqlCn.Open()


                ' A login name is an identifier, so it is bracket-quoted with ] doubled, while the
                ' EXISTS check takes it as a parameter; quotes in the password literal are
                ' doubled.
                Sql = "" & vbTab & "IF EXISTS (SELECT * FROM sys.server_principals WHERE name = @Utilizator) " & _
                      "       ALTER LOGIN [" & Replace(mUtilizator, "]", "]]") & "] WITH PASSWORD = N'" & Replace(ParolaBase64, "'", "''") & "'"

                Dim mCmd1 = New System.Data.SqlClient.SqlCommand(Sql, mSqlCn)
                mCmd1.Parameters.AddWithValue("@Utilizator", mUtilizator)
                mCmd1.ExecuteNonQuery()

                System.Data.SqlClient.SqlConnection.ClearAllPools()
                mSqlCn.Close()
                mSqlCn.Dispose()
                mSqlCn = Nothing

                err = True
            Loop

        Catch ex As Exception
            err = False
            If Not mSqlCn Is Nothing Then mSqlCn.Close()
        End Try

        Try

            Dim mDataR As SqlClient.SqlDataReader
            Dim mSqlCmd As SqlClient.SqlCommand
            mIdUser = -1


            Do Until bRenunta Or mConectat

                mSqlCn = New SqlClient.SqlConnection("UID=" & mUtilizator & ";PWD=" & ParolaBase64 & ";SERVER=" & mServer & ";APP=;WSID=;DATABASE=" & mBazadeDate)
                mSqlCn.Open()

                ' Prefers adm_User with active status (Status 1) and falls back to admUser. When
                ' neither table exists, no rows come back and the message below is shown.
                Sql = " IF " & _
                      " EXISTS (SELECT * FROM sys.objects WHERE object_id =" & _
                      " OBJECT_ID(N'adm_User') ) " & _
                      " begin  " & _
                      " " & vbTab & "Select IdUser from adm_User (nolock) where NumeUtilizator = @Utilizator and isnull(Status,0) = 1 " & _
                      " end  " & _
                      " else " & _
                      " if EXISTS (SELECT * FROM sys.objects WHERE object_id =" & _
                      " OBJECT_ID(N'admUser') ) " & _
                      " begin  " & _
                      " " & vbTab & "Select UsId as IdUser from admUser (nolock) where usCod = @Utilizator " & _
                      " end " & _
                      " "

                mSqlCmd = New SqlClient.SqlCommand(Sql)
                mSqlCmd.Parameters.AddWithValue("@Utilizator", mUtilizator)

                mSqlCmd.Connection = mSqlCn

                mDataR = mSqlCmd.ExecuteReader

                If mDataR.HasRows Then
                    While mDataR.Read
                        ' With several matching rows, the last one's id is kept.
                        mIdUser = mDataR.Item(0)
                    End While
                Else
                    MsgBox("Nu exista utilizator definit in baza de date !", MsgBoxStyle.Critical, "net.ERP.Login")
                End If

                mSqlCmd.Connection = Nothing
                mSqlCmd.Dispose()
                mSqlCmd = Nothing

                mDataR.Close()
                mDataR = Nothing

                System.Data.SqlClient.SqlConnection.ClearAllPools()
                mSqlCn.Close()
                mSqlCn.Dispose()
                mSqlCn = Nothing
                ' From here on, Parola returns the encoded password that actually opened the
                ' connection.
                mParola = ParolaBase64


                ' Only an id above 0 counts as connected. Either way the loop ends after one pass,
                ' and Exit Sub still runs the Finally, so the event is raised.
                mConectat = mIdUser > 0
                If mIdUser <= 0 Then Exit Sub
            Loop


        Catch ex As Exception
            ' Any error leaves Conectat False and shows the message before the event is raised.
            mConectat = False
            If Not mSqlCn Is Nothing Then mSqlCn.Close()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "net.ERP.Login")
        Finally
            RaiseEvent Thread_Finalizat()

        End Try

    End Sub
End Class
