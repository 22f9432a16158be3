''' <summary>
''' The session values that clsMain exposes, and the rights helpers of lorsadexForm and
''' lorsadexUserControl.
''' </summary>
Module modMain
    ''' <summary>
    ''' These fields are session state shared by every routine below. strConnect must be set before
    ''' any of them runs, and IdUtilizator before LoadDrepturi.
    ''' </summary>
    Public strConnect As String = ""
    ''' <summary>
    ''' When empty, table names go into the SQL unqualified. Otherwise they are written as
    ''' DBName..table, in that database's default schema.
    ''' </summary>
    Public DBName As String = ""
    Public App_MDI_ControlName As String = ""
    Public IdUtilizator As Long
    Public IdLocatie As Long
    Public VerificaDrepturi As Boolean
    Public InitDrepturiAuto As Boolean
    ''' <summary>
    ''' Zero means "not looked up yet" or "no row found". In the second case, every call to
    ''' Get_IdAplicatie runs the query again.
    ''' </summary>
    Public mvarIdAplicatie As Long

    ''' <summary>
    ''' The application's operation id, looked up by App_MDI_ControlName when not yet known.
    ''' </summary>
    Public Function Get_IdAplicatie() As Long
        If mvarIdAplicatie = 0 Then
            Dim conn As New SqlConnection(strConnect)
            conn.Open()
            Dim cmd As New SqlCommand(" Select IdOperatie From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'a' And ControlName = @ControlName", conn)
            cmd.Parameters.AddWithValue("@ControlName", If(App_MDI_ControlName, ""))
            Dim rdr As SqlDataReader = cmd.ExecuteReader()
            ' If several rows match, the last one read wins. A NULL IdOperatie leaves 0, so the
            ' lookup is repeated on the next call.
            While rdr.Read()
                mvarIdAplicatie = IIf(IsDBNull(rdr("IdOperatie")), 0, rdr("IdOperatie"))
            End While
            rdr.Close()
            conn.Close()
        End If
        Return mvarIdAplicatie
    End Function

    ''' <summary>
    ''' The operations of kind strTip under the operation strControlName that the user IdUtilizator
    ''' holds rights to, keyed by control name.
    ''' </summary>
    Public Function LoadDrepturi(ByVal strControlName As String, ByVal strTip As String) As Dictionary(Of String, Integer)
        Dim dicDrepturi As New Dictionary(Of String, Integer)
        Dim conn As New SqlConnection(strConnect)
        conn.Open()
        ' o is the child operation, p is its parent (matched by ControlName), and d holds the
        ' user's rights. Only children of the requested kind that the user has a right to are
        ' returned.
        Dim cmd As New SqlCommand(" Select o.ControlName, o.IdOperatie From " & IIf(DBName = "", "", DBName & "..") & "admOperatii o (nolock)" &
                                  " Inner Join " & IIf(DBName = "", "", DBName & "..") & "admOperatii p (nolock) on o.IdParinte = p.IdOperatie" &
                                  " Inner Join " & IIf(DBName = "", "", DBName & "..") & "adm_Drepturi d (nolock) on d.IdOperatie = o.IdOperatie" &
                                  " Where p.ControlName = @ControlName And o.Tip = @Tip And d.IdUser = @IdUser", conn)
        cmd.Parameters.AddWithValue("@ControlName", If(strControlName, ""))
        cmd.Parameters.AddWithValue("@Tip", strTip)
        cmd.Parameters.AddWithValue("@IdUser", IdUtilizator)
        Dim rdr As SqlDataReader = cmd.ExecuteReader()
        While rdr.Read()
            ' If two rows share a ControlName, the later one overwrites the earlier. When the user
            ' has no rights, the dictionary comes back empty, not Nothing.
            dicDrepturi(rdr("ControlName")) = rdr("IdOperatie")
        End While
        rdr.Close()
        conn.Close()
        Return dicDrepturi
    End Function

    ''' <summary>
    ''' Registers the buttons of a container, at any depth, as operations of kind 'b' under
    ''' IdOperatieParinte, once. The buttons of a lorsadexUserControl are left to that control.
    ''' </summary>
    Public Sub InitDrepturi_Container(ByVal xCtrls As Control.ControlCollection, ByVal IdOperatieParinte As Long, ByVal strControlName As String)
        ' Each recursive call opens its own connection. Controls nested n levels deep therefore
        ' hold n connections open at once.
        Dim conn As New SqlConnection(strConnect)
        conn.Open()
        For Each cc As Control In xCtrls
            If cc.HasChildren And Not (TypeOf cc Is lorsadexUserControl) Then
                ' Children are registered before their container's own check. Controls of any type
                ' with children are walked, not only panels.
                InitDrepturi_Container(cc.Controls, IdOperatieParinte, strControlName)
            End If
            If TypeOf cc Is Button Then
                Try
                    ' The existence check, keyed on name and parent, lets this run again without
                    ' adding duplicates. A new id is the table's maximum plus one, or 1 when the
                    ' table is empty, because isnull turns the NULL max into 0.
                    Dim cmd As New SqlCommand(" If not Exists (Select * From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'b' And ControlName = @ControlName And IdParinte = @IdParinte)" &
                                              " begin " &
                                              "   Declare @IdOperatie int " &
                                              "   Select @IdOperatie = max(IdOperatie) From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock)" &
                                              "   Insert into " & IIf(DBName = "", "", DBName & "..") & "admOperatii (IdOperatie, Descriere, ControlName, IdParinte, Tip)" &
                                              "   Values (isnull(@IdOperatie,0) + 1, @Descriere, @ControlName, @IdParinte, 'b')" &
                                              " end ", conn)
                    cmd.Parameters.AddWithValue("@ControlName", cc.Name)
                    cmd.Parameters.AddWithValue("@Descriere", If(cc.Text, ""))
                    cmd.Parameters.AddWithValue("@IdParinte", IdOperatieParinte)
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' As in InitDrepturi, registration errors are only shown.
                    MsgBox(strControlName & ": " & ex.Message, MsgBoxStyle.Exclamation, "Drepturi")
                End Try
            End If
        Next
        conn.Close()
    End Sub
End Module
