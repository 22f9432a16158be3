Imports System 
Imports System.IO 
Imports System.Data 
Imports System.Management 'add reference 
Imports System.Data.SqlClient
Imports System.IO.IsolatedStorage
Imports System.Guid
Imports Microsoft.Win32
Imports System.Net
Public Class clsMain
    ''' <summary>
    ''' Connection string for the connections that GetPasaportStatus and VerificarePasaportAdmin
    ''' open on each call, so it must be set before calling either of them.
    ''' </summary>
    Public Property cnnSTR() As String
        Get
            Return strConnect
        End Get
        Set(ByVal value As String)
            strConnect = value
        End Set
    End Property
    ''' <summary>
    ''' When not empty, every query prefixes table names with the value and "..", so "X" turns
    ''' adm_User into X..adm_User; when empty, the tables resolve in the connection's default
    ''' database.
    ''' </summary>
    Public Property DatabaseName() As String
        Get
            Return DBName
        End Get
        Set(ByVal value As String)
            DBName = value
        End Set
    End Property
    ''' <summary>
    ''' Matched against admOperatii.ControlName to find the application's operation row and its IP
    ''' filter flag, and again in the IP filter join.
    ''' </summary>
    Public Property AppMDI_ControlName() As String
        Get
            Return App_MDI_ControlName
        End Get
        Set(ByVal value As String)
            App_MDI_ControlName = value
        End Set
    End Property
    ''' <summary>
    ''' User id checked against adm_User.Status and written into every new adm_User_Request row.
    ''' </summary>
    Public Property IdUser() As Long
        Get
            Return IdUtilizator
        End Get
        Set(ByVal value As Long)
            IdUtilizator = value
        End Set
    End Property
    Public Property IdSite() As Long
        Get
            Return IdLocatie
        End Get
        Set(ByVal value As Long)
            IdLocatie = value
        End Set
    End Property
    Public Property AplicaDrepturi() As Boolean
        Get
            Return VerificaDrepturi
        End Get
        Set(ByVal value As Boolean)
            VerificaDrepturi = value
        End Set
    End Property
    Public Property InitDrepturi() As Boolean
        Get
            Return InitDrepturiAuto
        End Get
        Set(ByVal value As Boolean)
            InitDrepturiAuto = value
        End Set
    End Property
