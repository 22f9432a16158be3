''' <summary>
''' A login form that runs a challenge-response check against a web service whose address must be in
''' strAutentificareURL before the form loads. Loading or reloading fetches a challenge for the
''' typed user name into txtChellenge. The connect button then sends the user name and token and
''' stores the outcome in Autentificat. Both buttons hide rather than close the form, so the caller
''' can still read Autentificat afterwards.
''' </summary>
Public Class frmAutentificareEntrust
    Public Autentificat As Boolean

    Public strAutentificareURL As String


    Private Function Autentificare() As Boolean
        Dim lorsadexA As New lorsadexAuthentication.lorsadexAuthentication
        Dim response As String
        Dim Success As Boolean = False
        lorsadexA.Url = strAutentificareURL


        ' With no challenge, for example after a failed fetch, the check returns False without
        ' showing any message.
        If txtChellenge.Text = "" Then Return False

        Try
            ' If this call throws, Success stays False and the exception text becomes the error
            ' shown below.
            response = lorsadexA.ChallengeResponse(txtUtilizator.Text, txtToken.Text, Success)
        Catch ex As Exception
            response = ex.Message
        End Try

        If Not Success Then
            MsgBox(response, MsgBoxStyle.Critical, "net.ERP.Autentificare")
        Else
            Success = True
        End If
        Return Success
    End Function

    Private Sub GetChallenge()
        Try
            Dim lorsadexA As New lorsadexAuthentication.lorsadexAuthentication
            lorsadexA.Url = strAutentificareURL
            txtChellenge.Text = lorsadexA.GetChallenge(txtUtilizator.Text)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub butConectare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butConectare.Click
        Autentificat = Autentificare()
        If Autentificat = True Then Me.Hide()
    End Sub

    Private Sub butInchidere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butInchidere.Click
        Autentificat = False
        Me.Hide()
    End Sub

    Private Sub txtToken_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtToken.KeyPress
        ' Backspace passes through, and any other non-digit key is swallowed, so the token field
        ' accepts only digits.
        If e.KeyChar = vbBack Then Return
        If IsNumeric(e.KeyChar) = False Then
            e.Handled = True
            Return
        End If

    End Sub

    Private Sub frmAutentificareEntrust_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Autentificat = False
            GetChallenge()
            txtToken.Select()

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub cbutReincarca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbutReincarca.Click
        ' Reload reruns the load handler, which resets Autentificat and fetches a fresh challenge.
        frmAutentificareEntrust_Load(sender, e)
    End Sub



End Class
