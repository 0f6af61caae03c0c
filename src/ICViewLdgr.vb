' Shows a stock ledger for one item over a date range and a set of branches, and can recalculate
' the stored cost rates of its transactions. Load sets permission flags, restores the saved date
' range and fills the branch list; the Show button checks the dates, turns the checked branches
' into the shared sbranlist and then calls ShowLedger. ShowLedger runs one query that builds
' opening, receipt and issue rows, adds running balances in memory and binds them to the grid, and
' the navigation buttons change the item code and call it again. Preview and Excel export both use
' ConvertToHtmlFile, which reads the grid, the totals boxes and the shared dates, so they reflect
' the last ShowLedger run. The recalculation replays each item's transactions from the year start
' in date order to keep a moving average cost, writes changed rates back and then regenerates GL
' links for the rows it touched.
Imports System.Data.Odbc
Imports System.Text
Imports MySql.Data.MySqlClient
Imports System.IO
Public Class ICViewLdgr
    ''' <summary>
    ''' Error counter. It is set to zero before ShowLedger runs from Load and before printing or
    ''' recalculating, and those two paths compare it against zero.
    ''' </summary>
    Dim misErrors As Microsoft.VisualBasic.VariantType
    ''' <summary>
    ''' SQL text reused by every handler in turn, so it holds whichever query ran last. The
    ''' recalculation includes it in its error message when an update fails.
    ''' </summary>
    Dim mQuery As String
    ''' <summary>
    ''' Message returned by exec_sql during recalculation; any non-blank text stops the run.
    ''' </summary>
    Dim mErrMessage As String
    ''' <summary>
    ''' Permission flags taken from character positions of sAccess in Load: 1 add, 2 edit, 3 delete,
    ''' 4 print. Only the print flag changes anything on this form (preview button visibility).
    ''' </summary>
    Dim AlowAdd As Boolean
    Dim AlowEdt As Boolean
    Dim AlowDel As Boolean
    Dim AlowPrnt As Boolean
    ''' <summary>
    ''' Result of the last ShowLedger query. Its balance columns are filled in memory, and the grid
    ''' shows its DefaultView.
    ''' </summary>
    Dim dtTable As DataTable
    ''' <summary>
    ''' Code of the item the recalculation loop is working on; also reused by its GL-link pass.
    ''' </summary>
    Dim mitemcode As String
    ''' <summary>
    ''' Export and email flags come from positions 6 and 7 of sAccess; position 5 is not read here.
    ''' </summary>
    Dim AlowExport As Boolean
    Dim AlowEmail As Boolean
    ''' <summary>
    ''' Turns Enter into Tab in text boxes, combo boxes and date pickers, so Enter moves to the next
    ''' field. The key is read from the message's WParam rather than from keyData, and is compared
    ''' without modifier bits. Every other key, and Enter on any other control type, goes to the
    ''' base handler.
    ''' </summary>
    Protected Overloads Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim mkeycode As System.Windows.Forms.Keys
        mkeycode = CType(msg.WParam.ToInt32(), System.Windows.Forms.Keys)
        Select Case mkeycode
            Case Windows.Forms.Keys.Enter
                ' Matching is by the exact runtime type name, upper-cased. A control derived from
                ' TextBox with its own class name does not match and keeps the normal Enter
                ' behaviour. Returning True marks the key as handled, so the base class never sees
                ' it.
                Dim mctrltype As String = Me.ActiveControl.GetType().Name.ToUpper
                If mctrltype = "TextBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True
                ElseIf mctrltype = "ComboBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True
                ElseIf mctrltype = "DateTimePicker".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True
                Else
                    Return MyBase.ProcessCmdKey(msg, keyData)
                End If
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function
    ''' <summary>
    ''' Prepares the form before it is shown: title, permissions, saved dates, branch choices and
    ''' the recalc button. It also shows the ledger at once when an item code arrives through
    ''' sLinkDoc.
    ''' </summary>
    Private Sub ICViewLdgr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim objFile As FileVersionInfo
        Dim ProductVersion As String
        Dim dtable As DataTable
        ' The title shows the menu caption, company, user and the file version of the running
        ' executable.
        objFile = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        ProductVersion = objFile.FileVersion
        Me.Text = sMenudesc & " @ " & sCompName & " (" & sUserId & ") Ver. " & ProductVersion
        ' Mid returns an empty string when the position is past the end of sAccess, so a short
        ' string only turns flags off. For example, "1101" gives add, edit and print true, delete
        ' false, and export and email false because positions 6 and 7 do not exist.
        AlowAdd = (Mid(sAccess, 1, 1) = "1")
        AlowEdt = (Mid(sAccess, 2, 1) = "1")
        AlowDel = (Mid(sAccess, 3, 1) = "1")
        AlowPrnt = (Mid(sAccess, 4, 1) = "1")
        AlowExport = (Mid(sAccess, 6, 1) = "1")
        AlowEmail = (Mid(sAccess, 7, 1) = "1")
        ' The preview button is shown only to users who have the print right.
        cmdPrvw.Visible = AlowPrnt
        ' Because of Resume Next, a missing file, a read failure or text that CDate cannot parse
        ' leaves mdatefm or mdateto at its previous value, and loading continues. The files are
        ' the ones cmdShowReport_Click writes in sDtQuery format.
        On Error Resume Next
        If File.Exists(sStartupPath & "\parameters\datefm.txt") Then
            mdatefm = CDate(File.ReadAllText(sStartupPath & "\parameters\datefm.txt"))
        End If
        If File.Exists(sStartupPath & "\parameters\dateto.txt") Then
            mdateto = CDate(File.ReadAllText(sStartupPath & "\parameters\dateto.txt"))
        End If
        On Error GoTo 0
        ' The pickers show the shared dates, whether they were just restored or carried over from
        ' earlier use.
        datefm.Value = mdateFm
        dateto.Value = mdateto
        BranchList.Enabled = True
        ' The list is cleared first, so item index i lines up with row i of dtbranches. Each entry
        ' reads "code - description", and only the user's own branch (sBranCode) starts checked.
        BranchList.Items.Clear()
        dtable = dtbranches
        For i = 0 To dtable.Rows.Count - 1
            BranchList.Items.Add(dtable.Rows(i).Item("brancode") & " - " & dtable.Rows(i).Item("brandesc"))
            If dtable.Rows(i).Item("brancode") = sBranCode Then
                BranchList.SetItemCheckState(i, CheckState.Checked)
            End If
        Next
        ' With a single branch the list and its All/Default buttons are hidden, but the home
        ' branch stays checked from the loop above, so Show still gets a branch.
        BranchList.Visible = (snoofbranches > 1)
        BranAll.Visible = (snoofbranches > 1)
        BranDefault.Visible = (snoofbranches > 1)
        ' Recalculation is offered only to user types "S" and "A".
        cmdRecalc.Visible = (sUserType = "S" Or sUserType = "A")
        ' A non-blank sLinkDoc pre-fills the item code. Setting the text also fires
        ' itemcdfm_TextChanged, which looks up the description.
        If Len(Trim(sLinkDoc)) <> 0 Then
            itemcdfm.Text = sLinkDoc
        End If
        ' This direct ShowLedger call does not rebuild sbranlist from the check boxes, so it
        ' filters on whatever branch list the shared variable already holds.
        If Len(Trim(itemcdfm.Text)) > 0 Then
            ' ShowLedger and the report header read the shared dates, not the pickers, so the
            ' pickers are copied into them first.
            mdatefm = datefm.Value
            mdateto = dateto.Value
            misErrors = 0
            ShowLedger()
        End If
    End Sub
    ''' <summary>
    ''' Opens the item help list starting from the current code and puts the chosen code in the box.
    ''' The description is then blanked and refilled from the first row GetItems returns, when that
    ''' row has a non-null itemdesc.
    ''' </summary>
    Private Sub h_itemcdfm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles h_itemcdfm.Click
        itemcdfm.Text = HelpShow("itemcode", Me.Name, itemcdfm.Text, "itemcode", sBranCode, "")
        itemcdfm_desc.Text = ""
        Dim dtable As DataTable
        dtable = GetItems(itemcdfm.Text)
        If dtable.Rows.Count > 0 Then
            If IsDBNull(dtable.Rows(0).Item("itemdesc")) Then
            Else
                itemcdfm_desc.Text = Trim(dtable.Rows(0).Item("itemdesc"))
            End If
        End If
        itemcdfm.Focus()
    End Sub
    ''' <summary>
    ''' F2 in the item box does the same lookup as the help button.
    ''' </summary>
    Private Sub itemcdfm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles itemcdfm.KeyDown
        Dim dtable As DataTable
        If e.KeyCode = Keys.F2 Then
            itemcdfm.Text = HelpShow("itemcode", Me.Name, itemcdfm.Text, "itemcode", sBranCode, "")
            itemcdfm_desc.Text = ""
            dtable = GetItems(itemcdfm.Text)
            If dtable.Rows.Count > 0 Then
                If IsDBNull(dtable.Rows(0).Item("itemdesc")) Then
                Else
                    itemcdfm_desc.Text = Trim(dtable.Rows(0).Item("itemdesc"))
                End If
            End If
            itemcdfm.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs the ledger for the chosen dates, branches and item. It saves the dates, enforces the
    ''' day limit and builds sbranlist, falls back to the lowest item with transactions when the box
    ''' is blank, then refreshes the description and calls ShowLedger.
    ''' </summary>
    Private Sub cmdShowReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowReport.Click
        Dim dtatble As DataTable
        Dim dtable As DataTable
        Dim mobj
        Dim i As Integer
        mdateFm = datefm.Value
        mdateto = dateto.Value
        ' The dates are saved in sDtQuery format for the next Load to read back. Write failures,
        ' such as a missing parameters folder, are ignored because of Resume Next.
        On Error Resume Next
        File.WriteAllText(sStartupPath & "\parameters\datefm.txt", Format(mdatefm, sDtQuery))
        File.WriteAllText(sStartupPath & "\parameters\dateto.txt", Format(mdateto, sDtQuery))
        On Error GoTo 0
        If sReportLimitDays <> 0 Then
            ' i counts the days from the from-date to now, both ends included. With
            ' sReportLimitDays = 30 and a from-date 40 days back, DateDiff gives 40 and i becomes
            ' 41, which is over the limit. A limit of 0 turns the check off.
            i = DateDiff(DateInterval.Day, mdateFm, Now)
            i += 1
            If i > sReportLimitDays Then
                ' When the range is too far back, the from-date moves to the earliest day the limit
                ' allows, limit - 1 days before now, and the to-date to 30 days after that. Nothing
                ' is shown until the user presses Show again.
                mdateFm = Now.AddDays((sReportLimitDays - 1) * -1)
                mdateto = DateAdd(DateInterval.Day, 30, mdateFm)
                MsgBox("Please dont use date beyond { " & Format(mdateFm, sDtFormatMMM) & " } ")
                datefm.Value = mdateFm
                dateto.Value = mdateto
                Exit Sub
            End If
        End If
        ' Each checked entry adds its first character, upper-cased, joined by commas. "1 - Main"
        ' and "2 - North" give "1,2", which goes unquoted into every "brancode in(...)" filter.
        ' The result stays in the shared sbranlist, which ShowLedger and the navigation buttons
        ' reuse later.
        sbranlist = ""
        For Each mobj In BranchList.CheckedItems
            If Len(Trim(sbranlist)) <> 0 Then
                sbranlist = sbranlist & ","
            End If
            sbranlist = sbranlist & Strings.Left(UCase(mobj.ToString), 1)
        Next
        ' No checked branch means no filter could be built, so the run stops with a message.
        If Len(Trim(sbranlist)) <= 0 Then
            MsgBox("Invalid Branch Selection!")
            Exit Sub
        End If
        misErrors = 0
        If Len(Trim(itemcdfm.Text)) <= 0 Then
            ' With a blank item box, the lowest item code having non-cancelled stock transactions
            ' in the chosen branches is used.
            mQuery = "Select min(itemcode) as itemcode "
            mQuery = mQuery & "from ictran" & sYearTag & " "
            mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
            If Len(Trim(itemcdfm.Text)) Then
                mQuery = mQuery & "and itemcode between '" & itemcdfm.Text.Replace("'", "''") & "' and '" & itemcdfm.Text.Replace("'", "''") & "' "
            End If
            If Len(Trim(sbranlist)) > 0 Then
                mQuery = mQuery & "and brancode in(" & sbranlist & ") "
            End If
            dtable = getdata(dsnCompType, dsnCompStr, mQuery)
            If dtable.Rows.Count < 1 Then
            Else
                ' MIN over no matching rows still returns one row with a NULL value, which becomes
                ' an empty code here. ShowLedger then gets an empty item code.
                itemcdfm.Text = IIf(IsDBNull(dtable.Rows(0).Item("itemcode")), "", dtable.Rows(0).Item("itemcode"))
            End If
        End If
        ' Reads the description for the code now in the box. If no active item matches, the old
        ' description is left in place.
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count < 1 Then
        Else
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Builds the ledger in a single UNION ALL query. Part seqno 0 gives one opening row per branch
    ''' and location: every transaction before the from-date, plus all "OP" vouchers, signed by
    ''' drcrsign and summed into the In columns. Part 1 lists the period's receipts (drcrsign = 1)
    ''' in the In columns, and part 2 lists the issues (drcrsign = -1) in the Out columns. The loop
    ''' below then fills in the running balances.
    ''' </summary>
    Private Sub ShowLedger()
        Dim dRow As DataRow
        Dim dttotal As Double
        Dim dtdramt As Double
        Me.Cursor = Cursors.AppStarting
        mQuery = "select vochdate,brancode,vochtype,vochno,locacode,locadesc,"
        mQuery = mQuery & "isnull(drqty,0) as DrQty,isnull(dramnt,0) as DrAmnt,isnull(crqty,0) as CrQty,isnull(cramnt,0) as CrAmnt,"
        ' Balance quantity, value and rate come back as placeholders that the loop below
        ' overwrites. 0.0000 gives BalRate a column that can hold four decimal places.
        mQuery = mQuery & "isnull(balqty,0) as BalQty,isnull(balamnt,0) as BalAmnt,0.0000 as BalRate "
        mQuery = mQuery & "from ("
        'As Opening
        mQuery = mQuery & "select a.brancode,a.locacode,c.locadesc,0 as seqno,"
        ' The opening row is dated at the from-date, so it sorts ahead of that day's receipts and
        ' issues.
        mQuery = mQuery & "'" & Format(mdateFm, sDtQuery) & "' as vochdate,'OP' as vochtype,'OPENING' as vochno,"
        ' AsPerSales selects which quantity and value feed the ledger. When it is checked, every
        ' row uses qty and costamnt. When it is unchecked, SLS and CSL rows use qtydsp and
        ' qtydsp*costrate instead. For example, an SLS row with qty 10, qtydsp 8 and costrate 5
        ' counts as 8 and 40 when unchecked, and as 10 and its costamnt when checked.
        If AsPerSales.Checked = True Then
            ' Only the opening multiplies by drcrsign, so earlier issues reduce it. A net negative
            ' opening still appears in the In columns.
            mQuery = mQuery & "sum(abs(isnull(a.qty,0))*a.drcrsign) as drqty,"
        Else
            mQuery = mQuery & "sum((case a.vochtype when 'SLS' then abs(a.qtydsp) "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp) else abs(isnull(a.qty,0)) end)*a.drcrsign) as drqty,"
        End If
        If AsPerSales.Checked = True Then
            mQuery = mQuery & "sum(abs(isnull(a.costamnt,0))*a.drcrsign) as dramnt,"
        Else
            mQuery = mQuery & "sum((case a.vochtype when 'SLS' then abs(a.qtydsp)*a.costrate "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp)*a.costrate else abs(isnull(a.costamnt,0)) end)*a.drcrsign) as dramnt,"
        End If
        ' The opening row never has Out amounts; its whole net value sits in the In columns.
        mQuery = mQuery & "0.0000 as crqty,0.0000 as cramnt,"
        mQuery = mQuery & "0.0000 as balqty,0.0000 as balamnt "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        ' Only non-cancelled rows with stcktran exactly 1 count here, while the item pickers on
        ' this form test stcktran >= 1.
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.stcktran,0)=1 "
        ' "OP" vouchers always go into the opening, whatever their date, and both period parts
        ' exclude them, so none is counted twice.
        mQuery = mQuery & "and ( a.vochtype='OP' or a.vochdate<'" & Format(mdateFm, sDtQuery) & "' ) "
        mQuery = mQuery & "and a.itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If
        ' Val returns 0 for an empty or non-numeric location box, which leaves the location filter
        ' off.
        If Val(locacode.Text) > 0 Then
            mQuery = mQuery & "and a.locacode=" & Val(locacode.Text) & " "
        End If
        ' Grouping gives one opening row per branch and location. A location with no earlier rows
        ' gets no opening row at all.
        mQuery = mQuery & "group by a.brancode,a.locacode,c.locadesc "
        mQuery = mQuery & "union all "
        'As Transaction 
        mQuery = mQuery & "select a.brancode,a.locacode,c.locadesc,1 as seqno,"
        mQuery = mQuery & "a.vochdate,a.vochtype,a.vochno,"
        If AsPerSales.Checked = True Then
            mQuery = mQuery & "(abs(isnull(a.qty,0))),"
        Else
            mQuery = mQuery & "((case a.vochtype when 'SLS' then abs(a.qtydsp) "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp) else abs(isnull(a.qty,0)) end)),"
        End If
        If AsPerSales.Checked = True Then
            mQuery = mQuery & "(abs(isnull(a.costamnt,0))),"
        Else
            mQuery = mQuery & "((case a.vochtype when 'SLS' then abs(a.qtydsp)*a.costrate "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp)*a.costrate else abs(isnull(a.costamnt,0)) end)),"
        End If
        ' The four zeros fill CrQty, CrAmnt, BalQty and BalAmnt, so this part has the same 13
        ' columns as the opening part.
        mQuery = mQuery & "0,0,0,0 "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.stcktran,0)=1 and a.drcrsign=1 "
        mQuery = mQuery & "and a.itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        ' BETWEEN includes both the from-date and the to-date.
        mQuery = mQuery & "and a.vochdate between '" & Format(mdateFm, sDtQuery) & "' and '" & Format(mdateto, sDtQuery) & "' "
        mQuery = mQuery & "and a.vochtype<>'OP' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If
        If Val(locacode.Text) > 0 Then
            mQuery = mQuery & "and a.locacode=" & Val(locacode.Text) & " "
        End If
        mQuery = mQuery & "union all "
        ' Issues: the two zeros fill the In columns, and the absolute quantity and value go into
        ' the Out columns.
        mQuery = mQuery & "select a.brancode,a.locacode,c.locadesc,2 as seqno,"
        mQuery = mQuery & "a.vochdate,a.vochtype,a.vochno,0,0,"
        If AsPerSales.Checked = True Then
            mQuery = mQuery & "(abs(isnull(a.qty,0))),"
        Else
            mQuery = mQuery & "((case a.vochtype when 'SLS' then abs(a.qtydsp) "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp) else abs(isnull(a.qty,0)) end)),"
        End If
        If AsPerSales.Checked = True Then
            mQuery = mQuery & "(abs(isnull(a.costamnt,0))),"
        Else
            mQuery = mQuery & "((case a.vochtype when 'SLS' then abs(a.qtydsp)*a.costrate "
            mQuery = mQuery & "when 'CSL' then abs(a.qtydsp)*a.costrate else abs(isnull(a.costamnt,0)) end)),"
        End If
        ' These zeros fill BalQty and BalAmnt; BalRate is added by the outer select.
        mQuery = mQuery & "0,0 "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.stcktran,0)=1 and a.drcrsign=-1 "
        mQuery = mQuery & "and a.itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        mQuery = mQuery & "and a.vochdate between '" & Format(mdateFm, sDtQuery) & "' and '" & Format(mdateto, sDtQuery) & "' "
        mQuery = mQuery & "and a.vochtype<>'OP' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If
        If Val(locacode.Text) > 0 Then
            mQuery = mQuery & "and a.locacode=" & Val(locacode.Text) & " "
        End If
        mQuery = mQuery & ") dt "
        ' Rows are ordered by date, then branch, then seqno. On any date, a branch's opening comes
        ' first, then its receipts, then its issues, and the running balance follows this order.
        mQuery = mQuery & "order by dt.vochdate,dt.brancode,dt.seqno,dt.vochtype,dt.vochno "

        dtTable = getdata(dsnCompType, dsnCompStr, mQuery)
        ' The totals boxes restart at zero for each run.
        ttrdr.Text = CStr(0)
        ttrcr.Text = CStr(0)
        dttotal = 0 : dtdramt = 0
        ' The running balance covers all selected branches and locations together, in query order.
        ' For example, an opening of 10 units worth 50, then a receipt of 5 worth 30, then an
        ' issue of 3 worth 18 give balances of 10/50, 15/80 and 12/62. The rate column is
        ' Calc_Divide of the value balance by the quantity balance, rounded to 4 places.
        For Each dRow In dtTable.Rows
            If IsDBNull(dRow.Item("drqty")) Then
            Else
                dttotal += Val(dRow.Item("drqty"))
            End If
            dttotal -= IIf(IsDBNull(dRow.Item("crqty")), 0, Val(dRow.Item("crqty")))
            dtdramt += IIf(IsDBNull(dRow.Item("dramnt")), 0, Val(dRow.Item("dramnt")))
            dtdramt -= IIf(IsDBNull(dRow.Item("cramnt")), 0, Val(dRow.Item("cramnt")))
            ' In and out quantity totals build up inside the text boxes. Val reads back the
            ' running figure on each row, and the opening quantity is counted as In.
            ttrdr.Text = Val(ttrdr.Text) + IIf(IsDBNull(dRow.Item("drqty")), 0, Val(dRow.Item("drqty")))
            ttrcr.Text = Val(ttrcr.Text) + IIf(IsDBNull(dRow.Item("crqty")), 0, Val(dRow.Item("crqty")))
            dRow.Item("balqty") = dttotal
            dRow.Item("balamnt") = dtdramt
            dRow.Item("balrate") = Math.Round(Calc_Divide(dtdramt, dttotal), 4)
        Next
        ' AcceptChanges commits the computed balance values, so the table has no pending edits
        ' before it is bound.
        dtTable.AcceptChanges()
        DataGridView1.DataSource = dtTable.DefaultView
        With DataGridView1
            ' The grid is view-only, and several cells can be selected, for example to copy them.
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .ColumnHeadersVisible = True
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .MultiSelect = True
        End With

        With DataGridView1
            .Columns("vochdate").Width = 75
            .Columns("brancode").Width = 35
            .Columns("brancode").HeaderText = "Branch"
            .Columns("vochtype").Width = 35
            .Columns("vochtype").HeaderText = "Type"
            .Columns("vochno").Width = 65
            ' The location code is hidden; the location name is what the user sees.
            ' ConvertToHtmlFile also skips hidden columns.
            .Columns("locacode").Visible = False
            .Columns("locadesc").Width = 125
            .Columns("locadesc").HeaderText = "Location"
            .Columns("drqty").Width = 65
            .Columns("dramnt").Width = 65
            .Columns("crqty").Width = 65
            .Columns("cramnt").Width = 65
            .Columns("balqty").Width = 65
            .Columns("balamnt").Width = 65
            .Columns("drqty").HeaderText = "In-Qty"
            .Columns("dramnt").HeaderText = "In-Value"
            .Columns("crqty").HeaderText = "Out-Qty"
            .Columns("cramnt").HeaderText = "Out-Value"
            .Columns("balqty").HeaderText = "Bal-Qty"
            .Columns("balamnt").HeaderText = "Bal-Value"
            .Columns("balrate").HeaderText = "@Rate"
        End With
        ' Closing quantity equals total In (opening included) minus total Out, the same figure as
        ' the last row's BalQty.
        tclose.Text = Val(ttrdr.Text) - Val(ttrcr.Text)
        Me.Cursor = Cursors.Default
        ' Preview is enabled only when the query returned rows.
        If DataGridView1.RowCount > 0 Then
            cmdPrvw.Enabled = True
        Else
            cmdPrvw.Enabled = False
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Moves to the next lower item code that has stock transactions in the last saved sbranlist,
    ''' then refreshes the description and the ledger. On the lowest item, MAX returns NULL, so the
    ''' box becomes empty and the ledger shows nothing. The order follows the database's string
    ''' collation, not numeric order.
    ''' </summary>
    Private Sub BBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BBack.Click
        Dim dtable As DataTable
        Dim dtatble As DataTable
        mQuery = "Select max(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        mQuery = mQuery & "and itemcode<'" & itemcdfm.Text.Replace("'", "''") & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If
        dtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtable.Rows.Count >= 1 Then
            ' Setting the text also runs itemcdfm_TextChanged, which repeats the description
            ' lookup.
            itemcdfm.Text = IIf(IsDBNull(dtable.Rows(0).Item("itemcode")), "", dtable.Rows(0).Item("itemcode"))
        End If
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Moves to the next higher item code that has stock transactions in the saved branches. At the
    ''' top of the range, MIN returns NULL and the code becomes empty.
    ''' </summary>
    Private Sub BForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BForward.Click
        Dim dtable As DataTable
        Dim dtatble As DataTable
        mQuery = "Select min(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        mQuery = mQuery & "and itemcode>'" & itemcdfm.Text.Replace("'", "''") & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If
        dtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtable.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dtable.Rows(0).Item("itemcode")), "", dtable.Rows(0).Item("itemcode"))
        End If
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Goes to the lowest active code in the item master. It does not check transactions or
    ''' branches, so the item may show an empty ledger.
    ''' </summary>
    Private Sub BFirst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BFirst.Click
        Dim dtable As DataTable
        Dim dtatble As DataTable
        mQuery = "Select min(itemcode) as itemcode from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        dtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtable.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dtable.Rows(0).Item("itemcode")), "", dtable.Rows(0).Item("itemcode"))
        End If
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Goes to the highest item code that has stock transactions in the saved branch list.
    ''' </summary>
    Private Sub BLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BLast.Click
        Dim dtable As DataTable
        Dim dtatble As DataTable
        mQuery = "Select max(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If
        dtable = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtable.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dtable.Rows(0).Item("itemcode")), "", dtable.Rows(0).Item("itemcode"))
        End If
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Refreshes the description when focus leaves the item box. An unknown code leaves the
    ''' previous description showing.
    ''' </summary>
    Private Sub itemcdfm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles itemcdfm.LostFocus
        Dim dtatble As DataTable
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count < 1 Then
        Else
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
    End Sub
    ''' <summary>
    ''' Runs a database lookup on every change to the box, including each keystroke and every time
    ''' code sets the text (navigation, Load and each item of the recalculation loop).
    ''' </summary>
    Private Sub itemcdfm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles itemcdfm.TextChanged
        Dim dtatble As DataTable
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & itemcdfm.Text.Replace("'", "''") & "' "
        dtatble = getdata(dsnCompType, dsnCompStr, mQuery)
        If dtatble.Rows.Count < 1 Then
        Else
            itemcdfm_desc.Text = IIf(IsDBNull(dtatble.Rows(0).Item("itemdesc")), "", dtatble.Rows(0).Item("itemdesc"))
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a row opens that row's voucher through ShowSourceDoc, passing branch, type
    ''' and number. Null cells become 0 or empty, and a row with a blank voucher number opens
    ''' nothing. A header click has RowIndex -1 and is ignored.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If DataGridView1.RowCount > 0 Then
            Dim mbrancode As Integer
            If e.RowIndex >= 0 Then
                Dim mvochtype As String, mvochno As String
                mbrancode = 0 : mvochtype = "" : mvochno = ""
                With DataGridView1
                    If IsDBNull(.Rows(e.RowIndex).Cells("brancode").Value) Then
                    Else
                        mbrancode = .Rows(e.RowIndex).Cells("brancode").Value
                    End If
                    If IsDBNull(.Rows(e.RowIndex).Cells("vochtype").Value) Then
                    Else
                        mvochtype = .Rows(e.RowIndex).Cells("vochtype").Value
                    End If
                    If IsDBNull(.Rows(e.RowIndex).Cells("vochno").Value) Then
                    Else
                        mvochno = .Rows(e.RowIndex).Cells("vochno").Value
                    End If
                End With
                If Len(Trim(mvochno)) > 0 Then
                    ShowSourceDoc(mbrancode, mvochtype, mvochno)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Preview passes output mode 1 to RefrPrnt.
    ''' </summary>
    Private Sub cmdPrvw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw.Click
        RefrPrnt(1)
    End Sub
    Private Sub cmdPrnt_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RefrPrnt(2)
    End Sub
    ''' <summary>
    ''' Renders the current grid through ConvertToHtmlFile and shows it in the HTML report form as a
    ''' modal dialog. The form is disposed once the dialog closes. An empty grid gets a message
    ''' instead.
    ''' </summary>
    Private Sub RefrPrnt(ByVal destout As Integer)
        Dim sHtmlData As String
        misErrors = 0
        If misErrors > 0 Then
            Exit Sub
        End If
        Me.Cursor = Cursors.Default
        If DataGridView1.Rows.Count <= 0 Then
            Me.Cursor = Cursors.Default
            MsgBox("Data not exist for selected criteria")
            Exit Sub
        End If
        Me.Cursor = Cursors.Default
        sHtmlData = ConvertToHtmlFile()
        Me.Cursor = Cursors.Default
        Dim FrmBrowser As New ShowHTMLRpt
        With FrmBrowser
            .WebBrowser1.DocumentText = sHtmlData
            .ShowDialog()
            .Dispose()
        End With
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Puts the cursor back to default when the form is disposed.
    ''' </summary>
    Private Sub ICViewLdgr_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub itemcdfm_desc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Writes the same HTML as the preview, with grid rows, totals and the period from the shared
    ''' dates, to the chosen .xls file. Cancelling the dialog writes nothing.
    ''' </summary>
    Private Sub ExportToExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportToExcelToolStripMenuItem.Click
        If DataGridView1.Rows.Count <= 0 Then
            MsgBox("No Data Exist to Export!")
            Exit Sub
        End If
        ' Excel opens the HTML table of the preview when it is saved as .xls.
        Dim dlgSave As New SaveFileDialog
        dlgSave.Filter = "Excel Files (*.xls)|*.xls"
        dlgSave.DefaultExt = "xls"
        If dlgSave.ShowDialog() = DialogResult.OK Then
            File.WriteAllText(dlgSave.FileName, ConvertToHtmlFile())
        End If
    End Sub
    Private Sub ExitToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem2.Click
        Me.Close()
    End Sub
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Checks every branch in the list; sbranlist only changes on the next Show click.
    ''' </summary>
    Private Sub BranAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BranAll.Click
        Dim i As Integer
        BranchList.ClearSelected()
        For i = 0 To BranchList.Items.Count - 1
            BranchList.SetItemCheckState(i, CheckState.Checked)
        Next
    End Sub
    ''' <summary>
    ''' Checks only the entries whose first character, read with Val, equals sBranCode, and unchecks
    ''' the rest. An entry starting with a non-digit reads as 0.
    ''' </summary>
    Private Sub BranDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BranDefault.Click
        Dim i As Integer
        BranchList.ClearSelected()
        For i = 0 To BranchList.Items.Count - 1
            BranchList.SelectedItem = i
            If Val(Strings.Left(UCase(BranchList.Items.Item(i).ToString), 1)) = sBranCode Then
                BranchList.SetItemCheckState(i, CheckState.Checked)
            Else
                BranchList.SetItemCheckState(i, CheckState.Unchecked)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Recalculates moving-average cost rates from the year start for the items GetItems returns
    ''' for the code in the box. For each item, transactions are replayed in date order with
    ''' receipts before issues; changed costrate (and, for issues, costamnt) values are written
    ''' back, stamped with calccost = 1 and today's costdate. A second pass regenerates GL links for
    ''' those vouchers, and the ledger is then shown again.
    ''' </summary>
    Private Sub cmdRecalc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRecalc.Click
        Dim dtable As DataTable
        Dim dtatble As DataTable
        Dim dtQuery As String
        Dim mUserResp As Microsoft.VisualBasic.VariantType
        Dim i As Integer, micnt As Integer, mnoofbrn As Integer
        Dim avgcostprc As Decimal
        Dim mLastpurrate As Double
        ' A blank item code stops here, before any confirmation is asked.
        If Len(Trim(itemcdfm.Text)) <= 0 Then
            Exit Sub
        End If
        misErrors = 0
        If misErrors > 0 Then
            Exit Sub
        End If
        ' The user must confirm, because the run changes stored transaction rows.
        mUserResp = MsgBox("Are You Sure, Start Recalculate Process?", vbYesNo, "Question")
        If mUserResp <> vbYes Then
            Exit Sub
        End If
        Me.Cursor = Cursors.AppStarting
        ' These are the shared period dates also read by ShowLedger and the report header. After
        ' this runs, the refresh at the end shows year start to today, even though the date pickers
        ' still show the user's range.
        mdateFm = CDate(Format(sYearFrom, sDTDefaultFMT))
        mdateto = CDate(Format(Now, sDTDefaultFMT))
        Dim avgqty As Decimal
        Dim avgamt As Decimal
        avgqty = 0.00 : avgamt = 0.00
        Dim mitemrate As Double
        ' Each row returned by GetItems is one item to process in turn.
        dtatble = GetItems(itemcdfm.Text)
        For i = 0 To dtatble.Rows.Count - 1
            mitemcode = dtatble.Rows(i).Item("itemcode")
            ' The item box and its description act as a progress display. The description shows
            ' "index / total", with the index starting at 0. DoEvents repaints the form and also
            ' lets other clicks run while the loop is still working.
            itemcdfm.Text = mitemcode
            itemcdfm_desc.Text = Trim(Str(i)) & " / " & Trim(Str(dtatble.Rows.Count))
            Application.DoEvents()
            ' The item master's propcostrate is the last fallback rate, used when neither the
            ' running average nor the previous rate is positive.
            dtQuery = "select isnull(propcostrate,0) as propcostrate from icitems" & sYearTag & " where itemcode='" & SqlText(mitemcode) & "' "
            mitemrate = Val(getitem(dsnCompType, dsnCompStr, dtQuery))
            avgqty = 0.00 : avgamt = 0.00
            ' Counts the item's stock transactions since the year start; an item with none is
            ' skipped.
            mQuery = "select COUNT(*) as cnt "
            mQuery = mQuery & "from ictran" & sYearTag & " a "
            mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode='" & SqlText(mitemcode) & "' "
            mQuery = mQuery & "and a.vochdate>='" & Format(mdateFm, sDtQuery) & "' "
            mQuery = mQuery & "and isnull(a.stcktran,0)>=1 "
            dtable = getdata(dsnCompType, dsnCompStr, mQuery)
            If dtable.Rows.Count <= 0 Then
            ElseIf IsDBNull(dtable.Rows(0).Item("cnt")) Then
            Else
                avgqty = Val(dtable.Rows(0).Item("cnt"))
            End If
            Application.DoEvents()
            If avgqty > 0 Then
                ' The queries inside this loop have no branch filter, so each pass over a non-null
                ' branch row reads and replays the item's rows for all branches.
                For mnoofbrn = 0 To dtbranches.Rows.Count - 1
                    If IsDBNull(dtbranches.Rows(mnoofbrn).Item("brancode")) Then
                        Continue For
                    End If
                    avgcostprc = 0.00
                    mQuery = "select a.* from ictran" & sYearTag & " a "
                    mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode='" & SqlText(mitemcode) & "' "
                    mQuery = mQuery & "and isnull(a.stcktran,0)>=1 "
                    mQuery = mQuery & "and a.vochdate<'" & Format(mdateFm, sDtQuery) & "' "
                    mQuery = mQuery & "order by a.vochdate,a.brancode,a.vochtype,a.vochno "
                    dtable = getdata(dsnCompType, dsnCompStr, mQuery)
                    If dtable.Rows.Count <= 0 Then
                    ElseIf IsDBNull(dtable.Rows(dtable.Rows.Count - 1).Item("itemcode")) Then
                    ElseIf IsDBNull(dtable.Rows(dtable.Rows.Count - 1).Item("costrate")) Then
                    Else
                        avgcostprc = Val(dtable.Rows(dtable.Rows.Count - 1).Item("costrate"))
                    End If
                    ' The running quantity, value and previous rate start at zero for each pass.
                    avgqty = 0.00 : avgamt = 0.00
                    mLastpurrate = 0.00
                    avgcostprc = 0.00
                    ' seqno 1 holds receipts (drcrsign >= 1) and seqno 2 everything else. Sorting
                    ' by date and then seqno means a day's issues are costed at the average after
                    ' that day's receipts.
                    mQuery = "select * from ("
                    mQuery = mQuery & "select 1 as seqno,a.*,0.0000 as ischanged "
                    mQuery = mQuery & "from ictran" & sYearTag & " a "
                    mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode='" & SqlText(mitemcode) & "' "
                    mQuery = mQuery & "and a.vochdate>='" & Format(mdateFm, sDtQuery) & "' "
                    mQuery = mQuery & "and isnull(a.stcktran,0)>=1 and isnull(a.drcrsign,0)>=1 "
                    mQuery = mQuery & "union all "
                    mQuery = mQuery & "select 2 as seqno,a.*,0.0000 as ischanged "
                    mQuery = mQuery & "from ictran" & sYearTag & " a "
                    mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.itemcode='" & SqlText(mitemcode) & "' "
                    mQuery = mQuery & "and a.vochdate>='" & Format(mdateFm, sDtQuery) & "' "
                    mQuery = mQuery & "and isnull(a.stcktran,0)>=1 and isnull(a.drcrsign,0)<1"
                    mQuery = mQuery & ") dt order by dt.vochdate,dt.seqno,dt.brancode,dt.vochtype,dt.vochno "

                    dtable = getdata(dsnCompType, dsnCompStr, mQuery)
                    For micnt = 0 To dtable.Rows.Count - 1
                        If IsDBNull(dtable.Rows(micnt).Item("itemcode")) Then
                            Continue For
                        End If
                        ' Receipt-type vouchers (OP, INT, PUR, IMP, PRT, ADJ) add their own
                        ' quantity and costamnt, signed by drcrsign, and then recompute the
                        ' average. Issue-type vouchers (SRT, SLS, CSL, CSR) are valued at the
                        ' average before the row, and both costamnt and costrate are rewritten.
                        ' Any other type is skipped and leaves the totals unchanged.
                        Select Case UCase(dtable.Rows(micnt).Item("vochtype"))
                            Case "OP"
                                ' The previous positive rate is kept before recomputing. Fallback
                                ' order: the new average, then that previous rate, then
                                ' propcostrate. Any result of zero or less moves to the next
                                ' choice.
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                ' Example: PUR of 10 units with costamnt 100 on empty stock gives
                                ' quantity 10, value 100 and rate 10.
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    ' The update targets one transaction line by branch, item,
                                    ' voucher type, voucher number and tranno. Today's costdate is
                                    ' what the GL-link pass searches for later. When exec_sql
                                    ' returns a message, it is shown with the query and the run
                                    ' stops; rows already updated stay changed.
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "INT"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "PUR"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "IMP"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "PRT"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "ADJ"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Abs(Val(dtable.Rows(micnt).Item("costamnt"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Then
                                    mQuery = "update ictran" & sYearTag & " set costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "SRT"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                ' For issues, value leaves at the average held before this row,
                                ' rounded to 2 places, and drcrsign sets the direction.
                                avgamt += Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2)
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Or Val(dtable.Rows(micnt).Item("costamnt")) <> avgamt Then
                                    mQuery = "update ictran" & sYearTag & " set costamnt=" & Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2) & ",costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "SLS"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                ' Continuing the example: SLS of 4 units with drcrsign -1 at rate
                                ' 10 adds round(-4 × 10, 2) = -40. Stock becomes 6 units worth 60,
                                ' so the rate stays at 10, and the row's costamnt is rewritten as
                                ' -40.
                                avgamt += Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2)
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Or Val(dtable.Rows(micnt).Item("costamnt")) <> avgamt Then
                                    mQuery = "update ictran" & sYearTag & " set costamnt=" & Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2) & ",costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "CSL"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2)
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Or Val(dtable.Rows(micnt).Item("costamnt")) <> avgamt Then
                                    mQuery = "update ictran" & sYearTag & " set costamnt=" & Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2) & ",costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case "CSR"
                                If avgcostprc <> 0 Then
                                    mLastpurrate = avgcostprc
                                End If
                                avgqty += Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign"))
                                avgamt += Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2)
                                avgcostprc = Calc_Divide(avgamt, avgqty)
                                If avgcostprc <= 0 Then avgcostprc = mLastpurrate
                                If avgcostprc <= 0 Then avgcostprc = mitemrate
                                If Val(dtable.Rows(micnt).Item("costrate")) <> avgcostprc Or Val(dtable.Rows(micnt).Item("costamnt")) <> avgamt Then
                                    mQuery = "update ictran" & sYearTag & " set costamnt=" & Math.Round(Math.Abs(Val(dtable.Rows(micnt).Item("qty"))) * Val(dtable.Rows(micnt).Item("drcrsign")) * avgcostprc, 2) & ",costrate=" & avgcostprc & ",calccost=1,costdate='" & Format(Now, sDtQuery) & "' "
                                    mQuery = mQuery & "where brancode=" & Val(dtable.Rows(micnt).Item("brancode")) & " and itemcode='" & SqlText(mitemcode) & "' "
                                    mQuery = mQuery & "and vochtype='" & SqlText(dtable.Rows(micnt).Item("vochtype")) & "' "
                                    mQuery = mQuery & "and vochno='" & SqlText(dtable.Rows(micnt).Item("vochno")) & "' "
                                    mQuery = mQuery & "and tranno=" & Val(dtable.Rows(micnt).Item("tranno")) & " "
                                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                                    If Len(Trim(mErrMessage)) > 0 Then
                                        MsgBox(mErrMessage & " - " & mQuery)
                                        Exit Sub
                                    End If
                                End If
                            Case Else
                        End Select
                    Next micnt
                Next mnoofbrn
            End If
            ' DoEvents keeps the window responsive between items.
            Application.DoEvents()
        Next i
        ' Vouchers are found again through a costdate that contains today's date, item by item, so
        ' every item processed by the loop gets its vouchers' GL links regenerated.
        For micnt = 0 To dtatble.Rows.Count - 1
            mitemcode = dtatble.Rows(micnt).Item("itemcode")
            ' The costdate match is a LIKE on today's formatted date. Vouchers recalculated
            ' earlier today by another run are picked up as well.
            mQuery = "select distinct brancode,vochtype,vochno from ictran" & sYearTag & " where costdate like '%" & Format(Now, sDtQuery) & "%' "
            mQuery = mQuery & "and itemcode='" & SqlText(mitemcode) & "' "
            mQuery = mQuery & "order by brancode,vochtype,vochno "
            dtable = getdata(dsnCompType, dsnCompStr, mQuery)
            For i = 0 To dtable.Rows.Count - 1
                ' GL links are regenerated once for each distinct branch, voucher type and number
                ' found.
                GenrGLLink(dtable.Rows(i).Item("brancode"), dtable.Rows(i).Item("vochtype"), dtable.Rows(i).Item("vochno"))
            Next
        Next micnt
        Me.Cursor = Cursors.Default
        MsgBox("Recalcualte Done...!")
        ' The refresh uses the year-start-to-today dates and the last item code the loop put in
        ' the box.
        ShowLedger()
    End Sub
    ''' <summary>
    ''' Turns a value into text for a SQL literal by doubling single quotes, so "O'Neil" becomes
    ''' "O''Neil". A null value converts to an empty string.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
    End Sub
    Private Sub cmdXLS_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DataGridView1.Rows.Count <= 0 Then
            MsgBox("No Data Exist to Export!")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Builds the report HTML from the grid's visible columns, plus a header with company, period
    ''' and item. A column whose name contains "DATE" is formatted dd-MM-yyyy. Right-aligned grid
    ''' columns stay right-aligned, and others are left-aligned. Null or blank cells become
    ''' &amp;nbsp so the borders still draw.
    ''' </summary>
    Private Function ConvertToHtmlFile() As String
        Dim sh As New System.Text.StringBuilder
        Dim rowcount As Integer, colcount As Integer
        sh.Append("<html xmlns='http://www.w3.org/1999/xhtml'>")
        sh.Append("<head>")
        sh.Append("<title>")
        sh.Append("</title>")
        sh.Append("<style>")
        sh.Append("p.ex1 {")
        sh.Append("padding-bottom: 25px;")
        sh.Append("}")
        sh.Append("</style>")
        sh.Append("</head>")
        sh.Append("<body>")
        sh.Append("<br />")
        ' The header shows the print company name, the period from the shared dates (not the
        ' pickers) and the item's code and description.
        sh.Append("<center><h1>" & scompnameprint & "</center></h1>")
        sh.Append("<center><h3>Stock Ledger</center></h3>")
        sh.Append("<center><h3>For the Period : " & Format(mdateFm, sDTDefaultFMT) & " - " & Format(mdateto, sDTDefaultFMT) & "</center></h3>")
        sh.Append("<br />")
        sh.Append("<center><h3>Item : " & itemcdfm.Text & " - " & itemcdfm_desc.Text & "</center></h3>")
        sh.Append("<br />")
        sh.Append("<p class='ex1'>")
        sh.Append("<table width='100%' align='center' border='1px' cellpadding='5' cellspacing='0' ")
        sh.Append("style='border: solid 1px blue; font-size: x-small;'>")
        sh.Append("<tr align='center' valign='top'>")
        ' The header row uses the grid's header texts, so renamed headers such as In-Qty appear in
        ' the report.
        For colcount = 0 To DataGridView1.Columns.Count - 1
            If DataGridView1.Columns(colcount).Visible = True Then
                sh.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
                sh.Append(DataGridView1.Columns(colcount).HeaderText)
                sh.Append("</td>")
            End If
        Next
        sh.Append("</tr>")
        For rowcount = 0 To DataGridView1.Rows.Count - 1
            sh.Append("<tr align='left' valign='top'>")
            For colcount = 0 To DataGridView1.Columns.Count - 1
                If DataGridView1.Columns(colcount).Visible = True Then
                    If DataGridView1.Columns(colcount).Name.ToUpper.Contains("DATE") = True Then
                        sh.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
                        If IsDBNull(DataGridView1.Rows(rowcount).Cells(colcount).Value) Then
                            sh.Append("&nbsp")
                        ElseIf Len(Trim(DataGridView1.Rows(rowcount).Cells(colcount).Value)) <= 0 Then
                            sh.Append("&nbsp")
                        Else
                            sh.Append(Format(DataGridView1.Rows(rowcount).Cells(colcount).Value, "dd-MM-yyyy"))
                        End If
                        sh.Append("</td>")
                    Else
                        If DataGridView1.Columns(colcount).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then
                            sh.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
                            If IsDBNull(DataGridView1.Rows(rowcount).Cells(colcount).Value) Then
                                sh.Append("&nbsp")
                            ElseIf Len(Trim(DataGridView1.Rows(rowcount).Cells(colcount).Value)) <= 0 Then
                                sh.Append("&nbsp")
                            Else
                                sh.Append(DataGridView1.Rows(rowcount).Cells(colcount).Value)
                            End If
                            sh.Append("</td>")
                        Else
                            sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
                            If IsDBNull(DataGridView1.Rows(rowcount).Cells(colcount).Value) Then
                                sh.Append("&nbsp")
                            ElseIf Len(Trim(DataGridView1.Rows(rowcount).Cells(colcount).Value)) <= 0 Then
                                sh.Append("&nbsp")
                            Else
                                sh.Append(DataGridView1.Rows(rowcount).Cells(colcount).Value)
                            End If
                            sh.Append("</td>")
                        End If
                    End If
                End If
            Next
            sh.Append("</tr>")
        Next
        ' The totals row has ten fixed cells, matched to the visible columns in their current
        ' order: "Total" under the date, blanks under branch, type, number and location, In total
        ' under In-Qty, blank, Out total under Out-Qty, blank, and the closing quantity under
        ' Bal-Qty. Changing the visible columns moves these totals.
        sh.Append("<tr align='center' valign='top'>")
        sh.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        sh.Append("Total : ")
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append(ttrdr.Text)
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='center' valign='top' style='border: solid 1px black;'>")
        sh.Append(ttrcr.Text)
        sh.Append("</td>")
        sh.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sh.Append("</td>")
        sh.Append("<td align='right' valign='top' style='border: solid 1px black;'>")
        sh.Append(tclose.Text)
        sh.Append("</td>")
        sh.Append("</tr>")
        sh.Append("</table>")
        sh.Append("</p>")
        sh.Append("</body>")
        sh.Append("</html>")
        ConvertToHtmlFile = sh.ToString
    End Function
    ''' <summary>
    ''' Mode 3 is the value passed to RefrPrnt from this handler.
    ''' </summary>
    Private Sub cmdprnt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefrPrnt(3)
    End Sub
    Private Sub locacode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles locacode.TextChanged

    End Sub
    Private Sub Label6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label6.Click

    End Sub
    ''' <summary>
    ''' Opens location help for the user's home branch and puts the chosen code in the location box.
    ''' ShowLedger filters on it when its value is above zero.
    ''' </summary>
    Private Sub h_locacode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles h_locacode.Click
        locacode.Text = HelpShow("locacode", Me.Name, locacode.Text, "brandcode", sBranCode, "")
        locacode.Focus()
    End Sub
    Private Sub locacode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles locacode.KeyDown
        ' F2 in the location box does the same lookup as the help button.
        If e.KeyCode = Keys.F2 Then
            locacode.Text = HelpShow("locacode", Me.Name, locacode.Text, "brandcode", sBranCode, "")
            locacode.Focus()
        End If
    End Sub
End Class
