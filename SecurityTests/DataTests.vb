Imports velveRex

Public Class DataTests
    Public Sub New()
        LoadSchema()
    End Sub

    <Fact>
    Public Sub FILL_DataReaderFILL_DataSetAndExecuteSqlTransaction()
        Dim mUtil As New clsUtil
        ' ExecuteSqlTransaction gives back what the batch selects last, here the new IdUser.
        Dim lngId As Long = mUtil.ExecuteSqlTransaction(strConnect, "Declare @Id int Insert into adm_User (NumeUtilizator, Status) Values ('tranzactie', 1) Set @Id = SCOPE_IDENTITY() Select @Id")
        Assert.True(lngId > 0)
        Dim rdr = mUtil.FILL_DataReader(strConnect, "Select NumeUtilizator, Status From adm_User Where IdUser = " & lngId)
        Assert.True(rdr.Read())
        Assert.Equal("tranzactie", rdr("NumeUtilizator"))
        Assert.Equal(1L, rdr("Status"))
        rdr.Close()
        Dim ds As DataSet = mUtil.FILL_DataSet(strConnect, "Select IdUser From adm_User Where NumeUtilizator = 'tranzactie'")
        Assert.Equal(lngId, ds.Tables("Table").Rows(0)(0))
        ' No message box closer is running here, so these failing reads must give Nothing without
        ' showing one, or the test would block.
        Assert.Null(mUtil.FILL_DataReader(strConnect, "Select * From TabelInexistent"))
        Assert.Null(mUtil.FILL_DataSet(strConnect, "Select * From TabelInexistent"))
        ' The first insert succeeds and the second fails, so the transaction is rolled back: the
        ' result is 0, one message is shown and no 'anulat' row is left.
        Dim lstMessages = CloseMessageBoxes(Sub() lngId = mUtil.ExecuteSqlTransaction(strConnect, "Insert into adm_User (NumeUtilizator, Status) Values ('anulat', 1) Insert into TabelInexistent Values (1)"))
        Assert.Equal(0, lngId)
        Assert.Single(lstMessages)
        Assert.Equal(0, Exec("Select count(*) From adm_User Where NumeUtilizator = 'anulat'"))
        ' With one connection in the pool, a second round only opens if the first gave it back.
        Dim strPool As String = strConnect & ";Max Pool Size=1;Connect Timeout=2"
        For i = 1 To 2
            ' Close returns the only pooled connection. The two failing calls must also give it
            ' back on error, or the second pass would time out after 2 seconds.
            mUtil.FILL_DataReader(strPool, "Select 1").Close()
            Assert.Null(mUtil.FILL_DataReader(strPool, "Select * From TabelInexistent"))
            Assert.Null(mUtil.FILL_DataSet(strPool, "Select * From TabelInexistent"))
        Next
    End Sub
End Class
