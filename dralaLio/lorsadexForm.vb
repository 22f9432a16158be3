' A base form that, when loaded at run time, registers itself and its controls in the admOperatii
' rights table. It then enables only the buttons the current user has rights to. Load calls
' AplicaDrepturi, which runs InitDrepturi first so the form's row exists before LoadDrepturi reads
' the rights keyed by AppName and the form name. InitDrepturi finds the parent operation, inserts
' or fetches the form's own operation id, and passes that id to InitDrepturi_Container for the
' child controls. The VerificaDrepturi and InitDrepturiAuto flags gate these steps.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.ComponentModel.Design

Public Class lorsadexForm
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Holds the names of the buttons the user has rights for; only the keys are read here, never
    ''' the values.
    ''' </summary>
    Private dicDrepturi As Dictionary(Of String, Integer)

#Region "Proprietati pentru Drepturi"
    ''' <summary>
    ''' DesignMode is checked so the designer never opens a database connection or disables buttons.
    ''' </summary>
    Protected Friend Sub lorsadexForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then AplicaDrepturi()
    End Sub
    ''' <summary>
    ''' When True, the form's operation is attached under the form operation whose ControlName
    ''' equals AppName, instead of directly under the application.
    ''' </summary>
    Private mvarChild As Boolean
    <Description("Apare ca subforma a unei forme principale in aplicatia Useri/Drepturi")> _
    <Category("Drepturi")> _
    Public Property Child() As Boolean
        Get
            Return mvarChild
        End Get
        Set(ByVal value As Boolean)
            mvarChild = value
        End Set
    End Property

    Private mvarAppName As String
    <Description("Denumirea aplicatiei principale")> _
    <Category("Drepturi")> _
    Public Property AppName() As String
        Get
            Return mvarAppName
        End Get
        Set(ByVal value As String)
            mvarAppName = value
        End Set
    End Property

#End Region
    Public Sub AplicaDrepturi()
        If VerificaDrepturi Then

            InitDrepturi()

            Try
                ' The key joins AppName and the form's Name, so "Vanzari" and "frmFacturi" give
                ' "Vanzari.frmFacturi", which matches the ControlName that InitDrepturi writes.
                dicDrepturi = LoadDrepturi(mvarAppName & "." & Me.Name, "b")
            Catch
                ' Rights that can't be loaded count as none.
                dicDrepturi = New Dictionary(Of String, Integer)
            End Try

            AplicaDrepturi_Controls(Me.Controls)

        End If
    End Sub
    ''' <summary>
    ''' Walks the controls recursively; each Button reached is enabled exactly when its Name is a
    ''' key in dicDrepturi, so this must run after dicDrepturi is set.
    ''' </summary>
    Private Sub AplicaDrepturi_Controls(xCtrls As Control.ControlCollection)

        Dim btnControl As Button

        For Each cc In xCtrls
            ' Controls inside a lorsadexUserControl are not visited, so their buttons keep their
            ' own state.
            If cc.HasChildren And Not (TypeOf cc Is lorsadexUserControl) Then
                AplicaDrepturi_Controls(cc.Controls)
            End If
            If TypeOf (cc) Is Button Then
                btnControl = cc
                If dicDrepturi.ContainsKey(btnControl.Name) Then
                    btnControl.Enabled = True
                Else
                    btnControl.Enabled = False
                End If
            End If

        Next

    End Sub
    ''' <summary>
    ''' Makes sure the form has an operation row; its id then flows to InitDrepturi_Container, and
    ''' for an MDI container it also becomes mvarIdAplicatie.
    ''' </summary>
    Public Sub InitDrepturi()
        Dim strSQL As String = ""
        Dim strControlName As String = ""
        Dim lngIdOperatieParinte As Long = 0
        Dim strTip As String = ""
        Dim lngIdAplicatie As Long = 0
        Dim lngIdOperatie As Long

        If InitDrepturiAuto Then
            lngIdAplicatie = Get_IdAplicatie()

            Dim conn As New SqlClient.SqlConnection
            conn.ConnectionString = strConnect
            conn.Open()

            ' If several rows match, the last one read wins as the parent; any failure is
            ' swallowed and leaves the parent at 0.
            If lngIdAplicatie > 0 AndAlso mvarChild Then
                strControlName = mvarAppName

                Try
                    strSQL = " Select IdOperatie From " _
                             & IIf(DBName = "", "", DBName & "..") _
                             & "admOperatii (nolock) Where Tip = 'f' And ControlName = @ControlName And " _
                             & IIf(DBName = "", "", DBName) _
                             & ".dbo.adm_GetIdAplicatie (IdOperatie) = " & lngIdAplicatie

                    Dim cmd As New SqlCommand(strSQL)
                    cmd.Connection = conn
                    cmd.Parameters.AddWithValue("@ControlName", If(strControlName, ""))
                    Dim rdr As SqlDataReader = cmd.ExecuteReader()

                    While rdr.Read()
                        lngIdOperatieParinte = IIf(IsDBNull(rdr("IdOperatie")), 0, rdr("IdOperatie"))
                    End While
                    rdr.Close()
                Catch
                End Try
            End If
            ' Uses the same key format that AplicaDrepturi passes to LoadDrepturi.
            strControlName = mvarAppName & "." & Me.Name
            Try

                ' An MDI container is stored as the application itself (type "a"), and any other
                ' form as type "f".
                If Me.IsMdiContainer Then
                    strTip = "a"
                Else
                    strTip = "f"
                End If

                ' When no parent form was found, the form hangs directly under the application.
                If lngIdOperatieParinte = 0 Then lngIdOperatieParinte = lngIdAplicatie

                ' And binds tighter than Or, so this skips only when the parent id is 0 and the
                ' form is not an MDI container; an application row may be created with parent 0.
                If lngIdOperatieParinte = 0 And strTip = "a" Or lngIdOperatieParinte > 0 Then
                    ' Inserts a row only if none exists for this type, name and application,
                    ' giving it the current maximum IdOperatie plus one (a maximum of 41 gives 42,
                    ' an empty table gives 1); either branch returns the id as a single row.
                    strSQL = _
                    " If not Exists (Select * From " _
                    & IIf(DBName = "", "", DBName & "..") _
                    & "admOperatii (nolock) Where Tip = '" & strTip & "' And ControlName = @ControlName And " _
                    & IIf(DBName = "", "", DBName) _
                    & ".dbo.adm_GetIdAplicatie (IdOperatie) = " _
                    & lngIdAplicatie & ")" _
                    & " begin " _
                    & "   Declare @IdOperatie int " _
                    & "   Select @IdOperatie = max(IdOperatie) From " _
                    & IIf(DBName = "", "", DBName & "..") _
                    & "admOperatii (nolock)" _
                    & "   Insert into " _
                    & IIf(DBName = "", "", DBName & "..") _
                    & "admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip)" _
                    & "   Values (isnull(@IdOperatie,0) + 1, @Descriere, @ControlName, " & lngIdOperatieParinte & ", '" & strTip & "')" _
                    & "   Select isnull(@IdOperatie,0) + 1 as IdOperatie" _
                    & " end " _
                    & " else" _
                    & " Select IdOperatie From " _
                    & IIf(DBName = "", "", DBName & "..") _
                    & "admOperatii (nolock) Where Tip = '" & strTip & "' And ControlName = @ControlName And " _
                    & IIf(DBName = "", "", DBName) _
                    & ".dbo.adm_GetIdAplicatie (IdOperatie) = " _
                    & lngIdAplicatie

                    Dim cmd As New SqlCommand(strSQL)
                    cmd.Connection = conn
                    cmd.Parameters.AddWithValue("@ControlName", If(strControlName, ""))
                    cmd.Parameters.AddWithValue("@Descriere", If(Me.Text, ""))
                    Dim rdr As SqlDataReader = cmd.ExecuteReader()

                    While rdr.Read()
                        lngIdOperatie = IIf(IsDBNull(rdr("IdOperatie")), 0, rdr("IdOperatie"))

                        ' For the application row, the id that was read is kept as the application
                        ' id.
                        If strTip = "a" Then mvarIdAplicatie = lngIdOperatie
                    End While
                    rdr.Close()
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Drepturi")
            End Try

            ' Child controls are registered only when an id was obtained; an error above leaves it
            ' at 0 and skips this step.
            If lngIdOperatie <> 0 Then _
                 InitDrepturi_Container(Me.Controls, lngIdOperatie, strControlName)

            conn.Close()
        End If
    End Sub
End Class
