Imports dralaLio

Public Class RightsTests
    ''' <summary>
    ''' Shared so every test instance uses one 'drepturi' user created once per run.
    ''' </summary>
    Private Shared lngIdUser As Long

    Public Sub New()
        LoadSchema()
        If lngIdUser = 0 Then lngIdUser = Exec("Declare @Id int Insert into adm_User (NumeUtilizator, Status) Values ('drepturi', 1) Set @Id = SCOPE_IDENTITY() Select @Id")
        Dim mCls As New clsMain With {.cnnSTR = strConnect, .DatabaseName = "Security", .AppMDI_ControlName = "Stoc.frmMain",
                                      .IdUser = lngIdUser, .IdSite = 1, .AplicaDrepturi = True, .InitDrepturi = True}
    End Sub

    ''' <summary>
    ''' Child is the opposite of bMdi. With AppName Stoc, names are registered as Stoc.frmArticole
    ''' and so on.
    ''' </summary>
    Private Function NewForm(ByVal strName As String, ByVal bMdi As Boolean, ByVal ParamArray butoane() As String) As lorsadexForm
        Dim frm As New lorsadexForm With {.Name = strName, .Text = strName, .AppName = "Stoc", .Child = Not bMdi, .IsMdiContainer = bMdi}
        Dim pnl As New Panel
        For Each strBut In butoane
            pnl.Controls.Add(New Button With {.Name = strBut, .Text = strBut})
        Next
        frm.Controls.Add(pnl)
        Return frm
    End Function

    ' Shows the forms as the program opens them and gives the enabled state of every button.
    Private Function Open(ByVal frm As Form) As Dictionary(Of String, Boolean)
        Dim dic As New Dictionary(Of String, Boolean)
        ' Showing a form registers it and applies the rights; no message box may appear.
        Assert.Empty(CloseMessageBoxes(Sub() frm.Show()))
        ' Recursive because buttons sit inside panels and user controls.
        Dim Visit As Action(Of Control) = Sub(c)
                                              If TypeOf c Is Button Then dic(c.Name) = c.Enabled
                                              For Each cc As Control In c.Controls : Visit(cc) : Next
                                          End Sub
        Visit(frm)
        frm.Close()
        Return dic
    End Function

    Private Sub Grant(ByVal strButon As String)
        ' Gives the user every button operation with that ControlName. The button rows exist only
        ' after the form was opened once, so Grant must follow a first Open.
        Exec("Insert into adm_Drepturi (IdUser, IdOperatie) Select " & lngIdUser & ", IdOperatie From admOperatii Where Tip = 'b' And ControlName = '" & strButon & "'")
    End Sub

    <Fact>
    Public Sub FormsAndUserControlsRegisterOnceAndEnableOnlyTheButtonsWithRights()
        Dim BuildArticole = Function()
                                Dim frm = NewForm("frmArticole", False, "butAdauga", "butSterge")
                                Dim uc As New lorsadexUserControl With {.Name = "ucFiltre", .Operatie = "Filtre"}
                                uc.Controls.Add(New Button With {.Name = "butCauta"})
                                uc.Controls.Add(New Button With {.Name = "butGoleste"})
                                frm.Controls.Add(uc)
                                Return frm
                            End Function
        ' The MDI form is opened first so it is registered as the application row that frmArticole
        ' hangs under.
        Open(NewForm("frmMain", True, "butAdmin"))
        ' A new user has no rights, so every button is disabled.
        Assert.All(Open(BuildArticole()).Values, Sub(b) Assert.False(b))
        Dim nOperatii As Long = Exec("Select count(*) From admOperatii")
        ' The MDI form and butAdmin make 2 rows, frmArticole with its two buttons 3, and ucFiltre
        ' with its two 3, so 2 + 3 + 3 = 8.
        Assert.Equal(8L, nOperatii)
        Assert.Equal(Exec("Select IdOperatie From admOperatii Where Tip = 'a' And ControlName = 'Stoc.frmMain'"),
                     Exec("Select IdParinte From admOperatii Where Tip = 'f' And ControlName = 'Stoc.frmArticole'"))
        ' The user control is registered as its own form row, named after its form, and is the
        ' parent of its buttons.
        Assert.Equal(Exec("Select IdOperatie From admOperatii Where Tip = 'f' And ControlName = 'Stoc.frmArticole.ucFiltre'"),
                     Exec("Select IdParinte From admOperatii Where Tip = 'b' And ControlName = 'butCauta'"))

        Grant("butAdauga")
        Grant("butCauta")
        Dim dicArticole = Open(BuildArticole())
        Assert.True(dicArticole("butAdauga"))
        Assert.False(dicArticole("butSterge"))
        Assert.True(dicArticole("butCauta"))
        Assert.False(dicArticole("butGoleste"))
        ' butAdmin has no grant, so it stays disabled even on the main form.
        Assert.False(Open(NewForm("frmMain", True, "butAdmin"))("butAdmin"))
        ' Opening the forms again adds no operation rows.
        Assert.Equal(nOperatii, Exec("Select count(*) From admOperatii"))

        ' Rights that can't be loaded leave every button disabled.
        Dim mCls As New clsMain With {.cnnSTR = strConnect.Replace("Security", "Lipsa"), .InitDrepturi = False}
        Assert.Equal({False, False, False, False}, Open(BuildArticole()).Values)
    End Sub

    <Fact>
    Public Sub GetPasaportStatusBlocksOrAsksForActivation()
        Dim mCls As New clsMain
        Dim lngBlocat As Long = Exec("Declare @Id int Insert into adm_User (NumeUtilizator, Status) Values ('blocat_pasaport', 0) Set @Id = SCOPE_IDENTITY() Select @Id")
        mCls.IdUser = lngBlocat
        ' A user with Status 0 gets -2.
        Assert.Equal(-2, mCls.GetPasaportStatus())
        mCls.IdUser = lngIdUser
        Dim nStatus As Integer = 1
        ' For an active user the first call shows no message, gives 0 and writes one
        ' adm_User_Request row with R6 set; a second call adds no row.
        Assert.Empty(CloseMessageBoxes(Sub() nStatus = mCls.GetPasaportStatus()))
        Assert.Equal(0, nStatus)
        Assert.Equal(1, Exec("Select count(*) From adm_User_Request Where R6 <> '' And IdUser = " & lngIdUser))
        Assert.Equal(0, mCls.GetPasaportStatus())
        Assert.Equal(1, Exec("Select count(*) From adm_User_Request Where IdUser = " & lngIdUser))
        Assert.False(mCls.VerificarePasaportAdmin())
    End Sub

    <Fact>
    Public Sub GenerareGUIDGivesANewGuidFromTheServer()
        Dim mInfo As New clsComputerInfo
        Dim strGuid As String = mInfo.GenerareGUID()
        ' An upper-case GUID in the standard groups, different on each call.
        Assert.Matches("^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}$", strGuid)
        Assert.NotEqual(strGuid, mInfo.GenerareGUID())
    End Sub
End Class
