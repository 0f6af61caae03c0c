''' <summary>
''' The stock ledger window's jobs, driven through its controls.
''' </summary>
Public Class LedgerTests
    Inherits SeededTest

    <Fact>
    Public Sub ShowListsTheItemLedgerWithRunningBalanceAndTotals()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.cmdShowReport.PerformClick()
        ' Only the session branch is checked, so branch 2's P9 is absent. Rows carry running
        ' quantity and value, the rate being value / quantity: after P1, 15 units worth 166 give
        ' 11.0667; the sale takes out its stored cost 33, leaving 12 and 133.
        Assert.Equal({"OP OPENING 10 0 10 100 10",
                      "PUR P1 5 0 15 166 11.0667",
                      "SLS S1 0 3 12 133 11.0833",
                      "PUR P2 2 0 14 155 11.0714"}, Ledger(frm))
        ' In counts the opening: 10 + 5 + 2 = 17; closing is 17 - 3 = 14.
        Assert.Equal({"17", "3", "14"}, {frm.ttrdr.Text, frm.ttrcr.Text, frm.tclose.Text})
        Assert.Equal("Steel pipe", frm.itemcdfm_desc.Text)
        ' Showing saves the from date to parameters\datefm.txt in sDtQuery form.
        Assert.Equal(Format(frm.datefm.Value, sDtQuery), IO.File.ReadAllText(sStartupPath & "\parameters\datefm.txt"))
    End Sub

    <Fact>
    Public Sub StartFillsTheBranchListAndShowsControlsByUserAndAccess()
        ' Setup empties parameters, so these files alone set the dates the pickers must show.
        IO.File.WriteAllText(sStartupPath & "\parameters\datefm.txt", "2026-02-03")
        IO.File.WriteAllText(sStartupPath & "\parameters\dateto.txt", "2026-04-05")
        sAccess = "0001000"
        Dim frm As ICViewLdgr = OpenLedger()
        Assert.StartsWith("Stock Ledger @ Demo Trading Co. (admin) Ver. ", frm.Text)
        Assert.Equal({"1 - Main", "2 - Store"}, frm.BranchList.Items.Cast(Of Object).Select(Function(i) i.ToString))
        Assert.Equal({"1 - Main"}, frm.BranchList.CheckedItems.Cast(Of Object).Select(Function(i) i.ToString))
        Assert.True(frm.BranchList.Visible And frm.BranAll.Visible And frm.BranDefault.Visible And frm.cmdRecalc.Visible And frm.cmdPrvw.Visible)
        Assert.Equal({#2/3/2026#, #4/5/2026#}, {frm.datefm.Value.Date, frm.dateto.Value.Date})
        frm.Close()

        ' With one branch and these user settings the branch controls, Recalc and Preview are
        ' hidden; the date files are gone, so the pickers fall back to sYearFrom and Today.
        Setup(branches:=1)
        sUserType = "U"
        sAccess = "1110111"
        frm = OpenLedger()
        Assert.Equal({"1 - Main"}, frm.BranchList.CheckedItems.Cast(Of Object).Select(Function(i) i.ToString))
        Assert.False(frm.BranchList.Visible Or frm.BranAll.Visible Or frm.BranDefault.Visible Or frm.cmdRecalc.Visible Or frm.cmdPrvw.Visible)
        Assert.Equal({sYearFrom, Today}, {frm.datefm.Value.Date, frm.dateto.Value.Date})
    End Sub

    <Fact>
    Public Sub LinkedItemIsShownAtOnce()
        sLinkDoc = "C300"
        Dim frm As ICViewLdgr = OpenLedger()
        ' sLinkDoc, set by Main from the first argument, opens the ledger on that item with its
        ' rows listed.
        Assert.Equal({"PUR P4 1 0 1 7 7"}, Ledger(frm))
        Assert.Equal("Brass valve", frm.itemcdfm_desc.Text)
    End Sub

    <Fact>
    Public Sub ShowRulesForEmptyItemNoBranchAndReportLimit()
        Dim frm As ICViewLdgr = OpenLedger()
        ' An empty code is filled with A100, not the unstocked A000, and its four rows are listed.
        frm.cmdShowReport.PerformClick()
        Assert.Equal("A100", frm.itemcdfm.Text)
        Assert.Equal(4, frm.DataGridView1.RowCount)

        frm.BranchList.SetItemChecked(0, False)
        Assert.Equal({"Invalid Branch Selection!"}, Messages(Sub() frm.cmdShowReport.PerformClick()))

        frm.BranchList.SetItemChecked(0, True)
        ' With a 30-day limit, 29 days back passes; 30 days back is refused, naming Today - 29 and
        ' resetting the pickers to Today - 29 and Today + 1.
        sReportLimitDays = 30
        frm.datefm.Value = Today.AddDays(-29)
        Assert.Empty(Messages(Sub() frm.cmdShowReport.PerformClick()))
        frm.datefm.Value = Today.AddDays(-30)
        Dim texts As List(Of String) = Messages(Sub() frm.cmdShowReport.PerformClick())
        Assert.Equal({"Please dont use date beyond { " & Format(Today.AddDays(-29), sDtFormatMMM) & " } "}, texts)
        Assert.Equal({Today.AddDays(-29), Today.AddDays(1)}, {frm.datefm.Value.Date, frm.dateto.Value.Date})
    End Sub

    <Fact>
    Public Sub OpeningRowFoldsOpVouchersAndEarlierMovements()
        ' OP2 is dated after every movement yet joins P1 in the opening row for a 15 March start:
        ' 16 units worth 178, rate 11.125; S1 then leaves 13 worth 145.
        Stock(1, "OP", "OP2", #6/1/2026#, "A100", 1, 1, 1, 12)
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.datefm.Value = #3/15/2026#
        frm.cmdShowReport.PerformClick()
        Assert.Equal({"OP OPENING 16 0 16 178 11.125",
                      "SLS S1 0 3 13 145 11.1538",
                      "PUR P2 2 0 15 167 11.1333"}, Ledger(frm))
    End Sub

    <Fact>
    Public Sub LocationAndBranchesFilterTheLedger()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.locacode.Text = "2"
        frm.cmdShowReport.PerformClick()
        ' Location 2 holds only P2, so no opening row appears.
        Assert.Equal({"PUR P2 2 0 2 22 11"}, Ledger(frm))
        frm.locacode.Text = ""
        frm.BranAll.PerformClick()
        Assert.Equal(2, frm.BranchList.CheckedItems.Count)
        frm.cmdShowReport.PerformClick()
        ' With both branches P9 follows the opening, giving 11 units worth 110, and in grows to
        ' 18.
        Assert.Equal("OP OPENING 10 0 10 100 10|PUR P9 1 0 11 110 10", String.Join("|", Ledger(frm).Take(2)))
        Assert.Equal("18", frm.ttrdr.Text)
        frm.BranDefault.PerformClick()
        Assert.Equal({"1 - Main"}, frm.BranchList.CheckedItems.Cast(Of Object).Select(Function(i) i.ToString))
    End Sub

    <Fact>
    Public Sub DespatchMethodCountsDespatchedQuantity()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.AsPerDespatches.Checked = True
        frm.cmdShowReport.PerformClick()
        ' The sale counts its despatched 2, not 3: 13 units, and 166 - 144 = 22 matches two units
        ' at the stored rate 33 / 3 = 11.
        Assert.Equal("SLS S1 0 2 13 144 11.0769", Ledger(frm)(2))
    End Sub

    <Fact>
    Public Sub NavigationButtonsMoveBetweenItems()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.cmdShowReport.PerformClick()
        frm.BFirst.PerformClick()
        Assert.Equal({"A000", "Sample kit"}, {frm.itemcdfm.Text, frm.itemcdfm_desc.Text})
        Assert.Equal(0, frm.DataGridView1.RowCount)
        frm.BForward.PerformClick()
        Assert.Equal("A100", frm.itemcdfm.Text)
        ' Forward passes over B200, stocked only in branch 2, to C300; past C300 the code is
        ' cleared.
        frm.BForward.PerformClick()
        Assert.Equal({"C300", "Brass valve"}, {frm.itemcdfm.Text, frm.itemcdfm_desc.Text})
        Assert.Equal(1, frm.DataGridView1.RowCount)
        frm.BForward.PerformClick()
        Assert.Equal("", frm.itemcdfm.Text)
        frm.BLast.PerformClick()
        Assert.Equal("C300", frm.itemcdfm.Text)
        frm.BBack.PerformClick()
        Assert.Equal("A100", frm.itemcdfm.Text)
        ' Back from A100 clears the code rather than returning to A000.
        frm.BBack.PerformClick()
        Assert.Equal("", frm.itemcdfm.Text)
    End Sub

    <Fact>
    Public Sub DescriptionFollowsTheTypedCode()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "B200"
        Assert.Equal("Copper wire", frm.itemcdfm_desc.Text)
        frm.itemcdfm.Text = "B2"
        Assert.Equal("Copper wire", frm.itemcdfm_desc.Text)
        frm.itemcdfm.Text = "A100"
        frm.itemcdfm.Focus()
        ' The description is read again when focus leaves the code field, so the changed text
        ' appears after the move to locacode.
        Exec("update icitems set itemdesc=? where itemcode=?", "Steel pipe 2in", "A100")
        frm.locacode.Focus()
        Assert.Equal("Steel pipe 2in", frm.itemcdfm_desc.Text)
    End Sub

    <Fact>
    Public Sub ItemHelpFillsThePickedItem()
        Dim frm As ICViewLdgr = OpenLedger()
        Dim listed As Integer
        ' The help button opens HelpShow's pick list of all four items not cancelled; Enter on row
        ' 2 picks B200 through GridList.
        Dialogs(Sub() frm.h_itemcdfm.PerformClick(),
                Sub(f)
                    Dim grid As DataGridView = f.Controls(0)
                    listed = grid.RowCount
                    grid.CurrentCell = grid.Rows(2).Cells(0)
                    Press(grid, Keys.Enter)
                End Sub)
        Assert.Equal(4, listed)
        Assert.Equal({"B200", "Copper wire"}, {frm.itemcdfm.Text, frm.itemcdfm_desc.Text})
        listed = 0
        ' F2 opens the same list; Esc closes it without a pick, so HelpShow returns the code
        ' already there.
        Dialogs(Sub() Press(frm.itemcdfm, Keys.F2),
                Sub(f)
                    listed = CType(f.Controls(0), DataGridView).RowCount
                    Press(f.Controls(0), Keys.Escape)
                End Sub)
        Assert.Equal(4, listed)
        Assert.Equal({"B200", "Copper wire"}, {frm.itemcdfm.Text, frm.itemcdfm_desc.Text})
    End Sub

    <Fact>
    Public Sub LocationHelpListsSessionBranchLocations()
        Dim frm As ICViewLdgr = OpenLedger()
        Dim listed As New List(Of String)
        Dialogs(Sub() frm.h_locacode.PerformClick(),
                Sub(f)
                    Dim grid As DataGridView = f.Controls(0)
                    ' Column 1 is locadesc; branch 2's location is not listed.
                    listed = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)).ToList()
                    grid.CurrentCell = grid.Rows(1).Cells(0)
                    Press(grid, Keys.Enter)
                End Sub)
        Assert.Equal({"Main store", "Yard"}, listed)
        Assert.Equal("2", frm.locacode.Text)
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheVoucher()
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = "A100"
        frm.cmdShowReport.PerformClick()
        ' OnCellDoubleClick is protected, hence reflection; row 2 is the S1 sale.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.DataGridView1, {New DataGridViewCellEventArgs(0, 2)})
        ' ShowSourceDoc opens its window modelessly, so it is taken as the last open form instead
        ' of through Dialogs.
        Dim voucher As Form = Application.OpenForms.Cast(Of Form).Last()
        Assert.Contains("SLS S1", voucher.Text)
        Dim grid As DataGridView = voucher.Controls(0)
        Assert.Equal({"A100"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("itemcode").Value)))
    End Sub

    <Fact>
    Public Sub PreviewOpensTheReportWindow()
        Dim frm As ICViewLdgr = OpenLedger()
        Assert.Equal({"Data not exist for selected criteria"}, Messages(Sub() frm.cmdPrvw.PerformClick()))
        frm.itemcdfm.Text = "A100"
        frm.cmdShowReport.PerformClick()
        Dim report As Form = Nothing
        Dialogs(Sub() frm.cmdPrvw.PerformClick(), Sub(f)
                                                    report = f
                                                    f.Close()
                                                End Sub)
        Assert.IsType(Of ShowHTMLRpt)(report)
    End Sub

    <Fact>
    Public Sub ExportWritesTheLedgerToAnExcelFile()
        Dim frm As ICViewLdgr = OpenLedger()
        Assert.Equal({"No Data Exist to Export!"}, Messages(Sub() frm.ExportToExcelToolStripMenuItem.PerformClick()))
        frm.itemcdfm.Text = "A100"
        frm.cmdShowReport.PerformClick()
        Assert.Null(Export(frm, "Cancel"))
        Dim html As String = Export(frm)
        Assert.Contains("Item : A100 - Steel pipe", html)
        Assert.Contains(">P2</td>", html)
        ' The last table row holds the totals: in 17, out 3, balance 14, other cells empty.
        Dim totals As String = html.Substring(html.LastIndexOf("<tr"))
        Assert.Equal({"Total : ", "", "", "", "", "17", "", "3", "", "14"},
                     Text.RegularExpressions.Regex.Matches(totals, ">([^<]*)</td>").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
    End Sub

    <Fact>
    Public Sub CloseAndBothExitItemsCloseTheWindow()
        Dim frms As ICViewLdgr() = {OpenLedger(), OpenLedger(), OpenLedger()}
        frms(0).cmdExt.PerformClick()
        frms(1).ExitToolStripMenuItem.PerformClick()
        frms(2).ExitToolStripMenuItem2.PerformClick()
        Assert.True(frms.All(Function(f) f.IsDisposed))
    End Sub

    <Fact>
    Public Sub EnterMovesToTheNextField()
        Dim frm As New ICViewLdgr
        Dim visited As New List(Of String)
        ' The form runs modally, so a timer drives it: each tick records the focused control and
        ' sends Enter; the first tick focuses itemcdfm, the fourth closes.
        Dim ticker As New Timer With {.Interval = 200}
        AddHandler ticker.Tick, Sub()
                                    visited.Add(frm.ActiveControl.Name)
                                    If visited.Count = 1 Then frm.itemcdfm.Focus()
                                    If visited.Count = 4 Then frm.Close() Else SendKeys.Send("{ENTER}")
                                End Sub
        ticker.Start()
        frm.ShowDialog()
        ticker.Dispose()
        ' The first entry is whatever had focus at start.
        Assert.Equal({"datefm", "dateto", "BranchList"}, visited.Skip(1))
    End Sub
End Class
