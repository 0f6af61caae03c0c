''' <summary>
''' GenrGLLink and RemoveGLLink on voucher V1 of branch 1, one family of types at a time.
''' </summary>
Public Class GLLinkTests
    Inherits SeededTest

    ''' <summary>
    ''' Voucher V1: its header and item lines (A100, then B200), each line given as net amount,
    ''' amount and cost.
    ''' </summary>
    Private Sub Voucher(ByVal vochtype As String, ByVal ParamArray amounts() As Decimal)
        ' The header supplies the values the assertions expect from it: CUST is the counter
        ' account of item rows, Ali shows up as "Vendor: Ali" in remarks and R9 is the refno of
        ' every link row.
        Insert("glmast", "brancode,vochtype,vochno,vochdate,corrcode,prtyname,refno", 1, vochtype, "V1", #6/1/2026#, "CUST", "Ali", "R9")
        ' Each triple (net amount, amount, cost) becomes one ictran line numbered i \ 3 + 1; the
        ' item array holds two codes, so at most six amounts can be passed.
        For i As Integer = 0 To amounts.Length - 1 Step 3
            Insert("ictran", "brancode,vochtype,vochno,vochdate,tranno,itemcode,netamnt,amount,costamnt",
                   1, vochtype, "V1", #6/1/2026#, i \ 3 + 1, {"A100", "B200"}(i \ 3), amounts(i), amounts(i + 1), amounts(i + 2))
        Next
    End Sub

    ''' <summary>
    ''' The voucher's live link rows after GenrGLLink.
    ''' </summary>
    Private Function Links(ByVal vochtype As String) As List(Of String)
        ' GenrGLLink must raise no message box; only rows with iscancel = 0 come back, ordered by
        ' tranno then debit account, each joined with "|" in the select's column order.
        Assert.Empty(Messages(Sub() GenrGLLink(1, vochtype, "V1")))
        Return Lines("select tranno,dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,refno from gltranlink where vochtype=? and vochno=? and iscancel=0 order by tranno,dracctcode", vochtype, "V1")
    End Function

    <Fact>
    Public Sub ConsumptionAndAdjustmentPostOneSummedRow()
        ' Accounts come from icitemctrl row C1 seeded by Setup: purccode P100, conscode C200,
        ' salecode S300, commcode M400. DSP's costs 50 and -20 are expected as one row of 70,
        ' ADJ's 30 and -10 as 40, and RET's 30 posts the other way round.
        Voucher("DSP", 0, 0, 50, 0, 0, -20)
        Voucher("RET", 0, 0, 30)
        Voucher("ADJ", 0, 0, 30, 0, 0, -10)
        ' All three remark columns carry the same text, trailing space included, and refno comes
        ' from the header.
        Assert.Equal({"1|C200|P100|70.00|70.00|TO RECORD CONSUMPTION |TO RECORD CONSUMPTION |TO RECORD CONSUMPTION |R9"}, Links("DSP"))
        Assert.Equal({"1|P100|C200|30.00|30.00|TO RECORD CONSUMPTION |TO RECORD CONSUMPTION |TO RECORD CONSUMPTION |R9"}, Links("RET"))
        Assert.Equal({"1|C200|P100|40.00|40.00|TO RECORD ADJUSTMENT |TO RECORD ADJUSTMENT |TO RECORD ADJUSTMENT |R9"}, Links("ADJ"))
    End Sub

    <Fact>
    Public Sub ImportPostsOneSidedRows()
        ' Net amount 100 and amount 90 give two one-sided rows on tranno 1: P100 debited 100 and
        ' CUST credited 90; the empty debit account sorts first.
        Voucher("IMP", 100, 90, 0)
        ' An ACCOUNTS line for FRT adds the 10 credit that balances the 100 debit against the 90
        ' credit.
        Insert("ictran", "brancode,vochtype,vochno,vochdate,tranno,trantype,acctcode,amount", 1, "IMP", "V1", #6/1/2026#, 2, "ACCOUNTS", "FRT", 10)
        Assert.Equal({"1||CUST|0.00|90.00||Purchased Item: Steel pipe Vendor: Ali||R9",
                      "1|P100||100.00|0.00|Purchased Item: Steel pipe Vendor: Ali|||R9",
                      "2||FRT|0.00|10.00||Import Purchased Vendor: Ali||R9"}, Links("IMP"))
    End Sub

    <Fact>
    Public Sub PurchasesAndReturnsPostPerLine()
        ' Each purchase line posts its own row at its net amount, with its item's description from
        ' icitems in both remarks.
        Voucher("PUR", 66, 0, 0, 20, 0, 0)
        Voucher("PRT", 12, 0, 0)
        Assert.Equal({"1|P100|CUST|66.00|66.00|Purchased Item: Steel pipe Vendor: Ali|Purchased Item: Steel pipe Vendor: Ali|TO RECORD PURCHASES |R9",
                      "2|P100|CUST|20.00|20.00|Purchased Item: Copper wire Vendor: Ali|Purchased Item: Copper wire Vendor: Ali|TO RECORD PURCHASES |R9"}, Links("PUR"))
        ' A return swaps the accounts and says "Purchased Returned" but keeps the purchases text
        ' in drremarksm.
        Assert.Equal({"1|CUST|P100|12.00|12.00|Purchased Returned Item: Steel pipe Vendor: Ali|Purchased Returned Item: Steel pipe Vendor: Ali|TO RECORD PURCHASES |R9"}, Links("PRT"))
    End Sub

    <Fact>
    Public Sub SalesPostItemsChargesCollectionsCommissionAndCogs()
        Voucher("SLS", 150, 0, -33)
        ' No where clause, so every glmast row is updated; only this SLS voucher exists.
        Exec("update glmast set cartcode=?,cartamnt=?,adjcode=?,adjamnt=?,cashcode=?,collcash=?,cardcd=?,collcard=?,spercode=?,commcode2=?,commamnt2=?",
             "CART", 5, "ADJ", -0.25, "CASH", 100, "CARD", 20, "SP1", "COM2", 4)
        Exec("update ictran set commamnt=? where vochno=?", 3, "V1")
        ' Item rows keep tranno 1: COGS drops the cost's sign (-33 posts as 33), and the line's
        ' commamnt 3 debits M400 against spercode SP1. Header amounts take fixed numbers: 101
        ' cartage, 105 the adjustment -0.25 posted as 0.25, 106 cash, 108 card, 109 COM2 credited
        ' against 370003.
        Assert.Equal({"1|C200|P100|33.00|33.00|To Record COGS Item: Steel pipe Vendor: Ali|To Record COGS Item: Steel pipe Vendor: Ali|TO RECORD SALES |R9",
                      "1|CUST|S300|150.00|150.00|Sold Item: Steel pipe Vendor: Ali|Sold Item: Steel pipe Vendor: Ali|TO RECORD SALES |R9",
                      "1|M400|SP1|3.00|3.00|To Record Commission Item: Steel pipe Vendor: Ali|To Record Commission Item: Steel pipe Vendor: Ali|TO RECORD SALES |R9",
                      "101|CUST|CART|5.00|5.00|To Record Cartage Expenses|To Record Cartage Expenses|TO RECORD SALES |R9",
                      "105|ADJ|CUST|0.25|0.25|To Record Rounding Adjustment|To Record Rounding Adjustment|TO RECORD SALES |R9",
                      "106|CASH|CUST|100.00|100.00|To Record Cash Collection|To Record Cash Collection|TO RECORD SALES |R9",
                      "108|CARD|CUST|20.00|20.00|To Record Collection via Debit/Credit Card|To Record Collection via Debit/Credit Card|TO RECORD SALES |R9",
                      "109|370003|COM2|4.00|4.00|To Record Commission Payable|To Record Commission Payable|TO RECORD SALES |R9"}, Links("SLS"))
    End Sub

    <Fact>
    Public Sub SalesReturnsSwapTheAccounts()
        Voucher("SRT", 40, 0, 11)
        Exec("update glmast set plumbcode=?,plumbchgs=?,adjcode=?,adjamnt=?,cheqcode=?,collcheq=?,spercode=?,commcode2=?,commamnt2=?",
             "PLMB", 2, "ADJ", 0.5, "CHQ", 38, "SP1", "COM2", 1)
        ' Returns reverse the sales and COGS rows; the positive adjustment 0.5 is numbered 104 yet
        ' still debits ADJ, the cheque credits CHQ, COM2 is debited, and with no commamnt no M400
        ' row appears.
        Assert.Equal({"1|P100|C200|11.00|11.00|To Record COGS Item: Steel pipe Vendor: Ali|To Record COGS Item: Steel pipe Vendor: Ali|TO RECORD SALES RETURNS |R9",
                      "1|S300|CUST|40.00|40.00|Sold Returned Item: Steel pipe Vendor: Ali|Sold Returned Item: Steel pipe Vendor: Ali|TO RECORD SALES RETURNS |R9",
                      "102|PLMB|CUST|2.00|2.00|To Record Plumbering Expenses|To Record Plumbering Expenses|TO RECORD SALES RETURNS |R9",
                      "104|ADJ|CUST|0.50|0.50|To Record Rounding Adjustment|To Record Rounding Adjustment|TO RECORD SALES RETURNS |R9",
                      "107|CUST|CHQ|38.00|38.00|To Record Cheque Collection|To Record Cheque Collection|TO RECORD SALES RETURNS |R9",
                      "109|COM2|370003|1.00|1.00|To Record Commission Payable|To Record Commission Payable|TO RECORD SALES RETURNS |R9"}, Links("SRT"))
    End Sub

    <Fact>
    Public Sub HrVouchersPostEmployeeRows()
        Insert("hrtran", "brancode,vochtype,vochno,vochdate,empcode,corrcode,advamnt,loanamnt,netpay,remarks,bremarks,cheqno",
               1, "HRADV", "V1", #6/1/2026#, "E1", "BANK", 300, 0, 0, "Advance", "Bank advance", "Q1",
               1, "HRLOAN", "V1", #6/1/2026#, "E1", "BANK", 0, 500, 0, "Loan", "Bank loan", "Q2",
               1, "HRPRL", "V1", #6/1/2026#, "E1", "", 0, 0, 900, "", "", "",
               1, "HRPRL", "V1", #6/1/2026#, "E1", "", 0, 0, 100, "", "", "",
               1, "HRPRL", "V1", #6/1/2026#, "E2", "", 0, 0, 0, "", "", "")
        ' Advances and loans debit the employee and credit corrcode, with remarks and bremarks as
        ' the two remarks and cheqno as refno.
        Assert.Equal({"1|E1|BANK|300.00|300.00|Advance|Bank advance||Q1"}, Links("HRADV"))
        Assert.Equal({"1|E1|BANK|500.00|500.00|Loan|Bank loan||Q2"}, Links("HRLOAN"))
        ' Payroll lines of one employee add into one row, 900 + 100 = 1000, debiting 410024; E2's
        ' zero net pay gives no row.
        Assert.Equal({"1|410024|E1|1000.00|1000.00|TO RECORD SALARY PAYABLE |TO RECORD SALARY PAYABLE ||"}, Links("HRPRL"))
    End Sub

    <Fact>
    Public Sub OtherTypesLeaveNoRowsAndABadBranchIsRefused()
        Voucher("PUR", 66, 0, 0)
        ' This first run leaves the voucher one link row, and the gltran row added next gives
        ' RemoveGLLink something to cancel.
        GenrGLLink(1, "PUR", "V1")
        Insert("gltran", "brancode,vochtype,vochno,iscancel", 1, "PUR", "V1", 0)
        ' A branch code that isn't a number is refused with a message by both calls, which take 1
        ' or "1" otherwise.
        Assert.Equal({"Invalid branch code - B1"}, Messages(Sub() GenrGLLink("B1", "PUR", "V1")))
        Assert.Equal({"Invalid branch code - B1"}, Messages(Sub() RemoveGLLink("B1", "PUR", "V1")))
        ' Neither refused call flagged anything: iscancel still sums to 0 in both tables.
        Assert.Equal({"0|0"}, Lines("select (select sum(iscancel) from gltran),(select sum(iscancel) from gltranlink)"))
        Exec("update gltranlink set vochtype=?", "XYZ")
        ' Generating for an unknown type must leave none of the renamed rows live and add none.
        Assert.Empty(Links("XYZ"))
    End Sub

    <Fact>
    Public Sub RemoveFlagsTheVoucherRows()
        Voucher("PUR", 66, 0, 0)
        GenrGLLink(1, "PUR", "V1")
        ' V2 checks that removal touches only the named voucher.
        Insert("gltran", "brancode,vochtype,vochno,iscancel", 1, "PUR", "V1", 0, 1, "PUR", "V2", 0)
        RemoveGLLink("1", "PUR", "V1")
        ' Removal sets iscancel = 1 rather than deleting: V1's gltran row and the one link row are
        ' still there.
        Assert.Equal({"V1|1", "V2|0"}, Lines("select vochno,iscancel from gltran order by vochno"))
        Assert.Equal({"1"}, Lines("select iscancel from gltranlink"))
    End Sub
End Class
