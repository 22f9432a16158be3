Public Class DialogTests
    <Fact>
    Public Sub BothDialogsConstructWithTheirResources()
        Using frm As New velveRex.lorsadexLogin
            Assert.Equal("Formular de conectare", frm.Text)
        End Using
        Using frm As New velveRex.frmAutentificareEntrust
            Assert.Equal("Formular de autentificare", frm.Text)
        End Using
    End Sub
End Class
