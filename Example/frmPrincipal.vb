''' <summary>
''' The example's main form: its buttons and those of ucCautare are enabled by the user's rights,
''' and its detail fields are loaded by clsControls and saved by Salvare.
''' </summary>
Public Class frmPrincipal
    Inherits dralaLio.lorsadexForm

    ''' <summary>
    ''' Kept for every Salvare call; it is the same connection string Program builds from the login
    ''' dialog.
    ''' </summary>
    Private ReadOnly strConnect As String
    Private ReadOnly lngIdUser As Long
    Private ReadOnly mySettings As New velveRex.clsDBSettings With {.NomTable = "adm_TipDetaliu", .ValueTable = "adm_Detalii", .DenIdTable = "IdPrincipal",
                                                                    .strSave_GET_Id = " Select @Id = isnull(max(IdPrincipal),0) + 1 From adm_Detalii "}
    Private colControls As velveRex.clsControls
    ''' <summary>
    ''' Declared WithEvents so the Handles clause below can bind Click; the Name is what rights rows
    ''' match, as Grant in RightsTests shows.
    ''' </summary>
    Private WithEvents butSalvare As New velveRex.lorsadexButton With {.Name = "butSalvare", .Text = "Salvare", .Location = New Point(10, 140)}

    Public Sub New(ByVal strConnect As String, ByVal lngIdUser As Long)
        Me.strConnect = strConnect
        Me.lngIdUser = lngIdUser
        Name = "frmPrincipal"
        AppName = "Exemplu"
        IsMdiContainer = True
        Text = "Exemplu"
        ClientSize = New Size(420, 260)
        ' Each field's Name is what an adm_TipDetaliu row points to (DetailTests register fields
        ' by these names), so renaming a field unlinks it from its detail.
        Dim pnlDetalii As New Panel With {.Location = New Point(10, 10), .Size = New Size(260, 125)}
        pnlDetalii.Controls.Add(New Label With {.Text = "Denumire", .Location = New Point(0, 5), .Width = 70})
        pnlDetalii.Controls.Add(New TextBox With {.Name = "txtDenumire", .Location = New Point(75, 2), .Width = 180})
        pnlDetalii.Controls.Add(New Label With {.Text = "Cantitate", .Location = New Point(0, 35), .Width = 70})
        pnlDetalii.Controls.Add(New NumericUpDown With {.Name = "numCantitate", .Location = New Point(75, 32), .DecimalPlaces = 2, .Maximum = 1000000})
        pnlDetalii.Controls.Add(New CheckBox With {.Name = "chkActiv", .Text = "Activ", .Location = New Point(75, 60)})
        pnlDetalii.Controls.Add(New DateTimePicker With {.Name = "dtpData", .Location = New Point(75, 90), .Width = 180})
        Controls.Add(pnlDetalii)
        Controls.Add(butSalvare)
        Controls.Add(New velveRex.lorsadexButton With {.Name = "butSterge", .Text = "Sterge", .Location = New Point(100, 140)})
        ' A user control with an Operatie is registered under the form with its buttons as its
        ' children, so butCauta and butGoleste get rights of their own.
        Dim ucCautare As New dralaLio.lorsadexUserControl With {.Name = "ucCautare", .Operatie = "Cautare", .Location = New Point(10, 180), .Size = New Size(400, 40)}
        ucCautare.Controls.Add(New velveRex.lorsadexButton With {.Name = "butCauta", .Text = "Cauta", .Location = New Point(0, 5)})
        ucCautare.Controls.Add(New velveRex.lorsadexButton With {.Name = "butGoleste", .Text = "Goleste", .Location = New Point(90, 5)})
        Controls.Add(ucCautare)
        ' Built last because it looks up the fields in Controls, including those nested in the
        ' panel; without an Id it loads no record and resets the fields.
        colControls = New velveRex.clsControls("Select IdTipDetaliu From adm_TipDetaliu Order By IdTipDetaliu", strConnect, Controls, mySettings)
    End Sub

    Private Sub butSalvare_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butSalvare.Click
        ' Salvare gives False when nothing was saved, for example with an empty mandatory field,
        ' and then the form keeps saving new records.
        If colControls.Salvare(strConnect, lngIdUser, mySettings) Then
            ' After a successful save IdDet holds the record's Id; fixing @Id to it makes later
            ' saves write to the same record, keeping changed values as history, instead of
            ' creating a new record each time.
            mySettings.strSave_GET_Id = " Set @Id = " & colControls.IdDet
            Text = "Exemplu - inregistrarea " & colControls.IdDet
        End If
    End Sub
End Class