#Region "Componente pasaport"

    ''' <summary>
    ''' Gives the machine name, the first segment of the hardware fingerprint; on failure it shows a
    ''' message tagged Step 1 and returns an empty string, so the fingerprint is still built.
    ''' </summary>
    Private Function GetComputerName() As String
        Dim lsComputerName As String
        Try
            lsComputerName = System.Environment.MachineName.ToString()
        Catch ex As Exception
            lsComputerName = ""
            MsgBox(ex.Message & "[Step 1]", vbExclamation, "Validare user")
        End Try
        Return lsComputerName
    End Function
    ''' <summary>
    ''' Reads ProductName under HKLM Windows NT CurrentVersion; a missing key leaves MyKey as
    ''' Nothing, so GetValue throws and the result is "" after a Step 2 message.
    ''' </summary>
    Private Function GetWinVersion() As String
        Dim hResults As String
        Dim objVal As String
        Dim KeyBase As RegistryKey = Registry.LocalMachine
        Dim MyKey As RegistryKey
        Try
            MyKey = KeyBase.OpenSubKey("Software\\Microsoft\\Windows NT\\CurrentVersion")
            objVal = MyKey.GetValue("ProductName")
            MyKey.Close()
            hResults = objVal
        Catch ex As Exception
            hResults = ""
            MsgBox(ex.Message & "[Step 2]", vbExclamation, "Validare user")
        End Try
        Return hResults
    End Function
    ''' <summary>
    ''' Same lookup as GetWinVersion but for ProductID; the step number in the message tells which
    ''' of the three registry reads failed.
    ''' </summary>
    Private Function GetWinProductKey() As String
        Dim hResults As String
        Dim objVal As String
        Dim KeyBase As RegistryKey = Registry.LocalMachine
        Dim MyKey As RegistryKey
        Try
            MyKey = KeyBase.OpenSubKey("Software\\Microsoft\\Windows NT\\CurrentVersion")
            objVal = MyKey.GetValue("ProductID")
            MyKey.Close()
            hResults = objVal
        Catch ex As Exception
            hResults = ""
            MsgBox(ex.Message & "[Step 3]", vbExclamation, "Validare user")
        End Try
        Return hResults
    End Function
    ''' <summary>
    ''' Same lookup for RegisteredOwner, the last segment of the fingerprint; a failure gives "" and
    ''' a Step 4 message.
    ''' </summary>
    Private Function GetWinRegisteredOwner() As String
        Dim hResults As String
        Dim objVal As String
        Dim KeyBase As RegistryKey = Registry.LocalMachine
        Dim MyKey As RegistryKey
        Try
            MyKey = KeyBase.OpenSubKey("Software\\Microsoft\\Windows NT\\CurrentVersion")
            objVal = MyKey.GetValue("RegisteredOwner")
            MyKey.Close()
            hResults = objVal
        Catch ex As Exception
            hResults = ""
            MsgBox(ex.Message & "[Step 4]", vbExclamation, "Validare user")
        End Try
        Return hResults
    End Function
    ''' <summary>
    ''' Turns the text into UTF-8 bytes and then Base64, so "ab" gives bytes 61 62 and then "YWI=";
    ''' any failure, including a Nothing argument, is rethrown with a prefixed message.
    ''' </summary>
    Public Function base64Encode(ByVal sData As String) As String
        Try
            Dim Encode(sData.Length() - 1) As Byte
            Encode = System.Text.Encoding.UTF8.GetBytes(sData)
            Dim strOut As String = Convert.ToBase64String(Encode)
            Return (strOut)
        Catch ex As Exception
            Throw New Exception("Error in base64Encode" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reverses base64Encode: Base64 to bytes, then a UTF-8 decoder counts and fills the
    ''' characters; FromBase64String sits outside the Try, so malformed input raises its own
    ''' FormatException rather than the wrapped one.
    ''' </summary>
    Public Function base64Decode(ByVal sData As String) As String
        Dim encoder As New System.Text.UTF8Encoding
        Dim utf8Decode As System.Text.Decoder = encoder.GetDecoder()
        Dim todecode_byte As Byte() = Convert.FromBase64String(sData)
        Dim charCount As Integer = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
        ' An upper bound of charCount-1 makes a zero-length array for empty input, so "" decodes
        ' to "".
        Dim decoded_char(charCount - 1) As Char
        Try
            utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            Dim result As New String(decoded_char)
            Return (result)
        Catch ex As Exception
            Throw New Exception("Error in base64Encode" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the physical address of the first interface, in GetAllNetworkInterfaces order, that
    ''' has a non-empty address and is Up; it returns "" when none qualifies or on error.
    ''' </summary>
    Private Function GET_MAC_ADRESS() As String
        Dim lsMacAdr As String = ""
        Dim nic As System.Net.NetworkInformation.NetworkInterface
        Dim Address As String
        Dim ex As Exception
        Try
            nic = Nothing
            Address = ""
            Dim arrInterfaces() As System.Net.NetworkInformation.NetworkInterface
            arrInterfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            For Each nic In arrInterfaces
                Address = nic.GetPhysicalAddress.ToString
                If Not (Address = "") And (nic.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up) Then
                    lsMacAdr = Address
                    Exit For
                End If
            Next
            nic = Nothing
        Catch ex
            MsgBox(ex.Message)
        End Try
        Return lsMacAdr

    End Function
    Private Function GET_IP_ADRESS() As String
        Dim lsIpAdr As String = ""
        Dim ips As System.Net.IPHostEntry
        Dim sHostName As String
        Dim ip As Net.IPAddress
        Try
            sHostName = System.Net.Dns.GetHostName()
            ips = System.Net.Dns.GetHostEntry( _
             sHostName)
            For Each ip In ips.AddressList
                If ip.AddressFamily = _
                 Sockets.AddressFamily.InterNetwork Then
                    lsIpAdr = ip.ToString()
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & "[Step 5]", vbExclamation, "Validare user")
        End Try
        Return lsIpAdr
    End Function
    ''' <summary>
    ''' Decides whether this user may run this application on this machine: -2 when the user is
    ''' blocked or unknown, 0 when the machine's request is new or still unapproved, -1 when IP
    ''' filtering finds no match, and otherwise the stored request Status, or 1 when keys are
    ''' switched off. It also sets mvarIdAplicatie from admOperatii as a side effect.
    ''' </summary>
    Public Function GetPasaportStatus() As Integer
        Dim lsPasaport As String = ""
        Dim lnFiltrareIP As Long
        Dim lnFoloseste As Long
        Dim liRez As Integer
        Dim lnStatus As Long
        Dim cnn As New SqlConnection(strConnect)
        Dim objComputerInfo As New clsComputerInfo
        Dim SgnReg As String = ""
        Dim rs As SqlDataReader
        Dim sgInputString As String
        Dim lsIP As String
        Dim cmd As SqlCommand
        Dim by() As Byte
        Dim sgnact As String
        Dim lsRegisteredOwner As String
        Try
            Dim lsWinVer As String
            Dim lsWinProductKey As String
            lsWinVer = GetWinVersion()
            lsWinProductKey = GetWinProductKey()
            lsRegisteredOwner = GetWinRegisteredOwner()
            sgInputString = GetComputerName() ' DeviceID.USER_PC
            lsIP = GET_IP_ADRESS()

            ' The fingerprint parts are gathered before the connection opens, so lookup failures
            ' only show messages and never stop the database checks.
            cnn.Open()

            'setari general 
            lsPasaport = " Select isnull(Status,0) as Status From " & IIf(DBName = "", "", DBName & "..") & "adm_User (nolock) Where IdUser = @IdUser"
            cmd = New SqlCommand(lsPasaport, cnn)
            cmd.Parameters.AddWithValue("@IdUser", IdUtilizator)
            rs = cmd.ExecuteReader
            ' With no row, lnStatus stays 0, so a user id missing from adm_User is treated the
            ' same as a blocked one.
            If rs.Read Then
                lnStatus = IIf(IsDBNull(rs("Status")), 0, rs("Status"))
            End If
            rs.Close()
            If lnStatus = 0 Then
                liRez = -2 'esti blocat
                ' Final sits just before Catch, so this jumps straight to returning -2.
                GoTo Final
            End If

            lsPasaport = " Select IdOperatie, FiltrareIP From " & IIf(DBName = "", "", DBName & "..") & "admOperatii (nolock) Where Tip = 'a' And ControlName = @ControlName"
            cmd = New SqlCommand(lsPasaport, cnn)
            cmd.Parameters.AddWithValue("@ControlName", App_MDI_ControlName)
            rs = cmd.ExecuteReader
            ' Without a matching operation row, lnFiltrareIP stays 0, and the IP filter step is
            ' later skipped.
            If rs.Read Then
                mvarIdAplicatie = IIf(IsDBNull(rs("IdOperatie")), 0, rs("IdOperatie"))
                lnFiltrareIP = IIf(IsDBNull(rs("FiltrareIP")), 0, rs("FiltrareIP"))
            End If
            rs.Close()

            ' Setting Id 10 switches the key check on or off; a missing row or a null value counts
            ' as 0, which means keys are not used.
            lsPasaport = " Select Valoare From " & IIf(DBName = "", "", DBName & "..") & "adm_Settings (nolock) Where Id = 10"
            cmd = New SqlCommand(lsPasaport, cnn)
            rs = cmd.ExecuteReader
            If rs.Read Then
                lnFoloseste = IIf(IsDBNull(rs("Valoare")), 0, rs("Valoare"))
            End If
            rs.Close()

            Dim mTripleDES As clsTripleDES = New clsTripleDES
            ' Reads the machine's request identifier from the VB application settings under
            ' SIGI/Admin/R4, with "" when it was never saved.
            SgnReg = GetSetting("SIGI", "Admin", "R4", "")
            If SgnReg <> "" Then
                lsPasaport = " Select count(*) as Cnt From " & IIf(DBName = "", "", DBName & "..") & "adm_User_Request (nolock) Where R4 = @R4"
                cmd = New SqlCommand(lsPasaport, cnn)
                cmd.Parameters.AddWithValue("@R4", SgnReg)
                rs = cmd.ExecuteReader
                If rs.Read Then
                    ' If the server no longer has any request with this identifier, the local copy
                    ' is deleted and cleared so a new identifier and request are created below.
                    If IIf(IsDBNull(rs("Cnt")), 0, rs("Cnt")) = 0 Then
                        DeleteSetting("SIGI", "Admin", "R4")
                        SgnReg = ""
                    End If
                End If
                rs.Close()
            End If

            ' The fingerprint is computer name, C: volume serial, motherboard id, processor id,
            ' Windows version, product id and owner, joined with "#" and TripleDES-encrypted; the
            ' fixed key and IV make it repeatable across runs.
            by = mTripleDES.Encrypt(sgInputString + "#" + objComputerInfo.GetVolumeSerial("C") + "#" + objComputerInfo.GetMotherBoardID() + _
             "#" + objComputerInfo.GetProcessorId + "#" + lsWinVer + "#" + lsWinProductKey + "#" + lsRegisteredOwner)
            ' BitConverter gives hyphenated uppercase hex pairs, e.g. {0x0A,0xFF} gives "0A-FF",
            ' which is the format StringToByte parses back.
            sgnact = BitConverter.ToString(by)

            ' First run on this machine: a new identifier is saved locally and a request row is
            ' inserted with Status 0, the IP in R5 and the fingerprint in R6, giving the result 0.
            If SgnReg = "" Then
                SgnReg = objComputerInfo.GenerareGUID
                SaveSetting("SIGI", "Admin", "R4", SgnReg)

                lsPasaport = " insert into " & IIf(DBName = "", "", DBName & "..") & "adm_User_Request (IdUser, R3, R4, R5, R6, Status, DataIni)" & _
                             " values (@IdUser,'1',@R4,@R5,@R6, 0, GetDate())"
                cmd = New SqlCommand(lsPasaport, cnn)
                cmd.Parameters.AddWithValue("@IdUser", IdUser)
                cmd.Parameters.AddWithValue("@R4", SgnReg)
                cmd.Parameters.AddWithValue("@R5", lsIP)
                cmd.Parameters.AddWithValue("@R6", sgnact)
                cmd.ExecuteNonQuery()
                liRez = 0 ' in curs verificare
            Else
                ' A known identifier must match both R4 and R6, so a changed fingerprint finds no
                ' row and inserts a fresh pending request under the same identifier.
                Dim lbExistaSgnReq As Boolean = False
                lsPasaport = " Select Status From " & IIf(DBName = "", "", DBName & "..") & "adm_User_Request (nolock) " & _
                             " Where R4 = @R4 And R6 = @R6"
                cmd = New SqlCommand(lsPasaport, cnn)
                cmd.Parameters.AddWithValue("@R4", SgnReg)
                cmd.Parameters.AddWithValue("@R6", sgnact)
                rs = cmd.ExecuteReader
                If rs.Read Then
                    ' The request's Status becomes the result; if several rows match, only the
                    ' first one read counts.
                    liRez = IIf(IsDBNull(rs("Status")), 0, rs("Status"))
                    lbExistaSgnReq = True
                End If
                rs.Close()

                If Not lbExistaSgnReq Then
                    lsPasaport = " insert into " & IIf(DBName = "", "", DBName & "..") & "adm_User_Request (IdUser, R3, R4, R5, R6, Status, DataIni)" & _
                                 " values (@IdUser,'1',@R4,@R5,@R6, 0, GetDate())"
                    cmd = New SqlCommand(lsPasaport, cnn)
                    cmd.Parameters.AddWithValue("@IdUser", IdUser)
                    cmd.Parameters.AddWithValue("@R4", SgnReg)
                    cmd.Parameters.AddWithValue("@R5", lsIP)
                    cmd.Parameters.AddWithValue("@R6", sgnact)
                    cmd.ExecuteNonQuery()
                    liRez = 0 ' in curs verificare
                End If
            End If

            ' When keys are off, the result is forced to 1 whatever the request status; when keys
            ' are on and the status is 0, the method stops here; any other status goes on to the
            ' IP check.
            If lnFoloseste = 0 Then 'nu foloseste chei
                liRez = 1
            ElseIf liRez = 0 Then 'trebuie activare
                GoTo Final
            End If

            ' Exit Try goes straight to the return, keeping the current result.
            If lnFiltrareIP = 0 Then ' nu are filtare dupa IP
                Exit Try
            End If
            ' Yields a 1 for each visible (Vizibil = -1) filter row that pairs this IP with this
            ' application's control name.
            lsPasaport = " Select case when isnull(ip.Id,0) <> 0 then 1 else 0 end as Status " & _
                         " FROM " & IIf(DBName = "", "", DBName & "..") & "adm_FiltrareIP ip (nolock)" & _
                         " Inner Join " & IIf(DBName = "", "", DBName & "..") & "admOperatii op (nolock) on ip.IdOperatie = op.IdOperatie " & _
                         " where ip.Vizibil = -1 And ip.IP = @IP and op.ControlName = @ControlName"

            cmd = New SqlCommand(lsPasaport, cnn)
            cmd.Parameters.AddWithValue("@IP", lsIP)
            cmd.Parameters.AddWithValue("@ControlName", App_MDI_ControlName)
            rs = cmd.ExecuteReader
            ' The -1 preset means that no matching filter row denies access; when rows exist, the
            ' last one read decides.
            liRez = -1 ' nu are drepturi pentru IP
            While rs.Read
                liRez = IIf(IsDBNull(rs(0)), 0, rs(0))
            End While
            rs.Close()

            cnn.Close()

Final:
        Catch ex As Exception
            ' Any exception shows a message and returns liRez as far as it had been set, which
            ' starts at 0.
            MsgBox(ex.Message, vbExclamation, "Validare user")
        End Try
        Return liRez
    End Function
    ''' <summary>
    ''' Rebuilds the same fingerprint as GetPasaportStatus and returns True only if adm_User_Request
    ''' holds a row whose R6 is that fingerprint and whose R7 is its second encryption; on any error
    ''' it shows a message and returns False.
    ''' </summary>
    Public Function VerificarePasaportAdmin() As Boolean
        Dim lbVerificare As Boolean
        Dim lsPasaport As String = ""
        Dim cnn As New SqlConnection(strConnect)
        Dim objComputerInfo As New clsComputerInfo
        Dim rs As SqlDataReader
        Dim sgInputString As String
        Dim lsIP As String
        Dim cmd As SqlCommand
        Dim by() As Byte
        Dim sgnact As String
        Dim lsRegisteredOwner As String
        Try
            Dim lsWinVer As String
            Dim lsWinProductKey As String
            lsWinVer = GetWinVersion()
            lsWinProductKey = GetWinProductKey()
            lsRegisteredOwner = GetWinRegisteredOwner()
            sgInputString = GetComputerName() ' DeviceID.USER_PC
            lsIP = GET_IP_ADRESS()

            cnn.Open()

            Dim mTripleDES As clsTripleDES = New clsTripleDES
            by = mTripleDES.Encrypt(sgInputString + "#" + objComputerInfo.GetVolumeSerial("C") + "#" + objComputerInfo.GetMotherBoardID() + _
             "#" + objComputerInfo.GetProcessorId + "#" + lsWinVer + "#" + lsWinProductKey + "#" + lsRegisteredOwner)
            sgnact = BitConverter.ToString(by)
            Dim by1() As Byte
            ' R7 is the hex text of the fingerprint, encrypted again and hex-encoded, so it can
            ' only be produced with the same key and IV.
            by1 = mTripleDES.Encrypt(sgnact)
            Dim strEncrypt As String = BitConverter.ToString(by1)

            lsPasaport = " Select count(*) as cnt From " & IIf(DBName = "", "", DBName & "..") & "adm_User_Request (nolock) Where R6 = @R6 and R7 = @R7"
            cmd = New SqlCommand(lsPasaport, cnn)
            cmd.Parameters.AddWithValue("@R6", sgnact)
            cmd.Parameters.AddWithValue("@R7", strEncrypt)
            rs = cmd.ExecuteReader
            ' count(*) always returns one row, so the loop reads a single value and any count
            ' above 0 sets True.
            While rs.Read
                If IIf(IsDBNull(rs(0)), 0, rs(0)) > 0 Then
                    lbVerificare = True
                End If
            End While
            rs.Close()
            cnn.Close()
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, "Validare user")
        End Try
        Return lbVerificare
    End Function
