' Login dialog that takes a server, database, user name and password, and runs the connection
' attempt on a separate thread through a clsLoginThread object. Clicking connect disables the
' inputs, builds the worker from the current field values and starts its ThreadProc. The worker's
' Thread_Finalizat event then either re-enables the inputs or copies the worker's connection
' values into this form's properties and hides the form. Cancel sets the worker's Renunta flag and
' aborts a running thread. Server, database and user name are saved under the Modul settings key
' on close and reloaded on load, so Modul should be set before the form is shown.
Imports System.IO
Imports System.Threading
Imports System.Reflection

Public Class lorsadexLogin
    Dim varIdUser As Integer
    Dim varServer As String
    Dim varBazadeDate As String
    Dim varUser As String
    Dim varParola As String

    Dim varInfoModul As String
    Dim varModul As String
    Dim bRenunta As Boolean
    Dim bConectat As Boolean

    ''' <summary>
    ''' WithEvents lets Thread_Finalizat be handled below; a new instance replaces this one on every
    ''' connect click.
    ''' </summary>
    Private WithEvents mLoginThread As clsLoginThread
    ''' <summary>
    ''' Thread running mLoginThread.ThreadProc; close and cancel check it for the Running state
    ''' before aborting.
    ''' </summary>
    Dim t As System.Threading.Thread

    Private Event Conectat()

    Public strAutentificareURL As String

    Public Delegate Sub SetGroupEnable(ByVal bEnable As Boolean)

    Property IdUser() As Integer
        Get
            Return varIdUser
        End Get
        Set(ByVal Value As Integer)
            varIdUser = Value
        End Set
    End Property

    Property Server() As String
        Get
            Return varServer
        End Get
        Set(ByVal Value As String)
            varServer = Value
        End Set
    End Property

    Property BazadeDate() As String
        Get
            Return varBazadeDate
        End Get
        Set(ByVal Value As String)
            varBazadeDate = Value
        End Set
    End Property

    Property User() As String
        Get
            Return varUser
        End Get
        Set(ByVal Value As String)
            varUser = Value
        End Set
    End Property

    Property Parola() As String
        Get
            Return varParola
        End Get
        Set(ByVal Value As String)
            varParola = Value
        End Set
    End Property

    Property InfoModul() As String
        Get
            Return varInfoModul
        End Get
        Set(ByVal Value As String)
            varInfoModul = Value
            ' Setting InfoModul also shows the text in Label3, so the form updates at once.
            Label3.Text = varInfoModul
        End Set
    End Property

    Property Modul() As String
        Get
            Return varModul
        End Get
        Set(ByVal Value As String)
            varModul = Value
        End Set
    End Property

    Private Sub lorsadexLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On Error Resume Next lets the close go on even if saving a setting or aborting the
        ' thread raises an error.
        On Error Resume Next

        ' Values go under the Modul application key, section Conectare; the password is not among
        ' the stored values.
        Call SaveSetting(Modul, "Conectare", "Nume server", cboServer.Text)
        Call SaveSetting(Modul, "Conectare", "Baza de date", cboBazadeDate.Text)
        Call SaveSetting(Modul, "Conectare", "Utilizator", txtUtilizator.Text)

        ' Only a thread still in the Running state is aborted and released; a finished thread, or
        ' none, is left as it is.
        If t IsNot Nothing Then
            If t.ThreadState = Threading.ThreadState.Running Then
                t.Abort()
                t = Nothing
            End If
        End If
    End Sub

    Private Sub lorsadexLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next

        ' Each combo gets the single saved value, an empty string when nothing was stored, so
        ' after the Add the count is at least one and the first item is selected.
        cboServer.Items.Add(GetSetting(Modul, "Conectare", "Nume server", ""))
        If cboServer.Items.Count > 0 Then cboServer.SelectedItem = cboServer.Items(0)
        cboBazadeDate.Items.Add(GetSetting(Modul, "Conectare", "Baza de date", ""))
        If cboBazadeDate.Items.Count > 0 Then cboBazadeDate.SelectedItem = cboBazadeDate.Items(0)

        txtUtilizator.Text = GetSetting(Modul, "Conectare", "Utilizator", "")

        ' Focus goes to the password box, the only field that is not restored.
        txtParola.Select()
    End Sub

    Private Sub butConectare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butConectare.Click
        ' The worker gets the field texts as they stand at the click, so later edits do not change
        ' this attempt.
        mLoginThread = New clsLoginThread(cboServer.Text, cboBazadeDate.Text, txtUtilizator.Text, txtParola.Text)
        ' The inputs stay disabled until Thread_Finalizat reports no connection or cancel
        ' re-enables them.
        GroupBox1.Enabled = False
        butConectare.Enabled = False
        t = New System.Threading.Thread(AddressOf mLoginThread.ThreadProc)
        t.Start()
    End Sub

    Private Sub butInchidere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butInchidere.Click
        Me.Close()
    End Sub

    Private Sub cbutRenunta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbutRenunta.Click
        Try
            ' The flags are set before the thread is aborted, so a worker that checks Renunta can
            ' stop on its own.
            bRenunta = True
            If Not mLoginThread Is Nothing Then mLoginThread.Renunta = True
            GroupBox1.Enabled = True
            butConectare.Enabled = True

            If t IsNot Nothing Then
                If t.ThreadState = Threading.ThreadState.Running Then
                    t.Abort()
                    t = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This can run off the UI thread, so each control change goes through Invoke when
    ''' InvokeRequired is true; Renunta is cleared first so the next attempt does not start already
    ''' cancelled.
    ''' </summary>
    Private Sub mLoginThread_Thread_Finalizat() Handles mLoginThread.Thread_Finalizat
        Try
            mLoginThread.Renunta = False
            If Not mLoginThread.Conectat Then
                If Me.InvokeRequired = True Then
                    Me.Invoke(Sub() GroupBox1.Enabled = True)
                    Me.Invoke(Sub() butConectare.Enabled = True)
                    Me.Invoke(Sub() txtParola.Select())
                Else
                    GroupBox1.Enabled = True
                    butConectare.Enabled = True
                    txtParola.Select()
                End If
            Else

                ' On success the worker's values become this form's public properties. The form is
                ' hidden rather than closed, so the caller can still read them.
                Me.Server = mLoginThread.Server
                Me.BazadeDate = mLoginThread.BazadeDate
                Me.User = mLoginThread.Utilizator
                Me.Parola = mLoginThread.Parola
                Me.IdUser = mLoginThread.IdUser
                If Me.InvokeRequired = True Then
                    Me.Invoke(Sub() Me.Hide())
                Else
                    Me.Hide()
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub lorsadexLogin_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Me.Visible = False Then
                If Not mLoginThread Is Nothing Then
                    Dim res As Boolean = mLoginThread.Conectat
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://www.vendor.example")
    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtParola_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtParola.TextChanged

    End Sub

    ''' <summary>
    ''' Works out the program path from the first command-line argument combined with the current
    ''' directory, and the folder of the executing assembly's first module.
    ''' </summary>
    Public Shared Sub GetAppConfiguration()
        Dim MyAppPathName As String = Environment.GetCommandLineArgs.GetValue(0)
        Dim MyFullAppPathName As String = _
            IO.Path.Combine(Environment.CurrentDirectory, MyAppPathName)
        Dim strModulePath As String
        Dim strModulePathName As String
        strModulePathName = Assembly.GetExecutingAssembly().GetModules()(0).FullyQualifiedName
        strModulePath = IO.Path.GetDirectoryName(strModulePathName)
    End Sub
End Class
