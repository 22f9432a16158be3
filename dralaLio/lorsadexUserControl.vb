' Enforces and registers user rights for a user control at run time. On load, when
' VerificaDrepturi is set, AplicaDrepturi first calls InitDrepturi. When InitDrepturiAuto is set,
' InitDrepturi makes sure admOperatii holds a row for the parent form and a row for this control.
' AplicaDrepturi then loads the rights stored under the control's full name and enables or
' disables each nested button by whether its name is among them. The form row's IdOperatie becomes
' the parent of the control row, so the two lookups run in that order on one open connection.
Imports System.Data.SqlClient


Public Class lorsadexUserControl

    Dim mvarAppName, mvarOperatie As String


 
    ''' <summary>
    ''' Keys are the names of buttons the user may use. Only the presence of a key is read here; the
    ''' Integer values are not. The field stays Nothing until AplicaDrepturi assigns it.
    ''' </summary>
    Private dicDrepturi As Dictionary(Of String, Integer)

    Private Sub lorsadexUserControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Skipped in the designer, so hosting the control there runs no rights lookup and no
        ' database query.
        If Not Me.DesignMode Then
            AplicaDrepturi()
        End If
    End Sub

    ''' <summary>
    ''' Text stored as Descriere when InitDrepturi inserts this control's admOperatii row; an unset
    ''' value is stored as an empty string.
    ''' </summary>
    <System.ComponentModel.Description("Denumirea controlului in aplicatia Useri/Drepturi"), System.ComponentModel.Category("Drepturi")> _
    Public Property Operatie() As String
        Get
            Return mvarOperatie
        End Get
        Set(ByVal Value As String)
            mvarOperatie = Value
        End Set
    End Property

    <System.ComponentModel.Description("Denumirea aplicatiei principale"), System.ComponentModel.Category("Drepturi")> _
    Public Property AppName() As String
        Get
            Return mvarAppName
        End Get
        Set(ByVal Value As String)
            mvarAppName = Value
        End Set
    End Property

    Private Sub AplicaDrepturi()
        Dim strControlName As String = ""

        If VerificaDrepturi Then

            ' Runs before the rights are read, so with InitDrepturiAuto on, a control seen for the
            ' first time is registered before LoadDrepturi looks it up.
            InitDrepturi()

            Dim frmContainer As Object = Me.ParentForm
            If TypeOf (frmContainer) Is lorsadexForm Then
                strControlName = frmContainer.AppName & "." & frmContainer.name
            End If

            ' Must stay in the same form as the name built in InitDrepturi, e.g.
            ' "Stoc.frmArticole.ucFiltre", or rights will not match the registered operation.
            ' Without a lorsadexForm parent the name starts with a dot.
            strControlName = strControlName & "." & Me.Name

            Try
                dicDrepturi = LoadDrepturi(strControlName, "b")
            Catch
                ' Rights that can't be loaded count as none.
                dicDrepturi = New Dictionary(Of String, Integer)
            End Try


            ' Covers the whole child tree; with an empty dictionary every button ends up disabled.
            AplicaDrepturi_Controls(Me.Controls)

        End If

    End Sub

    ''' <summary>
    ''' Walks depth first, handling a control's children before the control itself. Each Button's
    ''' Enabled is set to whether its Name is a key of dicDrepturi; other control types are left
    ''' unchanged.
    ''' </summary>
    Private Sub AplicaDrepturi_Controls(ByVal xCtrls As Control.ControlCollection)

        Dim btnControl As Button
        For Each applControl As Object In xCtrls
            If applControl.HasChildren Then
                AplicaDrepturi_Controls(applControl.Controls)
            End If

            If TypeOf (applControl) Is Button Then
                btnControl = DirectCast(applControl, Button)
                If dicDrepturi.ContainsKey(btnControl.Name) Then
                    btnControl.Enabled = True
                Else
                    btnControl.Enabled = False
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Each SQL batch inserts a row only if none matches, and returns the row's IdOperatie either
    ''' way, so a second call finds the existing row instead of inserting again. Does nothing unless
    ''' InitDrepturiAuto is set.
    ''' </summary>
    Public Sub InitDrepturi()
        Dim strSQL, strControlName As String
        Dim myId As Long
        Dim myIdOp As Long

        strSQL = ""
        strControlName = ""
        myId = 0

        If InitDrepturiAuto Then
            Dim conn As New SqlConnection
            conn.ConnectionString = strConnect
            conn.Open()

            Dim frmContainer As Object = Me.ParentForm
            ' Without a lorsadexForm parent no form row is looked up, myId stays 0, and the
            ' control row below is inserted with IdParinte 0.
            If TypeOf (frmContainer) Is lorsadexForm Then
                strControlName = frmContainer.AppName & "." & frmContainer.name
                Try
                    ' The new id is the table-wide maximum IdOperatie plus one, not a
                    ' per-application count: with a largest id of 41 the form gets 42, and an
                    ' empty table gives isnull(NULL,0)+1 = 1. The form row hangs under the
                    ' application id from Get_IdAplicatie. A non-empty DBName prefixes the table
                    ' and the function with that database.
                    strSQL = " If not Exists (Select * From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'f' And ControlName = @ControlName" &
                           " And " & IIf(DBName = "", "", DBName) & ".dbo.adm_GetIdAplicatie (IdOperatie) = " & Get_IdAplicatie() & ")" &
                           " begin " &
                           "   Declare @IdOperatie int " &
                           "   Select @IdOperatie = max(IdOperatie) From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock)" &
                           "   Insert into " & IIf(DBName = "", "", DBName & "..") & "admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip)" &
                           "   Values (isnull(@IdOperatie,0) + 1, @Descriere, @ControlName, " & Get_IdAplicatie() & ", 'f')" &
                           "   Select isnull(@IdOperatie,0) + 1 as IdOperatie" &
                           " end " &
                           " else" &
                           " Select IdOperatie From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'f' And ControlName = @ControlName" &
                           " And " & IIf(DBName = "", "", DBName) & ".dbo.adm_GetIdAplicatie (IdOperatie) = " & Get_IdAplicatie()


                    Dim cmd As SqlClient.SqlCommand


                    cmd = New SqlCommand(strSQL)
                    cmd.Connection = conn
                    cmd.Parameters.AddWithValue("@ControlName", strControlName)
                    ' The form's caption becomes the Descriere of a newly inserted form row.
                    cmd.Parameters.AddWithValue("@Descriere", If(CStr(frmContainer.text), ""))


                    Dim reader As SqlClient.SqlDataReader
                    reader = cmd.ExecuteReader
                    ' Either branch returns IdOperatie rows; if several match, the last one read
                    ' wins, and a NULL becomes 0.
                    While reader.Read
                        myId = IIf(IsDBNull(reader.Item("IdOperatie")), 0, reader.Item("IdOperatie"))
                    End While
                    reader.Close()
                Catch
                End Try
            End If

            strControlName = strControlName & "." & Me.Name

            'without check drepturi but auto drepturi (for developers)

            Try
                ' Same insert-if-missing as for the form, but a new row gets IdParinte = myId,
                ' placing the control under its form's operation. Its Descriere comes from
                ' Operatie.
                strSQL =
                " If not Exists (Select * From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'f' And ControlName = @ControlName" &
                " And " & IIf(DBName = "", "", DBName) & ".dbo.adm_GetIdAplicatie (IdOperatie) = " & Get_IdAplicatie() & " )" &
                " begin " &
                "   Declare @IdOperatie int " &
                "   Select @IdOperatie = max(IdOperatie) From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock)" &
                "   Insert into " & IIf(DBName = "", "", DBName & "..") & "admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip)" &
                "   Values (isnull(@IdOperatie,0) + 1, @Descriere, @ControlName, " & myId & ", 'f')" &
                "   Select isnull(@IdOperatie,0) + 1 as IdOperatie" &
                " end " &
                " else" &
                " Select IdOperatie From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'f' And ControlName = @ControlName" &
                " And " & IIf(DBName = "", "", DBName) & ".dbo.adm_GetIdAplicatie (IdOperatie) = " & Get_IdAplicatie() & ""

                Dim cmd As SqlClient.SqlCommand
                cmd = New SqlCommand(strSQL)
                cmd.Connection = conn
                cmd.Parameters.AddWithValue("@ControlName", strControlName)
                cmd.Parameters.AddWithValue("@Descriere", If(mvarOperatie, ""))

                Dim reader As SqlClient.SqlDataReader
                reader = cmd.ExecuteReader
                While reader.Read
                    myIdOp = IIf(IsDBNull(reader.Item("IdOperatie")), 0, reader.Item("IdOperatie"))
                End While
                reader.Close()
            Catch
            End Try

            ' Children are handed on only when the control's own id was obtained; an error caught
            ' above leaves myIdOp at 0 and skips this step.
            If myIdOp <> 0 Then
                InitDrepturi_Container(Me.Controls, myIdOp, strControlName)
            End If

            conn.Close()
        End If

    End Sub

End Class
