' Groups unrelated helpers: two SQL Server loaders that run a query on a given connection string,
' lookups of this machine's MAC and IPv4 address, a test of whether a Windows Forms control can
' hold child controls, and the spelling of a number in Romanian words. For the words,
' ConvertNumberinText cuts the digit string into three-digit groups from the right. It passes each
' group with its index to Number_to_Text_3, which adds the thousand, million or billion word and
' calls Number_to_Text for hundreds, tens and units. The members keep no shared state, and the
' network and control helpers show failures in a message box and return a default value.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Net.Sockets
Imports System.Net

Public Class clsUtil
    ''' <summary>
    ''' Values start at 1, so a variable of this type left at its default of 0 matches no named
    ''' member.
    ''' </summary>
    Enum PropertyType
        Numeric = 1
        mBoolean = 2
        Text = 3
        Data = 4
        Check = 5
    End Enum
    ''' <summary>
    ''' Also numbered from 1, so 0 is not a named member here either.
    ''' </summary>
    Enum TipValoare
        Numeric = 1
        Combo = 2
        Text = 3
        Data = 4
        Check = 5
        Lista = 6
    End Enum
    ''' <summary>
    ''' Runs the query and hands back an open reader that closes its connection when it is closed.
    ''' Returns Nothing only on SqlException; any other exception reaches the caller.
    ''' </summary>
    Public Function FILL_DataReader(ByVal sSQLConexiune As String, ByVal strString As String) As SqlClient.SqlDataReader
        Dim SCN As SqlClient.SqlConnection
        Dim SCD As New SqlClient.SqlCommand(strString)
        Try
            SCN = New SqlClient.SqlConnection(sSQLConexiune)
            SCN.Open()
            ' The command gets its connection only after the open succeeds, so ExecuteReader
            ' always runs on an open connection.
            SCD.Connection = SCN
            ' The connection is left open because the returned reader still reads over it; closing the
            ' reader closes it.
            Dim SDR As SqlClient.SqlDataReader = SCD.ExecuteReader(CommandBehavior.CloseConnection)
            FILL_DataReader = SDR
            ' Only the command is released here; the caller owns the returned reader and must
            ' close it to let the connection go.
            SCD.Dispose()
            SCD = Nothing
        Catch ex As SqlClient.SqlException
            FILL_DataReader = Nothing
            SCN.Close()
        End Try

    End Function
    ''' <summary>
    ''' Loads the whole result into one table named "Table". Returns Nothing on SqlException, and
    ''' the connection is then closed.
    ''' </summary>
    Public Function FILL_DataSet(ByVal sSQLConexiune As String, ByVal strString As String) As DataSet
        Dim SCN As SqlClient.SqlConnection
        Dim SCA As SqlClient.SqlDataAdapter
        Dim SDS As DataSet

        Try
            SCN = New SqlClient.SqlConnection(sSQLConexiune)
            SCN.Open()
            SCA = New SqlClient.SqlDataAdapter(strString, SCN)
            SDS = New DataSet
            ' Fill leaves open a connection that was already open when it was called, so the
            ' explicit Close and Dispose below are what release it on success.
            SCA.Fill(SDS, "Table")
            FILL_DataSet = SDS
            SCA.Dispose()
            SCA = Nothing
            SCN.Close()
            SCN.Dispose()
            SCN = Nothing
        Catch ex As SqlClient.SqlException
            FILL_DataSet = Nothing
            SCN.Close()
        End Try
    End Function
    Public Function ExecuteSqlTransaction(ByVal strConectare As String, ByVal strEXEC As String) As Long

        ' Forwards both strings with True as the third argument and returns the Long result
        ' unchanged.
        ExecuteSqlTransaction = glExecuteSqlTransaction(strConectare, strEXEC, True)

    End Function

    ''' <summary>
    ''' Returns the functional Mac Adress from the computer
    ''' </summary>
    ''' <returns>MAC Adress</returns>
    ''' <remarks></remarks>
    Public Function GET_MAC_ADRESS() As String
        Dim strMacAddr As String = ""
        Try
            Dim myNetworkInterface As System.Net.NetworkInformation.NetworkInterface = Nothing
            Dim strMACIn As String = ""
            Dim ni() As System.Net.NetworkInformation.NetworkInterface = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

            ' Takes the first interface, in the order the system lists them, that has a non-empty
            ' physical address and is up; later matches are ignored.
            For i As Integer = 0 To ni.Length - 1
                myNetworkInterface = ni(i)
                ' PhysicalAddress.ToString gives the bytes as hex digits with no separators, so
                ' the result has no dashes or colons.
                strMACIn = myNetworkInterface.GetPhysicalAddress.ToString
                If strMACIn <> "" And myNetworkInterface.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                    strMacAddr = strMACIn
                    Exit For
                End If
            Next
            myNetworkInterface = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return strMacAddr
    End Function

    ''' <summary>
    ''' Returns the functional IP Adress from the computer
    ''' </summary>
    ''' <returns>IP Adress</returns>
    ''' <remarks></remarks>
    Public Function GET_IP_ADRESS() As String
        Dim strIPAddr As String = ""
        Dim IPHost As IPHostEntry
        Dim strHostname As String
        Dim ipaddress As IPAddress
        Try
            strHostname = System.Net.Dns.GetHostName()
            IPHost = System.Net.Dns.GetHostEntry(strHostname)

            ' The loop does not exit on a match, so with several IPv4 addresses the last one in
            ' AddressList wins; IPv6 entries are skipped, and "" is returned if there is no IPv4
            ' address or the lookup fails.
            For Each ipaddress In IPHost.AddressList
                If ipaddress.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    strIPAddr = ipaddress.ToString
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return strIPAddr
    End Function
    ''' <summary>
    ''' Returns true or false if the control can be placed in another control
    ''' </summary>
    ''' <param name="ctlControl">Control which will be checked</param>
    ''' <returns>true - if the control can be added in another control
    ''' <br/>false - if it's a regular control</returns>
    ''' <remarks></remarks>
    Public Function IsContainerControl(ByVal ctlControl As Control) As Boolean
        ' Common container types are accepted at once, before any reflection is done.
        If TypeOf ctlControl Is Form Or TypeOf ctlControl Is Panel Or TypeOf ctlControl Is GroupBox Or TypeOf ctlControl Is UserControl Then
            Return True
        End If
        ' Matched by the simple type name only, so any class called ExpandablePanel counts,
        ' whatever its namespace.
        If ctlControl.GetType.Name = "ExpandablePanel" Then
            Return True
        End If
        Dim mResult As Boolean = False
        Dim desAttrib As DesignerAttribute = Nothing
        Dim desDesignerType As Type = Nothing
        Try
            Dim controlType As Type = ctlControl.GetType()
            ' With inherit set to False, only designer attributes declared on the control's own
            ' class are read, not those on its base classes.
            For Each attrib As Attribute In controlType.GetCustomAttributes(GetType(DesignerAttribute), False)
                If TypeOf attrib Is DesignerAttribute Then
                    desAttrib = CType(attrib, DesignerAttribute)
                    ' Type.GetType returns Nothing when the designer type cannot be resolved, and
                    ' IsAssignableFrom(Nothing) is False, so such a control is not counted as a
                    ' container.
                    desDesignerType = Type.GetType(desAttrib.DesignerTypeName)
                    If GetType(ParentControlDesigner).IsAssignableFrom(desDesignerType) Then
                        mResult = True
                        Exit For
                    End If
                End If
            Next
            ' If an exception is shown instead, this line is skipped and the function returns its
            ' default, False.
            IsContainerControl = mResult
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spells the whole part of the number as joined Romanian words with no spaces, using up to four
    ''' groups of three digits, after "minus" for a negative number.
    ''' </summary>
    Public Function ConvertNumberinText(ByVal Number As Double) As String
        Dim mNumber As Double = Number
        Dim i As Integer
        Dim mLen As Integer
        Dim mMod As Long
        Dim mSoMan As Integer
        Dim mGroup As Integer
        Dim mString As String
        Dim mPart As String
        Dim sRezultat As String = ""
        ' Str puts a leading space before a positive number, so Trim is needed before the length
        ' is taken. Only the digits of the whole part go into the groups.
        mString = Trim(Str(Fix(Math.Abs(mNumber))))
        mLen = Len(mString)
        mMod = 0
        For i = 0 To mLen Step 3
            ' Gives the 1-based start of the group counted from the right. For "12345" (length 5),
            ' pass i=0 starts at 3 and takes "345"; pass i=3 gives 0, which is clamped to 1 with
            ' length 5-3=2, so it takes "12".
            mMod = CLng(mLen + 1 - (i / 3 + 1) * 3)
            If mMod <= 0 Then
                mMod = 1
                ' When the length is a multiple of 3, the last pass gets length 0 and an empty
                ' part; Number_to_Text_3 returns "" for it because "" is not numeric.
                mSoMan = mLen - i
            Else
                mSoMan = 3
            End If
            mGroup += 1
            mPart = Mid(mString, CInt(mMod), mSoMan)
            ' Groups are prepended, so the highest group ends up first. 12345 becomes
            ' "doisprezecemii" followed by "treisutepatruzecisicinci".
            sRezultat = Number_to_Text_3(mPart, mGroup) & sRezultat
        Next
        ' The sign is added only here; 0 yields "" because every part of "000" is skipped.
        ConvertNumberinText = IIf(Fix(mNumber) < 0, "minus", "") & sRezultat
    End Function

    Function Number_to_Text_3(ByVal mNumber As String, ByVal mGroup As Integer) As String
        On Error Resume Next
        Dim sRezultat As String = ""
        If Not IsNumeric(mNumber) Then
            Number_to_Text_3 = sRezultat
            Exit Function
        End If
        If mGroup = 1 Then sRezultat = Number_to_Text(mNumber, mGroup)
        ' A zero group adds nothing, so 1000000 gives "unmilion" with no "mii". A group value of
        ' exactly 1 takes the singular form, e.g. 1000 gives "omie".
        If mGroup = 2 Then If mNumber <> 0 Then sRezultat = Number_to_Text(mNumber, mGroup) & IIf(mNumber = 1, "mie", "mii")
        If mGroup = 3 Then If mNumber <> 0 Then sRezultat = Number_to_Text(mNumber, mGroup) & IIf(mNumber = 1, "milion", "milioane")
        ' No branch handles group 5 or higher, so digits beyond the twelfth give an empty string.
        If mGroup = 4 Then If mNumber <> 0 Then sRezultat = Number_to_Text(mNumber, mGroup) & IIf(mNumber = 1, "miliard", "miliarde")

        Number_to_Text_3 = sRezultat
    End Function

    Function Number_to_Text(ByVal mNumber As String, ByVal mGroup As Integer) As String
        Dim sRezultat As String = ""
        If Not IsNumeric(mNumber) Then Return sRezultat
        ' Padding to three digits puts the hundreds, tens and units at Mid positions 1, 2 and 3;
        ' "5" becomes "005".
        If Len(Trim(mNumber)) = 1 Then mNumber = "00" & Trim(mNumber)
        If Len(Trim(mNumber)) = 2 Then mNumber = "0" & Trim(mNumber)
        ' A value of 1 skips the digit tables and uses a form fitted to its group, so 1001 ends in
        ' "siunu" after "omie".
        If CLng(mNumber) = 1 Then
            If mGroup = 1 Then sRezultat = "siunu"
            If mGroup = 2 Then sRezultat = "o"
            If mGroup = 3 Then sRezultat = "un"
            If mGroup = 4 Then sRezultat = "un"
        Else
            If CLng(Mid(mNumber, 1, 1)) <> 0 Then
                If CLng(Mid(mNumber, 1, 1)) = 1 Then sRezultat = "unasuta"
                If CLng(Mid(mNumber, 1, 1)) = 2 Then sRezultat = "douasute"
                If CLng(Mid(mNumber, 1, 1)) = 3 Then sRezultat = "treisute"
                If CLng(Mid(mNumber, 1, 1)) = 4 Then sRezultat = "patrusute"
                If CLng(Mid(mNumber, 1, 1)) = 5 Then sRezultat = "cincisute"
                If CLng(Mid(mNumber, 1, 1)) = 6 Then sRezultat = "sasesute"
                If CLng(Mid(mNumber, 1, 1)) = 7 Then sRezultat = "saptesute"
                If CLng(Mid(mNumber, 1, 1)) = 8 Then sRezultat = "optsute"
                If CLng(Mid(mNumber, 1, 1)) = 9 Then sRezultat = "nouasute"
            End If
            '--------------------------------------------------------
            If CLng(Mid(mNumber, 2)) >= 11 And CLng(Mid(mNumber, 2)) < 20 Then
                If CLng(Mid(mNumber, 2)) = 11 Then sRezultat = sRezultat & "unsprezece"
                If CLng(Mid(mNumber, 2)) = 12 Then sRezultat = sRezultat & "doisprezece"
                If CLng(Mid(mNumber, 2)) = 13 Then sRezultat = sRezultat & "treisprezece"
                If CLng(Mid(mNumber, 2)) = 14 Then sRezultat = sRezultat & "paisprezece"
                If CLng(Mid(mNumber, 2)) = 15 Then sRezultat = sRezultat & "cincisprezece"
                If CLng(Mid(mNumber, 2)) = 16 Then sRezultat = sRezultat & "sasesprezece"
                If CLng(Mid(mNumber, 2)) = 17 Then sRezultat = sRezultat & "saptesprezece"
                If CLng(Mid(mNumber, 2)) = 18 Then sRezultat = sRezultat & "optsprezece"
                If CLng(Mid(mNumber, 2)) = 19 Then sRezultat = sRezultat & "nouasprezece"
            Else
                '-------------------------------------------------------
                If CLng(Mid(mNumber, 2, 1)) = 1 Then sRezultat = sRezultat & "zece"
                If CLng(Mid(mNumber, 2, 1)) = 2 Then sRezultat = sRezultat & "douazeci"
                If CLng(Mid(mNumber, 2, 1)) = 3 Then sRezultat = sRezultat & "treizeci"
                If CLng(Mid(mNumber, 2, 1)) = 4 Then sRezultat = sRezultat & "patruzeci"
                If CLng(Mid(mNumber, 2, 1)) = 5 Then sRezultat = sRezultat & "cincizeci"
                If CLng(Mid(mNumber, 2, 1)) = 6 Then sRezultat = sRezultat & "sasezeci"
                If CLng(Mid(mNumber, 2, 1)) = 7 Then sRezultat = sRezultat & "saptezeci"
                If CLng(Mid(mNumber, 2, 1)) = 8 Then sRezultat = sRezultat & "optzeci"
                If CLng(Mid(mNumber, 2, 1)) = 9 Then sRezultat = sRezultat & "nouazeci"

                ' A zero units digit ends the group here, so 20 is "douazeci" with no trailing
                ' joiner.
                If CLng(Mid(mNumber, 3, 1)) = 0 Then GoTo nimic
                '-------------------------------------------------------
                Dim sLegatura As String
                ' The joiner "si" goes in only after a tens word from 20 up, so 21 gives
                ' "douazecisiunu", while 5 gives "cinci" and 105 gives "unasutacinci".
                If CLng(Mid(mNumber, 2, 1)) > 1 Then sLegatura = "si" Else sLegatura = ""
                If CLng(Mid(mNumber, 3, 1)) = 1 Then sRezultat = sRezultat & sLegatura & "unu"
                If CLng(Mid(mNumber, 3, 1)) = 2 Then sRezultat = sRezultat & sLegatura & "doi"
                If CLng(Mid(mNumber, 3, 1)) = 3 Then sRezultat = sRezultat & sLegatura & "trei"
                If CLng(Mid(mNumber, 3, 1)) = 4 Then sRezultat = sRezultat & sLegatura & "patru"
                If CLng(Mid(mNumber, 3, 1)) = 5 Then sRezultat = sRezultat & sLegatura & "cinci"
                If CLng(Mid(mNumber, 3, 1)) = 6 Then sRezultat = sRezultat & sLegatura & "sase"
                If CLng(Mid(mNumber, 3, 1)) = 7 Then sRezultat = sRezultat & sLegatura & "sapte"
                If CLng(Mid(mNumber, 3, 1)) = 8 Then sRezultat = sRezultat & sLegatura & "opt"
                If CLng(Mid(mNumber, 3, 1)) = 9 Then sRezultat = sRezultat & sLegatura & "noua"
                '-------------------------------------------------------

            End If
nimic:
        End If
        '--------------------------------------------------------
        Number_to_Text = sRezultat
    End Function
    Public Function ConvertNumber_To_String(ByVal mNumber As Double, ByVal pos As Integer) As Object
        ' pentru a prelua o singura cifra a unui numar:
        Dim mString As String
        Dim rString As String
        ' Relies on implicit conversion of the Double to text, so the digits counted are those of
        ' that text.
        mString = mNumber
        If pos = Len(mString) Then
            rString = Right(mString, 1)
        Else
            ' A pos of 0 is treated as 1. For 1234, pos 0 gives "1", pos 4 takes the Right branch
            ' and gives "4", and a pos past the end gives "".
            rString = Mid(mNumber, IIf(pos = 0, 1, pos), 1)
        End If
        ConvertNumber_To_String = rString
    End Function
End Class
