Imports velveRex

''' <summary>
''' Uses only the authentication service at strAutentificareURL, not the database.
''' </summary>
Public Class DialogTests
    Private Const strAutentificareURL As String = "http://localhost:8731/lorsadexAuthentication.asmx"

    <Fact>
    Public Sub BothDialogsConstructWithTheirResources()
        Using frm As New lorsadexLogin
            ' The image counts show that each dialog's resources were loaded with it.
            Assert.Equal(6, frm.ImageList1.Images.Count)
        End Using
        Using frm As New frmAutentificareEntrust
            Assert.Equal(5, frm.ImageList1.Images.Count)
        End Using
    End Sub

    ''' <summary>
    ''' The URL is set before the dialog is shown because the challenge is fetched while it loads;
    ''' with the service down, the message appears during ShowDialog.
    ''' </summary>
    Private Function NewAutentificare(ByVal strUser As String, ByVal strURL As String) As frmAutentificareEntrust
        Dim frm As New frmAutentificareEntrust
        frm.txtUtilizator.Text = strUser
        frm.strAutentificareURL = strURL
        Return frm
    End Function

    <Fact>
    Public Sub AutentificareWithTheChallengesCodeHidesTheDialog()
        Using frm = NewAutentificare("ion", strAutentificareURL)
            ShowDialogWith(frm, Sub()
                                    ' A loaded challenge is six digits.
                                    Assert.Matches("^[0-9]{6}$", frm.txtChellenge.Text)
                                    ' The service behind this URL accepts the challenge reversed
                                    ' as the right code.
                                    frm.txtToken.Text = StrReverse(frm.txtChellenge.Text)
                                    frm.butConectare.PerformClick()
                                    ' A correct code hides the dialog, which ends ShowDialog, and
                                    ' Autentificat stays True afterwards.
                                    Assert.False(frm.Visible)
                                End Sub)
            Assert.True(frm.Autentificat)
        End Using
    End Sub

    <Fact>
    Public Sub TokenTakesOnlyDigitsAndBackspace()
        Using frm As New frmAutentificareEntrust
            ' OnKeyPress is protected; calling it through reflection runs txtToken's KeyPress
            ' handling as if the key were typed.
            Dim OnKeyPress = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each ch As Char In "7" & vbBack & "a-"
                Dim e As New KeyPressEventArgs(ch)
                OnKeyPress.Invoke(frm.txtToken, {e})
                ' Handled True means the key is rejected: 7 and backspace pass, a and minus are
                ' rejected.
                Assert.Equal(Not (Char.IsDigit(ch) Or ch = vbBack), e.Handled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AWrongCodeShowsTheServicesMessageAndReincarcaBringsANewChallenge()
        Using frm = NewAutentificare("maria", strAutentificareURL)
            ShowDialogWith(frm, Sub()
                                    Dim strChallenge As String = frm.txtChellenge.Text
                                    ' A challenge of 000000 reversed is itself, so 111111 is used
                                    ' then to keep the code wrong.
                                    frm.txtToken.Text = If(strChallenge = "000000", "111111", "000000")
                                    Assert.Equal({"Codul introdus nu este corect !"}, CloseMessageBoxes(Sub() frm.butConectare.PerformClick()))
                                    Assert.False(frm.Autentificat)
                                    Assert.True(frm.Visible)
                                    ' Reincarca fetches a new challenge. Only its format is
                                    ' checked because it may repeat the old one by chance; the old
                                    ' reversed code then draws one message.
                                    frm.cbutReincarca.PerformClick()
                                    Assert.Matches("^[0-9]{6}$", frm.txtChellenge.Text)
                                    frm.txtToken.Text = StrReverse(strChallenge)
                                    Assert.Single(CloseMessageBoxes(Sub() frm.butConectare.PerformClick()))
                                    ' Inchidere hides the dialog without authenticating.
                                    frm.butInchidere.PerformClick()
                                    Assert.False(frm.Visible)
                                End Sub)
            Assert.False(frm.Autentificat)
        End Using
    End Sub

    <Fact>
    Public Sub WithTheServiceDownLoadShowsTheErrorAndAutentificareGivesFalse()
        Using frm = NewAutentificare("ion", "http://localhost:8799/lorsadexAuthentication.asmx")
            Dim lstMessages As List(Of String) = Nothing
            ' With the service down, the load shows exactly one message and leaves the challenge
            ' empty; clicking Conectare then shows none and authenticates nothing.
            Dim lstLoad = CloseMessageBoxes(Sub() ShowDialogWith(frm, Sub()
                                                                          Assert.Equal("", frm.txtChellenge.Text)
                                                                          frm.txtToken.Text = "123456"
                                                                          lstMessages = CloseMessageBoxes(Sub() frm.butConectare.PerformClick())
                                                                      End Sub))
            Assert.Single(lstLoad)
            Assert.Empty(lstMessages)
            Assert.False(frm.Autentificat)
        End Using
        ' The service goes away between the challenge and the code.
        Using frm = NewAutentificare("ion", strAutentificareURL)
            ShowDialogWith(frm, Sub()
                                    frm.txtToken.Text = StrReverse(frm.txtChellenge.Text)
                                    ' The URL is changed after the challenge is loaded, so the
                                    ' click fails with one message and the dialog stays open.
                                    frm.strAutentificareURL = "http://localhost:8799/lorsadexAuthentication.asmx"
                                    Assert.Single(CloseMessageBoxes(Sub() frm.butConectare.PerformClick()))
                                    Assert.True(frm.Visible)
                                End Sub)
            Assert.False(frm.Autentificat)
        End Using
    End Sub
End Class
