<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets the program up as Sub Main does on the test database of App.config, seeds it, and
''' answers the windows that the program opens modally.
''' </summary>
Public Module Support
    ''' <summary>
    ''' Empties the database, seeds the sample ledger and loads the settings. Branch 1 (the session
    ''' branch) holds A100, C300 and an unstocked A000; branch 2 holds B200 and one A100 purchase.
    ''' </summary>
    Public Sub Setup(Optional ByVal branches As Integer = 2)
        LoadSettings()
        Exec("truncate branch,icitemctrl,icitems,icloca,ictran,glmast,gltran,gltranlink,hrtran")
        Insert("branch", "brancode,brandesc", 1, "Main", 2, "Store")
        Exec("delete from branch where brancode>?", branches)
        Insert("icitemctrl", "ctrlcode,purccode,conscode,salecode,commcode", "C1", "P100", "C200", "S300", "M400")
        Insert("icitems", "itemcode,itemdesc,ctrlcode,propcostrate,iscancel",
               "A000", "Sample kit", "C1", 0, 0, "A100", "Steel pipe", "C1", 9, 0,
               "B200", "Copper wire", "C1", 5, 0, "C300", "Brass valve", "C1", 7, 0)
        Insert("icloca", "brancode,locacode,locadesc", 1, 1, "Main store", 1, 2, "Yard", 2, 1, "Branch store")
        Stock(1, "OP", "OP1", #1/1/2026#, "A100", 1, 1, 10, 100)
        Stock(2, "PUR", "P9", #2/1/2026#, "A100", 1, 1, 1, 10)
        Stock(1, "PUR", "P1", #3/1/2026#, "A100", 1, 1, 5, 66)
        Stock(1, "SLS", "S1", #4/1/2026#, "A100", 1, -1, 3, 33, 2)
        Stock(1, "PUR", "P2", #5/1/2026#, "A100", 2, 1, 2, 22)
        Stock(2, "PUR", "P3", #3/5/2026#, "B200", 1, 1, 4, 20)
        Stock(1, "PUR", "P4", #2/10/2026#, "C300", 1, 1, 1, 7)
        For Each mFile As String In IO.Directory.GetFiles(sStartupPath & "\parameters")
            IO.File.Delete(mFile)
        Next
        LoadSettings()
        sbranlist = ""
        sLinkDoc = ""
    End Sub

    ''' <summary>
    ''' One stock line (tranno 1) with its cost rate taken from amount / qty.
    ''' </summary>
    Public Sub Stock(ByVal brancode As Integer, ByVal vochtype As String, ByVal vochno As String, ByVal vochdate As Date, ByVal itemcode As String,
                     ByVal locacode As Integer, ByVal drcrsign As Integer, ByVal qty As Decimal, ByVal costamnt As Decimal, Optional ByVal qtydsp As Decimal = 0)
        Insert("ictran", "brancode,vochtype,vochno,vochdate,tranno,itemcode,locacode,drcrsign,stcktran,qty,qtydsp,costrate,costamnt,iscancel",
               brancode, vochtype, vochno, vochdate, 1, itemcode, locacode, drcrsign, 1, qty, qtydsp, costamnt / qty, costamnt, 0)
    End Sub

    Public Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Using conn As New OdbcConnection(dsnCompStr), cmd As New OdbcCommand(sql, conn)
            For Each value As Object In values
                cmd.Parameters.AddWithValue("?", value)
            Next
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts rows; the values run row after row in the order of columns.
    ''' </summary>
    Public Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim n As Integer = columns.Split(","c).Length
        For i As Integer = 0 To values.Length - 1 Step n
            Exec("insert into " & table & "(" & columns & ") values (" & String.Join(",", Enumerable.Repeat("?", n)) & ")", values.Skip(i).Take(n).ToArray())
        Next
    End Sub

    ''' <summary>
    ''' Each row of a query as its values joined by "|", numbers in invariant form.
    ''' </summary>
    Public Function Lines(ByVal sql As String, ByVal ParamArray values() As Object) As List(Of String)
        Return getdata(dsnCompType, dsnCompStr, sql, values).Rows.Cast(Of DataRow).Select(
            Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture)))).ToList()
    End Function

    Public Function OpenLedger() As ICViewLdgr
        Dim frm As New ICViewLdgr
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>
    ''' The ledger grid as "type number in out balqty balvalue rate" per row.
    ''' </summary>
    Public Function Ledger(ByVal frm As ICViewLdgr) As List(Of String)
        Return frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(
            Function(r) String.Join(" ", {"vochtype", "vochno", "drqty", "crqty", "balqty", "balamnt", "balrate"}.Select(
                Function(c) Convert.ToString(If(TypeOf r.Cells(c).Value Is String, r.Cells(c).Value, CDbl(r.Cells(c).Value)), CultureInfo.InvariantCulture)))).ToList()
    End Function

    ''' <summary>
    ''' Runs action while a timer hands each modal window it opens, once, to answer.
    ''' </summary>
    Public Sub Dialogs(ByVal action As Action, ByVal answer As Action(Of Form))
        Dim seen As New List(Of Form)
        Dim ticker As New Timer With {.Interval = 50}
        AddHandler ticker.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If f.Modal AndAlso Not seen.Contains(f) Then
                                            seen.Add(f)
                                            answer(f)
                                        End If
                                    Next
                                End Sub
        ticker.Start()
        Try
            action()
        Finally
            ticker.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the ledger through File > Export to Excel, answering the file dialog with reply, and
    ''' returns the file's HTML, or Nothing when no file was written.
    ''' </summary>
    Public Function Export(ByVal frm As ICViewLdgr, Optional ByVal reply As String = "Save") As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ledger.xls")
        IO.File.Delete(path)
        Dialogs(Sub() frm.ExportToExcelToolStripMenuItem.PerformClick(),
                Sub(f)
                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                    f.Controls.OfType(Of Button).First(Function(b) b.Text = reply).PerformClick()
                End Sub)
        Return If(IO.File.Exists(path), IO.File.ReadAllText(path), Nothing)
    End Function

    ''' <summary>
    ''' Runs action, answers each message box with the button captioned reply (else its first)
    ''' and returns the messages.
    ''' </summary>
    Public Function Messages(ByVal action As Action, Optional ByVal reply As String = "OK") As List(Of String)
        Dim texts As New List(Of String)
        Dialogs(action, Sub(f)
                            texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                            Dim buttons = f.Controls.OfType(Of Button)()
                            Dim button As Button = If(buttons.FirstOrDefault(Function(b) b.Text = reply), buttons.First())
                            button.PerformClick()
                        End Sub)
        Return texts
    End Function

    ''' <summary>
    ''' Delivers a key press to a control as the message loop does: the command-key pass through
    ''' the control and its form first, then the control's own KeyDown.
    ''' </summary>
    Public Sub Press(ByVal ctl As Control, ByVal key As Keys)
        Dim msg As Message = Message.Create(ctl.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        If Not ctl.PreProcessMessage(msg) Then
            ctl.WindowTarget.OnMessage(msg)
        End If
    End Sub

    ''' <summary>
    ''' Closes every window the test left open.
    ''' </summary>
    Public Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
    End Sub
End Module

''' <summary>
''' Each test starts on the seeded database and closes the windows it left open.
''' </summary>
Public MustInherit Class SeededTest
    Implements IDisposable

    Protected Sub New()
        Setup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
