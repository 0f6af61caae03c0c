''' <summary>
''' ReCalc-Valuation: the weighted average cost written back to ictran and the GL links rebuilt.
''' </summary>
Public Class RecalcTests
    Inherits SeededTest

    Private Function Recalc(ByVal itemcode As String, Optional ByVal frm As ICViewLdgr = Nothing) As List(Of String)
        frm = If(frm, OpenLedger())
        frm.itemcdfm.Text = itemcode
        ' "Yes" answers the confirmation; afterwards mdatefm is back at the year start.
        Dim texts As List(Of String) = Messages(Sub() frm.cmdRecalc.PerformClick(), "Yes")
        Assert.Equal({"Are You Sure, Start Recalculate Process?", "Recalcualte Done...!"}, texts)
        Assert.Equal(sYearFrom, mdatefm)
        Return Ledger(frm)
    End Function

    <Fact>
    Public Sub RecalcWritesTheAverageCostAndRebuildsTheLinks()
        Dim shown As List(Of String) = Recalc("A100")
        ' The average runs over both branches by date: 16 units worth 176 give 11, written to P1
        ' and to S1 as 3 × 11 = 33 negative; calccost is set only on P1 and S1.
        Assert.Equal({"OP1|10.0000|100.00|", "P9|10.0000|10.00|", "P1|11.0000|66.00|1", "S1|11.0000|-33.00|1", "P2|11.0000|22.00|"},
                     Lines("select vochno,costrate,costamnt,calccost from ictran where itemcode=? order by vochdate", "A100"))
        Assert.Equal({"P1|1|P100||0.00", "S1|1|C200|P100|33.00", "S1|1||S300|0.00"},
                     Lines("select vochno,tranno,dracctcode,cracctcode,dramount from gltranlink order by vochno,dracctcode"))
        ' The redisplayed ledger includes P9, so row 3 is the sale: 13 units worth 143.
        Assert.Equal("SLS S1 0 3 13 143 11", shown(3))
    End Sub

    <Fact>
    Public Sub RecalcOfSeveralItemsRebuildsEveryItemsLinksAndReportsItsPeriod()
        Insert("icitems", "itemcode,itemdesc,ctrlcode,propcostrate,iscancel", "A200", "Steel rod", "C1", 4, 0)
        Stock(1, "PUR", "P5", #6/1/2026#, "A200", 1, 1, 2, 8)
        Dim frm As ICViewLdgr = OpenLedger()
        frm.datefm.Value = #3/15/2026#
        ' Prefix A recalculates the A items and leaves the window on A200.
        Assert.Equal({"PUR P5 2 0 2 8 4"}, Recalc("A", frm))
        Assert.Equal({"P1", "S1"}, Lines("select distinct vochno from gltranlink order by vochno"))
        ' The period starts at the year start, not 15 March.
        Assert.Contains("For the Period : 01-Jan-2026 - " & Format(Today, sDTDefaultFMT) & "<", Export(frm))
    End Sub

    <Fact>
    Public Sub AverageFallsBackToTheItemRateThenTheLastRate()
        Stock(1, "SLS", "S7", #1/10/2026#, "B200", 1, -1, 2, 0)
        Stock(1, "SLS", "S8", #3/10/2026#, "B200", 1, -1, 2, 0)
        Recalc("B200")
        ' S7 precedes any receipt and takes B200's propcostrate 5; S8 takes P3's rate 10.
        Assert.Equal({"S7|5.0000|-10.00", "P3|10.0000|20.00", "S8|10.0000|-20.00"},
                     Lines("select vochno,costrate,costamnt from ictran where itemcode=? order by vochdate", "B200"))
    End Sub
End Class
