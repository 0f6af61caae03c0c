''' <summary>
''' The shared part of the larger program that the stock ledger and ADGLLink read: the session
''' settings, the start, database access and the help, source document and item lookups.
''' </summary>
Module ModCommon
    Public dsnCompType As String = "ODBC"
    Public dsnCompStr As String
    Public sYearTag As String
    Public sCompName As String
    Public scompnameprint As String
    Public sMenudesc As String
    Public sUserId As String
    Public sUserType As String
    Public sAccess As String
    Public sBranCode As String
    Public snoofbranches As Integer
    Public dtbranches As DataTable
    Public sStartupPath As String
    Public sYearFrom As Date
    Public mdatefm As Date
    Public mdateto As Date
    Public sbranlist As String = ""
    Public sLinkDoc As String = ""
    Public sReportLimitDays As Integer
    Public sDtQuery As String = "yyyy-MM-dd"
    Public sDTDefaultFMT As String = "dd-MMM-yyyy"
    Public sDtFormatMMM As String = "dd-MMM-yyyy"

    ''' <summary>
    ''' Opens the stock ledger. The first command-line argument, when given, is an item code that
    ''' the window shows at once.
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        LoadSettings()
        If args.Length > 0 Then
            sLinkDoc = args(0)
        End If
        Application.EnableVisualStyles()
        Application.Run(New ICViewLdgr)
    End Sub

    ''' <summary>
    ''' Reads the session from the appSettings of App.config, where the larger program's sign-in
    ''' would set it, and loads the branch table.
    ''' </summary>
    Public Sub LoadSettings()
        Dim cfg As System.Collections.Specialized.NameValueCollection
        cfg = System.Configuration.ConfigurationManager.AppSettings
        dsnCompStr = cfg("ConnectionString")
        sYearTag = cfg("YearTag") & ""
        sCompName = cfg("CompanyName")
        scompnameprint = sCompName
        sUserId = cfg("UserId")
        sUserType = cfg("UserType")
        sAccess = cfg("Access")
        sBranCode = cfg("BranCode")
        sYearFrom = CDate(cfg("YearFrom"))
        sReportLimitDays = Val(cfg("ReportLimitDays"))
        sMenudesc = cfg("MenuDesc")
        sStartupPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        System.IO.Directory.CreateDirectory(sStartupPath & "\parameters")
        mdatefm = sYearFrom
        mdateto = Today
        dtbranches = getdata(dsnCompType, dsnCompStr, "select brancode,brandesc from branch order by brancode")
        snoofbranches = dtbranches.Rows.Count
    End Sub

    ''' <summary>
    ''' Runs one statement and returns "" or the error's message.
    ''' </summary>
    Public Function exec_sql(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String) As String
        Try
            Using conn As New OdbcConnection(mConnStr), cmd As New OdbcCommand(mSql, conn)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of a query. The values of its ? markers follow the query, in order.
    ''' </summary>
    Public Function getdata(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String, ByVal ParamArray mValues() As Object) As DataTable
        Dim dtable As New DataTable
        Using conn As New OdbcConnection(mConnStr), adapter As New OdbcDataAdapter(mSql, conn)
            For Each mValue As Object In mValues
                adapter.SelectCommand.Parameters.AddWithValue("?", mValue)
            Next
            adapter.Fill(dtable)
        End Using
        Return dtable
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, "" when there is none.
    ''' </summary>
    Public Function getitem(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String) As String
        Dim dtable As DataTable = getdata(mType, mConnStr, mSql)
        If dtable.Rows.Count = 0 Then
            Return ""
        End If
        Return Convert.ToString(dtable.Rows(0).Item(0), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Calc_Divide(ByVal mValue As Double, ByVal mDivisor As Double) As Double
        If mDivisor = 0 Then
            Return 0
        End If
        Return mValue / mDivisor
    End Function

    ''' <summary>
    ''' The items not cancelled whose code starts with mItemCode, in code order.
    ''' </summary>
    Public Function GetItems(ByVal mItemCode As String) As DataTable
        Return getdata(dsnCompType, dsnCompStr, "select itemcode,itemdesc from icitems" & sYearTag & " where (iscancel is null or iscancel<=0) and itemcode like ? order by itemcode", mItemCode & "%")
    End Function

    ''' <summary>
    ''' A modal pick list: items for "itemcode", the locations of branch mBranCode for "locacode".
    ''' Returns the picked code, or mValue when the list is closed without a pick.
    ''' </summary>
    Public Function HelpShow(ByVal mHelpName As String, ByVal mFormName As String, ByVal mValue As String, ByVal mField As String, ByVal mBranCode As String, ByVal mFilter As String) As String
        Dim dtable As DataTable
        If mHelpName = "locacode" Then
            dtable = getdata(dsnCompType, dsnCompStr, "select locacode,locadesc from icloca" & sYearTag & " where brancode=? order by locacode", Val(mBranCode))
        Else
            dtable = GetItems("")
        End If
        Dim frmHelp As New GridList("Help : " & mHelpName, dtable)
        frmHelp.IsPickList = True
        HelpShow = mValue
        If frmHelp.ShowDialog() = DialogResult.OK Then
            HelpShow = frmHelp.PickedValue
        End If
        frmHelp.Dispose()
    End Function

    ''' <summary>
    ''' Opens a window listing the ictran lines of one voucher.
    ''' </summary>
    Public Sub ShowSourceDoc(ByVal mBranCode As Object, ByVal mVochType As String, ByVal mVochNo As String)
        Dim dtable As DataTable
        Dim mQuery As String
        mQuery = "select vochdate,tranno,itemcode,locacode,qty,costrate,costamnt,netamnt from ictran" & sYearTag & " "
        mQuery = mQuery & "where brancode=? and vochtype=? and vochno=? order by tranno"
        dtable = getdata(dsnCompType, dsnCompStr, mQuery, Val(mBranCode), mVochType, mVochNo)
        Dim frmSource As New GridList(mVochType & " " & mVochNo & " - Branch " & mBranCode, dtable)
        frmSource.Show()
    End Sub
End Module

''' <summary>
''' A window holding one read-only grid. As a pick list, Enter or a double-click picks the first
''' column of the current row; Esc closes it.
''' </summary>
Friend Class GridList
    Inherits Form
    Friend WithEvents Grid As New DataGridView
    Friend IsPickList As Boolean
    Friend PickedValue As String

    Public Sub New(ByVal mCaption As String, ByVal dtable As DataTable)
        Me.Text = mCaption
        Me.Width = 700
        Me.Height = 450
        Me.StartPosition = FormStartPosition.CenterParent
        Grid.Dock = DockStyle.Fill
        Grid.ReadOnly = True
        Grid.AllowUserToAddRows = False
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid.DataSource = dtable
        Me.Controls.Add(Grid)
    End Sub

    Private Sub Pick()
        If IsPickList And Grid.CurrentRow IsNot Nothing Then
            PickedValue = Convert.ToString(Grid.CurrentRow.Cells(0).Value)
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub Grid_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
        If e.RowIndex >= 0 Then
            Pick()
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            Pick()
            Return True
        ElseIf keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
