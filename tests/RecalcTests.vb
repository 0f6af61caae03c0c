''' <summary>
''' ReCalc-Valuation: the weighted average cost written back to ictran and the GL links rebuilt.
''' </summary>
Public Class RecalcTests
    Inherits SeededTest

    Private Function Recalc(ByVal itemcode As String) As List(Of String)
        Dim frm As ICViewLdgr = OpenLedger()
        frm.itemcdfm.Text = itemcode
        Dim texts As List(Of String) = Messages(Sub() frm.cmdRecalc.PerformClick(), "Yes")
        Assert.Equal({"Are You Sure, Start Recalculate Process?", "Recalcualte Done...!"}, texts)
        Assert.Equal(sYearFrom, mdatefm)
        Return Ledger(frm)
    End Function

    <Fact>
    Public Sub RecalcWritesTheAverageCostAndRebuildsTheLinks()
        Dim shown As List(Of String) = Recalc("A100")
        Assert.Equal({"OP1|10.0000|100.00|", "P9|10.0000|10.00|", "P1|11.0000|66.00|1", "S1|11.0000|-33.00|1", "P2|11.0000|22.00|"},
                     Lines("select vochno,costrate,costamnt,calccost from ictran where itemcode=? order by vochdate", "A100"))
        Assert.Equal({"P1|1|P100||0.00", "S1|1|C200|P100|33.00", "S1|1||S300|0.00"},
                     Lines("select vochno,tranno,dracctcode,cracctcode,dramount from gltranlink order by vochno,dracctcode"))
        Assert.Equal("SLS S1 0 3 13 143 11", shown(3))
    End Sub

    <Fact>
    Public Sub AverageFallsBackToTheItemRateThenTheLastRate()
        Stock(1, "SLS", "S7", #1/10/2026#, "B200", 1, -1, 2, 0)
        Stock(1, "SLS", "S8", #3/10/2026#, "B200", 1, -1, 2, 0)
        Recalc("B200")
        Assert.Equal({"S7|5.0000|-10.00", "P3|10.0000|20.00", "S8|10.0000|-20.00"},
                     Lines("select vochno,costrate,costamnt from ictran where itemcode=? order by vochdate", "B200"))
    End Sub
End Class
