' Reads hardware identifiers through WMI queries and gets a fresh GUID string from SQL Server. The
' WMI methods share no state, swallow any exception and return whatever text they collected, which
' may be empty. GenerareGUID opens its own connection on each call and shows a message box instead
' of throwing.
Imports System
Imports System.Data.SqlClient
Imports System.Management
Imports System.Text
Public Class clsComputerInfo
    Friend Function GetProcessorId() As String
		Dim strResult As String = ""

		Dim info As ManagementObject
		Dim regExp As New System.Text.RegularExpressions.Regex("\s")

		Try
			Dim selectQuery As SelectQuery = New SelectQuery("Win32_processor")

			Dim search As ManagementObjectSearcher = New ManagementObjectSearcher(selectQuery)
			For Each info In search.Get()
				' Several processors are joined with spaces here, but the final Replace strips all
				' whitespace, so IDs "AB" and "CD" end up as "ABCD".
				strResult &= IIf(strResult = "", "", " ") & Trim(info("processorId").ToString())
			Next
		Catch ex As Exception

		End Try
		GetProcessorId = regExp.Replace(strResult, String.Empty)
	End Function
	Friend Function GetMACAddress() As String
		Dim mc As ManagementClass
		Dim moc As ManagementObjectCollection
		Dim mo As ManagementObject
		Dim MACAddress As String
		mc = New ManagementClass("Win32_NetworkAdapterConfiguration")
		moc = mc.GetInstances()
		MACAddress = String.Empty
		Dim InfoMac As String = ""
		Try
			For Each mo In moc
				If MACAddress.Equals(String.Empty) Then
					' Only the first IP-enabled adapter is kept; once MACAddress is set, later
					' adapters are skipped.
					If CBool(mo.Item("IPEnabled")) Then MACAddress = mo.Item("MacAddress").ToString()
					mo.Dispose()
				End If

				' Colons are stripped, so "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E".
				MACAddress = MACAddress.Replace(":", String.Empty)

			Next
		Catch ex As Exception

		End Try
		Return MACAddress
	End Function

	Friend Function GetVolumeSerial(Optional ByVal strDriveLetter As String = "C") As String
		Dim regExp As New System.Text.RegularExpressions.Regex("\s")
		Dim strResult As String = ""
		Try
			' The letter becomes an object path such as win32_logicaldisk.deviceid="C:"; an
			' unknown drive makes Get throw, leaving "".
			Dim disk As ManagementObject = New ManagementObject(String.Format("win32_logicaldisk.deviceid=""{0}:""", strDriveLetter))
			disk.Get()
			strResult = regExp.Replace(disk("VolumeSerialNumber").ToString(), String.Empty)
		Catch ex As Exception
			
		End Try
		Return strResult
		
	End Function

	Friend Function GetMotherBoardID() As String
		Dim strProcessorId As String = ""
		Dim info As ManagementObject
		Dim regExp As New System.Text.RegularExpressions.Regex("\s")

		Try
			Dim selectQuery As SelectQuery = New SelectQuery("Win32_BaseBoard")
			Dim search As ManagementObjectSearcher = New ManagementObjectSearcher(selectQuery)
			For Each info In search.Get()
				strProcessorId &= IIf(strProcessorId = "", "", " ") & Trim(info("SerialNumber").ToString())
			Next
			strProcessorId = regExp.Replace(strProcessorId, String.Empty)
		Catch ex As Exception

		End Try
		Return strProcessorId
	End Function

	Public Function GenerareGUID() As String
		Dim strSQL As String = ""
		Dim Conn As SqlConnection = New SqlConnection(strConnect)
		Dim mRead As SqlDataReader
		Dim strResult = ""
		Try
			strSQL = " declare @NewID uniqueidentifier = newid() " & _
					" Select CONVERT(varchar(100), @NewID) as Pass"
			Conn.Open()
			Dim myCMD As New SqlCommand(strSQL, Conn)
			mRead = myCMD.ExecuteReader
			Do While mRead.Read()
				' The query yields one row, so the loop keeps that row's GUID text; a NULL gives
				' "".
				strResult = IIf(IsDBNull(mRead.Item(0)), "", mRead.Item(0))
			Loop
			mRead.Close()
			Conn.Close()
		Catch ex As Exception
			' On failure the method still returns the empty string after reporting the error.
			Conn.Close()
			MsgBox(ex.Message)

		End Try

		Return strResult
	End Function
End Class