#End Region
End Class
''' <summary>
''' TripleDES with one fixed key and IV for both directions, so the same text always gives the same
''' bytes; the fingerprint comparisons in clsMain depend on that.
''' </summary>
Public Class clsTripleDES
    ''' <summary>
    ''' ASCII bytes of a fixed literal, identical in every instance, so bytes encrypted by one
    ''' instance decrypt in another.
    ''' </summary>
    Private key As Byte() = System.Text.Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_24_BYTES")
    ''' <summary>
    ''' The IV length must equal the TripleDES block size of 8 bytes, or CreateEncryptor and
    ''' CreateDecryptor reject it.
    ''' </summary>
    Private iv As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_PLACE")
    ''' <summary>
    ''' Uses the provider's default CBC mode with PKCS7 padding, so the output length rounds up to
    ''' the next multiple of 8: 20 UTF-8 bytes give 24, and 16 give 24 because a full padding block
    ''' is added.
    ''' </summary>
    Public Function Encrypt(ByVal plainText As String) As Byte()
        ' convert the plain text string into a byte array 
        Dim plainBytes As Byte() = (New System.Text.UTF8Encoding()).GetBytes(plainText)
        ' create the stream 
        Dim objMemoryStream As New System.IO.MemoryStream()
        ' create the encoder to write to the stream 
        Dim objTripleDESProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
        Dim objEncryptor As System.Security.Cryptography.ICryptoTransform = objTripleDESProvider.CreateEncryptor(key, iv)
        Dim objCryptoStream As New System.Security.Cryptography.CryptoStream(objMemoryStream, objEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        ' use the crypto stream to write the byte array to the stream 
        objCryptoStream.Write(plainBytes, 0, plainBytes.Length)
        ' Writes the padded last block; without it the last partial block would never reach the
        ' memory stream.
        objCryptoStream.FlushFinalBlock()
        ' convert back to a byte array 
        objMemoryStream.Position = 0
        ' The whole stream is read back from position 0 into an array of exactly its length.
        Dim encryptedBytes(CInt(objMemoryStream.Length() - 1)) As Byte
        objMemoryStream.Read(encryptedBytes, 0, encryptedBytes.Length)
        ' clean up 
        objCryptoStream.Close()
        ' return the encrypted byte array 
        Return encryptedBytes
    End Function

    ''' <summary>
    ''' Reverses Encrypt; the input must be whole 8-byte blocks made with the same key and IV, or
    ''' FlushFinalBlock throws on bad padding.
    ''' </summary>
    Public Function Decrypt(ByVal inputInBytes As Byte()) As String
        ' create the encoder to write to the stream 
        Dim objTripleDESProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()

        Dim objDecryptor As System.Security.Cryptography.ICryptoTransform = objTripleDESProvider.CreateDecryptor(key, iv)
        Dim objMemoryStream As New System.IO.MemoryStream()
        Dim objCryptoStream As New System.Security.Cryptography.CryptoStream(objMemoryStream, objDecryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        ' use the crypto stream to write the 'byte' array to the stream 
        objCryptoStream.Write(inputInBytes, 0, inputInBytes.Length)
        objCryptoStream.FlushFinalBlock()
        ' convert the decrypted bytes back to a string 
        objMemoryStream.Position = 0
        ' A decrypted length of 0 gives an upper bound of -1 and so an empty array, which decodes
        ' to "".
        Dim decryptBytes(CInt(objMemoryStream.Length() - 1)) As Byte
        objMemoryStream.Read(decryptBytes, 0, CInt(objMemoryStream.Length()))

        ' clean up 
        objCryptoStream.Close()
        Dim encoder As New System.Text.UTF8Encoding()
        ' convert the byte array back to a string 
        Return encoder.GetString(decryptBytes)

    End Function
    ''' <summary>
    ''' Takes hyphenated hex as produced by BitConverter.ToString, e.g. from R6, turns it back into
    ''' bytes and decrypts it to the joined fingerprint text.
    ''' </summary>
    Public Function DecryptPasaport(ByVal strPasaport As String) As String
        Dim cryptEase As New clsTripleDES()
        Dim clearText As String = cryptEase.Decrypt(StringToByte(strPasaport))
        Return clearText
    End Function
    ''' <summary>
    ''' Splits on "-" and parses each piece as hex, so "0A-FF" gives {10, 255}; an empty string
    ''' yields one empty piece that makes Long.Parse throw, and a piece above FF overflows
    ''' Convert.ToByte.
    ''' </summary>
    Private Function StringToByte(ByVal strText As String) As Byte()
        Dim i As Integer
        Dim outByte(UBound(Split(strText, "-"))) As Byte
        For i = 0 To UBound(Split(strText, "-"))
            outByte(i) = Convert.ToByte(Long.Parse(Split(strText, "-")(i), Globalization.NumberStyles.HexNumber))
        Next
        StringToByte = outByte
    End Function

End Class
