''' <summary>
''' Example of a calling program: login, token authentication, then a main form with rights on its
''' buttons and detail fields. With --setup and an administrator's connection string it loads the
''' schema and the example's data instead.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        If args.Length = 2 AndAlso args(0) = "--setup" Then
            For Each strFile In {"Security.sql", "ExampleData.sql"}
                For Each strBatch In Text.RegularExpressions.Regex.Split(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, strFile)), "^GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
                    If strBatch.Trim() <> "" Then Call New velveRex.clsUtil().ExecuteSqlTransaction(args(1), strBatch)
                Next
            Next
            Return
        End If

        Dim frmLogin As New velveRex.lorsadexLogin With {.Modul = "Exemplu", .InfoModul = "Exemplu de folosire a securitatii"}
        frmLogin.ShowDialog()
        If frmLogin.IdUser <= 0 Then Return
        Dim strConnect As String = "Server=" & frmLogin.Server & ";Database=" & frmLogin.BazadeDate & ";User ID=" & frmLogin.User & ";Password=" & frmLogin.Parola

        Dim mCls As New dralaLio.clsMain With {.cnnSTR = strConnect, .DatabaseName = frmLogin.BazadeDate, .AppMDI_ControlName = "Exemplu.frmPrincipal",
                                               .IdUser = frmLogin.IdUser, .IdSite = 1, .AplicaDrepturi = True, .InitDrepturi = True}

        Dim frmToken As New velveRex.frmAutentificareEntrust With {.strAutentificareURL = "http://localhost:8731/lorsadexAuthentication.asmx"}
        frmToken.txtUtilizator.Text = frmLogin.User
        frmToken.ShowDialog()
        If Not frmToken.Autentificat Then Return

        Application.Run(New frmPrincipal(strConnect, frmLogin.IdUser))
    End Sub
End Module
