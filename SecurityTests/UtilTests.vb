Imports velveRex

Public Class UtilTests
    <Fact>
    Public Sub ConvertNumberinTextSpellsGroupsInRomanian()
        ' Each call expects the Romanian words for the number written together with no spaces, and
        ' a leading "minus" for negatives.
        Dim mUtil As New clsUtil
        Assert.Equal("douazecisicinci", mUtil.ConvertNumberinText(25))
        Assert.Equal("omie", mUtil.ConvertNumberinText(1000))
        Assert.Equal("doimilioanecincisutemii", mUtil.ConvertNumberinText(2500000))
        Assert.Equal("unmiliondouasutetreizecisipatrumiicincisutesasezecisisapte", mUtil.ConvertNumberinText(1234567))
        Assert.Equal("unsprezece", mUtil.ConvertNumberinText(11))
        ' For 1234.5, only the words for 1234 are expected, so the fraction is expected to be left
        ' out.
        Assert.Equal("omiedouasutetreizecisipatru", mUtil.ConvertNumberinText(1234.5))
        Assert.Equal("minusdouazecisicinci", mUtil.ConvertNumberinText(-25))
    End Sub

    <Fact>
    Public Sub ConvertNumber_To_StringGivesTheDigitAtAPosition()
        Dim mUtil As New clsUtil
        ' Positions count from 1, since 2 gives "2" and 4 gives "4". Position 0 is expected to
        ' give the first digit as well, and a position past the last digit gives an empty string.
        Assert.Equal("2", mUtil.ConvertNumber_To_String(1234, 2))
        Assert.Equal("4", mUtil.ConvertNumber_To_String(1234, 4))
        Assert.Equal("1", mUtil.ConvertNumber_To_String(1234, 0))
        Assert.Equal("", mUtil.ConvertNumber_To_String(1234, 9))
    End Sub

    <Fact>
    Public Sub ListViewColumnSorterComparesNumbersDatesAndTextInBothOrders()
        ' The sorter reads column 1 (the second subitem) of each row.
        Dim sorter As New ListViewColumnSorter With {.SortColumn = 1, .Order = SortOrder.Ascending}
        Dim Row = Function(s As String) New ListViewItem(New String() {"x", s})
        ' "9" sorts before "10", so the texts must be compared as numbers. Compared as strings,
        ' "10" would come first.
        Assert.True(sorter.Compare(Row("9"), Row("10")) < 0)
        Assert.True(sorter.Compare(Row("2020-01-02"), Row("2019-12-01")) > 0)
        Assert.True(sorter.Compare(Row("a"), Row("b")) < 0)
        ' A row with no subitem at column 1 is expected to sort before any row that has one.
        Assert.True(sorter.Compare(New ListViewItem("x"), Row("a")) < 0)
        ' Switching to descending is expected to reverse the sign of every comparison above.
        sorter.Order = SortOrder.Descending
        Assert.True(sorter.Compare(Row("9"), Row("10")) > 0)
        Assert.True(sorter.Compare(Row("2020-01-02"), Row("2019-12-01")) < 0)
        Assert.True(sorter.Compare(Row("a"), Row("b")) > 0)
    End Sub

    <Fact>
    Public Sub colCtrlValueRemoveOutOfRangeLeavesTheList()
        Dim col As New colCtrlValue
        col.Add(New clsCtrlValue With {.CtrlName = "txtA"})
        col.Add(New clsCtrlValue With {.CtrlName = "txtB"})
        ' Indexes count from 0, so index 2 is past the end of a two-item list. The test expects
        ' exactly one message box with this text and no change to the list.
        Assert.Equal({"Index not valid!"}, CloseMessageBoxes(Sub() col.Remove(2)))
        Assert.Equal(2, col.Count)
        col.Remove(0)
        Assert.Equal("txtB", col(0).CtrlName)
    End Sub

    <Fact>
    Public Sub IsContainerControlAndGET_Control_from_ControlsOnNestedPanels()
        Dim mUtil As New clsUtil
        Using frm As New Form
            Dim pnlOuter As New Panel, grpInner As New GroupBox
            Dim txtAdanc As New TextBox With {.Name = "txtAdanc"}
            grpInner.Controls.Add(txtAdanc)
            pnlOuter.Controls.Add(grpInner)
            frm.Controls.Add(pnlOuter)
            Assert.True(mUtil.IsContainerControl(pnlOuter))
            Assert.True(mUtil.IsContainerControl(grpInner))
            Assert.False(mUtil.IsContainerControl(txtAdanc))
            ' The search is expected to go through the panel and the group box to find the text
            ' box two levels down. An unknown name gives Nothing.
            Assert.Same(txtAdanc, modMain.GET_Control_from_Controls("txtAdanc", frm.Controls))
            Assert.Null(modMain.GET_Control_from_Controls("txtLipsa", frm.Controls))
        End Using
    End Sub

    <Fact>
    Public Sub GET_IP_ADRESSAndGET_MAC_ADRESSGiveThisMachinesValues()
        Dim mUtil As New clsUtil
        Dim strIP As String = mUtil.GET_IP_ADRESS()
        Assert.Contains(Net.IPAddress.Parse(strIP), Net.Dns.GetHostAddresses(Net.Dns.GetHostName()))
        ' This test reads Linux's /sys/class/net, so it only runs where that folder exists. Only
        ' interfaces whose operstate is "up" count, and their addresses are turned into upper-case
        ' hex with no colons before comparing.
        Dim strMACs = IO.Directory.GetDirectories("/sys/class/net").
            Where(Function(d) IO.File.ReadAllText(d & "/operstate").Trim() = "up").
            Select(Function(d) IO.File.ReadAllText(d & "/address").Trim().Replace(":", "").ToUpper())
        Assert.Contains(mUtil.GET_MAC_ADRESS(), strMACs)
    End Sub
End Class
