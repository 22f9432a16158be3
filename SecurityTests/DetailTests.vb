Imports velveRex

''' <summary>
''' xUnit builds a new instance for each test, so every test gets fresh controls on a fresh form.
''' </summary>
Public Class DetailTests
    Private Const strDefinitii As String = "Select IdTipDetaliu From adm_TipDetaliu Order By IdTipDetaliu"
    ''' <summary>
    ''' Shared because the constructor runs for every test and for test2; the six definitions can be
    ''' inserted only once per run.
    ''' </summary>
    Private Shared bDefinitii As Boolean

    ''' <summary>The program's own combo with a value, as the detail fields expect.</summary>
    Public Class ComboValoare
        Inherits ComboBox
        Public Property value As Integer
    End Class

    Private frm As New Form
    Private txtDenumire As New TextBox With {.Name = "txtDenumire"}
    Private numValoare As New NumericUpDown With {.Name = "numValoare", .DecimalPlaces = 2, .Maximum = 100000}
    Private cboTip As New ComboValoare With {.Name = "cboTip"}
    Private chkActiv As New CheckBox With {.Name = "chkActiv"}
    Private dtpData As New DateTimePicker With {.Name = "dtpData"}
    Private lvLista As New ListView With {.Name = "lvLista", .CheckBoxes = True}
    Private mySettings As New clsDBSettings With {.NomTable = "adm_TipDetaliu", .ValueTable = "adm_Detalii", .DenIdTable = "IdPrincipal",
                                                  .strSave_GET_Id = " Select @Id = isnull(max(IdPrincipal),0) + 1 From adm_Detalii "}

    Public Sub New()
        LoadSchema()
        If Not bDefinitii Then
            bDefinitii = True
            ' The last value of each row is the Name of the field it binds to. Denumire is the
            ' only row the tests expect to be mandatory.
            Exec("Insert into adm_TipDetaliu Values (1, 'Denumire', 0, 1, 3, 0, 'txtDenumire')" &
                 " Insert into adm_TipDetaliu Values (2, 'Valoare', 0, 0, 1, 0, 'numValoare')" &
                 " Insert into adm_TipDetaliu Values (3, 'Tip', 0, 0, 2, 0, 'cboTip')" &
                 " Insert into adm_TipDetaliu Values (4, 'Activ', 0, 0, 5, 0, 'chkActiv')" &
                 " Insert into adm_TipDetaliu Values (5, 'Data', 0, 0, 4, 0, 'dtpData')" &
                 " Insert into adm_TipDetaliu Values (6, 'Lista', 0, 0, 6, 0, 'lvLista')")
        End If
        ' Items get keys k1 to k3 and texts 1 to 3: Fill checks them by key, and loads are
        ' compared by text.
        For Each k In {"1", "2", "3"}
            lvLista.Items.Add("k" & k, k, 0)
        Next
        Dim pnl As New Panel
        ' The fields sit in a panel, not directly on the form, so clsControls has to search nested
        ' controls.
        pnl.Controls.AddRange({txtDenumire, numValoare, cboTip, chkActiv, dtpData, lvLista})
        frm.Controls.Add(pnl)
    End Sub

    ''' <summary>
    ''' Gives each kind of field a non-default value, so a reset or a load can be seen on all six
    ''' fields.
    ''' </summary>
    Private Sub Fill(ByVal strDenumire As String)
        txtDenumire.Text = strDenumire
        numValoare.Value = 12.5D
        cboTip.value = 3
        chkActiv.Checked = True
        dtpData.Value = New Date(2026, 3, 14)
        lvLista.Items("k1").Checked = True
        lvLista.Items("k3").Checked = True
    End Sub

    <Fact>
    Public Sub DefinitionsLoadAndResetAControlOfEachKind()
        ' Filled before construction to show that building clsControls without an Id clears every
        ' field.
        Fill("vechi")
        Dim colControls As New clsControls(strDefinitii, strConnect, frm.Controls, mySettings)
        Assert.Equal(6, colControls.Count)
        ' Index 5 is the sixth definition in IdTipDetaliu order, the list view.
        Assert.Same(lvLista, colControls(5).Control)
        Assert.True(colControls(0).CampObligatoriu)
        Assert.Equal(clsUtil.TipValoare.Data, colControls(4).Tip)
        Assert.Equal("", txtDenumire.Text)
        Assert.Equal(0, numValoare.Value)
        Assert.Equal(0, cboTip.value)
        Assert.False(chkActiv.Checked)
        Assert.Empty(lvLista.CheckedItems)
    End Sub

    <Fact>
    Public Sub SalvareInsertsLoadsAndKeepsChangedValuesAsHistory()
        Dim colControls As New clsControls(strDefinitii, strConnect, frm.Controls, mySettings)
        Fill("primul")
        Assert.True(colControls.Salvare(strConnect, 7, mySettings, False))
        Dim lngId As Long = colControls.IdDet
        Assert.True(lngId > 0)
        ' One row per definition, all current (Stare -1) and stamped with user 7.
        Assert.Equal(6, Exec("Select count(*) From adm_Detalii Where Stare = -1 And IdUser = 7 And IdPrincipal = " & lngId))

        ' A second instance has its own controls with the same names, so the load below is shown
        ' to fill a different form.
        Dim test2 As New DetailTests
        Dim colLoaded As New clsControls(strDefinitii, lngId, strConnect, test2.frm.Controls, mySettings)
        Assert.Equal(6, colLoaded.Count)
        Assert.Equal("primul", test2.txtDenumire.Text)
        Assert.Equal(12.5D, test2.numValoare.Value)
        Assert.Equal(3, test2.cboTip.value)
        Assert.True(test2.chkActiv.Checked)
        Assert.Equal(New Date(2026, 3, 14), test2.dtpData.Value)
        Assert.Equal({"1", "3"}, test2.lvLista.CheckedItems.Cast(Of ListViewItem).Select(Function(it) it.Text))

        test2.txtDenumire.Text = "al doilea"
        ' Fixes @Id to the saved record so this save updates it rather than making a new one.
        mySettings.strSave_GET_Id = " Set @Id = " & lngId
        Assert.True(colLoaded.Salvare(strConnect, 7, mySettings, False))
        Assert.Equal(lngId, colLoaded.IdDet)
        ' Only Denumire changed: its old value stays with Stare 0 beside the new current one, so
        ' the record has 6 + 1 = 7 rows.
        Assert.Equal("primul", Exec("Select Valoare From adm_Detalii Where Stare = 0 And IdTipDetaliu = 1 And IdPrincipal = " & lngId))
        Assert.Equal("al doilea", Exec("Select Valoare From adm_Detalii Where Stare = -1 And IdTipDetaliu = 1 And IdPrincipal = " & lngId))
        Assert.Equal(7, Exec("Select count(*) From adm_Detalii Where IdPrincipal = " & lngId))

        ' A record with the box unchecked and no list items, loaded over the one shown.
        Dim colGol As New clsControls(strDefinitii, strConnect, frm.Controls, mySettings)
        txtDenumire.Text = "gol"
        ' mySettings is shared with the saves above; without going back to max+1, this save would
        ' overwrite record lngId.
        mySettings.strSave_GET_Id = " Select @Id = isnull(max(IdPrincipal),0) + 1 From adm_Detalii "
        Assert.True(colGol.Salvare(strConnect, 7, mySettings, False))
        colLoaded = New clsControls(strDefinitii, colGol.IdDet, strConnect, test2.frm.Controls, mySettings)
        Assert.Equal("gol", test2.txtDenumire.Text)
        Assert.False(test2.chkActiv.Checked)
        Assert.Empty(test2.lvLista.CheckedItems)
        ' A failing definitions query throws here, while the FILL_ methods in DataTests give
        ' Nothing.
        Assert.Throws(Of Exception)(Sub() colLoaded = New clsControls("Select IdTipDetaliu From TabelInexistent", lngId, strConnect, test2.frm.Controls, mySettings))
    End Sub

    <Fact>
    Public Sub AnEmptyMandatoryFieldStopsSalvareWithItsMessage()
        Dim colControls As New clsControls(strDefinitii, strConnect, frm.Controls, mySettings)
        Dim nRows As Long = Exec("Select count(*) From adm_Detalii")
        Dim bSalvat As Boolean = True
        ' The reset left Denumire empty and it is mandatory, so the one message is shown and
        ' Salvare gives False before anything is written, as the unchanged row count shows.
        Assert.Equal({"Introduceti o descriere ! "}, CloseMessageBoxes(Sub() bSalvat = colControls.Salvare(strConnect, 7, mySettings)))
        Assert.False(bSalvat)
        Assert.Equal(nRows, Exec("Select count(*) From adm_Detalii"))
    End Sub
End Class
