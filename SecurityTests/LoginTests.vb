Imports velveRex

Public Class LoginTests
    Public Sub New()
        LoadSchema()
    End Sub

    ' A login with its password and an adm_User row of that Status; gives the IdUser.
    Private Function NewUser(ByVal strUser As String, ByVal strParola As String, ByVal nStatus As Integer) As Long
        ' CREATE LOGIN fails for a name that exists, so every test uses its own user names.
        Exec("CREATE LOGIN [" & strUser & "] WITH PASSWORD = N'" & strParola & "'")
        Return Exec("Declare @Id int Insert into adm_User (NumeUtilizator, Status) Values ('" & strUser & "', " & nStatus & ") Set @Id = SCOPE_IDENTITY() Select @Id")
    End Function

    ''' <summary>
    ''' Only an SqlException counts as a failed connection; any other error reaches the test.
    ''' </summary>
    Private Function CanConnect(ByVal strUser As String, ByVal strParola As String, Optional ByVal strDb As String = "Security") As Boolean
        Try
            Using cn As New SqlClient.SqlConnection("Server=" & strServer & ";Database=" & strDb & ";User ID=" & strUser & ";Password=" & strParola)
                cn.Open()
            End Using
            Return True
        Catch ex As SqlClient.SqlException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub FirstLoginMovesThePasswordToBase64AndASecondLoginStillConnects()
        Dim lngId As Long = NewUser("ion", "secret1", 1)
        ' ThreadProc runs on the test thread here, so Conectat, IdUser and Parola are set when it
        ' returns.
        Dim xLogin As New clsLoginThread(strServer, "Security", "ion", "secret1")
        Assert.Empty(CloseMessageBoxes(Sub() xLogin.ThreadProc()))
        Assert.True(xLogin.Conectat)
        Assert.Equal(lngId, xLogin.IdUser)
        ' After the first login the server password is replaced by this base64 string: the typed
        ' password no longer connects and the string does.
        Assert.Equal("c2VjcmV0MQ==", xLogin.Parola)
        Assert.False(CanConnect("ion", "secret1"))
        Assert.True(CanConnect("ion", "c2VjcmV0MQ=="))
        ' Logging in again with the typed password must still connect, even though the server now
        ' holds the base64 string.
        xLogin = New clsLoginThread(strServer, "Security", "ion", "secret1")
        Assert.Empty(CloseMessageBoxes(Sub() xLogin.ThreadProc()))
        Assert.True(xLogin.Conectat)
        Assert.Equal(lngId, xLogin.IdUser)
    End Sub

    <Fact>
    Public Sub AWrongPasswordOrNoActiveUserIsNotConnected()
        NewUser("vasile", "secret2", 1)
        Dim xLogin As New clsLoginThread(strServer, "Security", "vasile", "gresit")
        ' The server's own login error is shown unchanged, and the login stays unconnected.
        Assert.StartsWith("Login failed for user 'vasile'.", CloseMessageBoxes(Sub() xLogin.ThreadProc()).Single())
        Assert.False(xLogin.Conectat)
        ' Status 0 is a valid server login without an active user: it gets its own message and
        ' IdUser -1.
        NewUser("blocat", "secret3", 0)
        xLogin = New clsLoginThread(strServer, "Security", "blocat", "secret3")
        Assert.Equal({"Nu exista utilizator definit in baza de date !"}, CloseMessageBoxes(Sub() xLogin.ThreadProc()))
        Assert.False(xLogin.Conectat)
        Assert.Equal(-1, xLogin.IdUser)
    End Sub

    <Fact>
    Public Sub ADatabaseWithadmUserGivesItsUsId()
        ' Replace changes only the database name, since Security appears only in
        ' Database=Security.
        Dim strLegacy As String = strConnect.Replace("Security", "Legacy")
        Exec("CREATE LOGIN [vechi] WITH PASSWORD = N'secret4'")
        ' A database with an admUser table takes IdUser from UsId for the matching usCod, so the
        ' expected Id is 77.
        Exec("CREATE TABLE admUser (UsId int NOT NULL, usCod varchar(50) NOT NULL)", strLegacy)
        Exec("Insert into admUser (UsId, usCod) Values (77, 'vechi')", strLegacy)
        Dim xLogin As New clsLoginThread(strServer, "Legacy", "vechi", "secret4")
        Assert.Empty(CloseMessageBoxes(Sub() xLogin.ThreadProc()))
        Assert.True(xLogin.Conectat)
        Assert.Equal(77, xLogin.IdUser)
    End Sub

    Private Function NewLogin(ByVal strModul As String) As lorsadexLogin
        Return New lorsadexLogin With {.Modul = strModul, .InfoModul = "Modul de test"}
    End Function

    <Fact>
    Public Sub InchidereSavesServerDatabaseAndUserForTheNextLoadButNotThePassword()
        ' A unique module name keeps settings from other tests or runs from filling the dialog.
        ' They are saved under that name in section Conectare and deleted at the end.
        Dim strModul As String = "Test" & Guid.NewGuid().ToString("N")
        Using frm = NewLogin(strModul)
            ShowDialogWith(frm, Sub()
                                    frm.cboServer.Text = strServer
                                    frm.cboBazadeDate.Text = "Security"
                                    frm.txtUtilizator.Text = "ion"
                                    frm.txtParola.Text = "secret1"
                                    frm.butInchidere.PerformClick()
                                End Sub)
        End Using
        ' Server, database and user make three saved values; the password is not stored.
        Assert.Equal(3, GetAllSettings(strModul, "Conectare").GetLength(0))
        Using frm = NewLogin(strModul)
            ShowDialogWith(frm, Sub()
                                    ' Label3 shows the InfoModul text.
                                    Assert.Equal("Modul de test", frm.Label3.Text)
                                    Assert.Equal(strServer, frm.cboServer.Text)
                                    Assert.Equal("Security", frm.cboBazadeDate.Text)
                                    Assert.Equal("ion", frm.txtUtilizator.Text)
                                    Assert.Equal("", frm.txtParola.Text)
                                End Sub)
        End Using
        DeleteSetting(strModul)
    End Sub

    <Fact>
    Public Sub ConectareConnectsAndHidesTheDialogOrShowsTheServersMessage()
        Dim lngId As Long = NewUser("maria", "secret5", 1)
        Using frm = NewLogin("Test" & Guid.NewGuid().ToString("N"))
            ShowDialogWith(frm, Sub()
                                    frm.cboServer.Text = strServer
                                    frm.cboBazadeDate.Text = "Security"
                                    frm.txtUtilizator.Text = "maria"
                                    frm.txtParola.Text = "gresit"
                                    ' Conectare only starts the login: GroupBox1 is disabled at
                                    ' once and the button is enabled again when it ends. WaitFor
                                    ' pumps messages so the timer can close the error box
                                    ' meanwhile.
                                    Dim lstMessages = CloseMessageBoxes(Sub()
                                                                            frm.butConectare.PerformClick()
                                                                            Assert.False(frm.GroupBox1.Enabled)
                                                                            Assert.True(WaitFor(Function() frm.butConectare.Enabled))
                                                                        End Sub)
                                    Assert.StartsWith("Login failed for user 'maria'.", lstMessages.Single())
                                    Assert.True(frm.GroupBox1.Enabled)
                                    frm.txtParola.Text = "secret5"
                                    frm.butConectare.PerformClick()
                                    ' A successful login hides the dialog, which ends ShowDialog.
                                    Assert.True(WaitFor(Function() Not frm.Visible))
                                End Sub)
            Assert.Equal(strServer, frm.Server)
            Assert.Equal("Security", frm.BazadeDate)
            Assert.Equal("maria", frm.User)
            ' Parola gives the base64 string, which Program puts into its connection string.
            Assert.Equal("c2VjcmV0NQ==", frm.Parola)
            Assert.Equal(lngId, frm.IdUser)
            DeleteSetting(frm.Modul)
        End Using
    End Sub
End Class
