<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ICViewLdgr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ICViewLdgr))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ttrcr = New System.Windows.Forms.TextBox
        Me.ttrdr = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.tclose = New System.Windows.Forms.TextBox
        Me.MenuStrip = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip = New System.Windows.Forms.ToolStrip
        Me.cmdShowReport = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdPrvw = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdExt = New System.Windows.Forms.ToolStripButton
        Me.PanelAcct = New System.Windows.Forms.Panel
        Me.cmdRecalc = New System.Windows.Forms.Button
        Me.BranDefault = New System.Windows.Forms.Button
        Me.BranAll = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.AsPerDespatches = New System.Windows.Forms.RadioButton
        Me.AsPerSales = New System.Windows.Forms.RadioButton
        Me.BLast = New System.Windows.Forms.Button
        Me.BFirst = New System.Windows.Forms.Button
        Me.BForward = New System.Windows.Forms.Button
        Me.BBack = New System.Windows.Forms.Button
        Me.BranchList = New System.Windows.Forms.CheckedListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.dateto = New System.Windows.Forms.DateTimePicker
        Me.Label1 = New System.Windows.Forms.Label
        Me.datefm = New System.Windows.Forms.DateTimePicker
        Me.itemcdfm_desc = New System.Windows.Forms.TextBox
        Me.h_itemcdfm = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.itemcdfm = New System.Windows.Forms.TextBox
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.h_locacode = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.locacode = New System.Windows.Forms.TextBox
        Me.Panel1.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.PanelAcct.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.ttrcr)
        Me.Panel1.Controls.Add(Me.ttrdr)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.tclose)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 813)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1614, 62)
        Me.Panel1.TabIndex = 308
        '
        'ttrcr
        '
        Me.ttrcr.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ttrcr.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ttrcr.BackColor = System.Drawing.Color.White
        Me.ttrcr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ttrcr.ForeColor = System.Drawing.Color.Maroon
        Me.ttrcr.Location = New System.Drawing.Point(1083, 9)
        Me.ttrcr.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ttrcr.MaxLength = 0
        Me.ttrcr.Name = "ttrcr"
        Me.ttrcr.ReadOnly = True
        Me.ttrcr.Size = New System.Drawing.Size(145, 30)
        Me.ttrcr.TabIndex = 312
        Me.ttrcr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ttrdr
        '
        Me.ttrdr.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ttrdr.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ttrdr.BackColor = System.Drawing.Color.White
        Me.ttrdr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ttrdr.ForeColor = System.Drawing.Color.Maroon
        Me.ttrdr.Location = New System.Drawing.Point(932, 9)
        Me.ttrdr.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ttrdr.MaxLength = 0
        Me.ttrdr.Name = "ttrdr"
        Me.ttrdr.ReadOnly = True
        Me.ttrdr.Size = New System.Drawing.Size(145, 30)
        Me.ttrdr.TabIndex = 311
        Me.ttrdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(705, 17)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 20)
        Me.Label3.TabIndex = 310
        Me.Label3.Text = "Total:"
        '
        'tclose
        '
        Me.tclose.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.tclose.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.tclose.BackColor = System.Drawing.Color.White
        Me.tclose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tclose.ForeColor = System.Drawing.Color.Maroon
        Me.tclose.Location = New System.Drawing.Point(1239, 9)
        Me.tclose.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tclose.MaxLength = 0
        Me.tclose.Name = "tclose"
        Me.tclose.ReadOnly = True
        Me.tclose.Size = New System.Drawing.Size(145, 30)
        Me.tclose.TabIndex = 309
        Me.tclose.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MenuStrip
        '
        Me.MenuStrip.BackColor = System.Drawing.Color.Lavender
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Padding = New System.Windows.Forms.Padding(9, 3, 0, 3)
        Me.MenuStrip.Size = New System.Drawing.Size(1614, 35)
        Me.MenuStrip.TabIndex = 314
        Me.MenuStrip.Text = "MenuStrip"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportToExcelToolStripMenuItem, Me.ToolStripSeparator8, Me.ExitToolStripMenuItem2})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(50, 29)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ExportToExcelToolStripMenuItem
        '
        Me.ExportToExcelToolStripMenuItem.Name = "ExportToExcelToolStripMenuItem"
        Me.ExportToExcelToolStripMenuItem.Size = New System.Drawing.Size(200, 30)
        Me.ExportToExcelToolStripMenuItem.Text = "Export to Excel"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(197, 6)
        '
        'ExitToolStripMenuItem2
        '
        Me.ExitToolStripMenuItem2.Name = "ExitToolStripMenuItem2"
        Me.ExitToolStripMenuItem2.Size = New System.Drawing.Size(200, 30)
        Me.ExitToolStripMenuItem2.Text = "E&xit"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(51, 29)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ToolStrip
        '
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdShowReport, Me.ToolStripSeparator10, Me.cmdPrvw, Me.ToolStripSeparator1, Me.cmdExt})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 35)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.ToolStrip.Size = New System.Drawing.Size(1614, 48)
        Me.ToolStrip.TabIndex = 315
        Me.ToolStrip.TabStop = True
        Me.ToolStrip.Text = "ToolStrip"
        '
        'cmdShowReport
        '
        Me.cmdShowReport.Image = CType(resources.GetObject("cmdShowReport.Image"), System.Drawing.Image)
        Me.cmdShowReport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdShowReport.Name = "cmdShowReport"
        Me.cmdShowReport.Size = New System.Drawing.Size(60, 45)
        Me.cmdShowReport.Text = "&Show"
        Me.cmdShowReport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 48)
        '
        'cmdPrvw
        '
        Me.cmdPrvw.AutoSize = False
        Me.cmdPrvw.Image = CType(resources.GetObject("cmdPrvw.Image"), System.Drawing.Image)
        Me.cmdPrvw.ImageTransparentColor = System.Drawing.Color.Black
        Me.cmdPrvw.Name = "cmdPrvw"
        Me.cmdPrvw.Size = New System.Drawing.Size(50, 33)
        Me.cmdPrvw.Tag = "F01-07"
        Me.cmdPrvw.Text = "Pre&view"
        Me.cmdPrvw.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 48)
        '
        'cmdExt
        '
        Me.cmdExt.AutoSize = False
        Me.cmdExt.Image = CType(resources.GetObject("cmdExt.Image"), System.Drawing.Image)
        Me.cmdExt.ImageTransparentColor = System.Drawing.Color.Black
        Me.cmdExt.Name = "cmdExt"
        Me.cmdExt.Size = New System.Drawing.Size(40, 33)
        Me.cmdExt.Tag = "F01-03"
        Me.cmdExt.Text = "&Close"
        Me.cmdExt.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'PanelAcct
        '
        Me.PanelAcct.BackColor = System.Drawing.Color.White
        Me.PanelAcct.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelAcct.Controls.Add(Me.h_locacode)
        Me.PanelAcct.Controls.Add(Me.Label6)
        Me.PanelAcct.Controls.Add(Me.locacode)
        Me.PanelAcct.Controls.Add(Me.cmdRecalc)
        Me.PanelAcct.Controls.Add(Me.BranDefault)
        Me.PanelAcct.Controls.Add(Me.BranAll)
        Me.PanelAcct.Controls.Add(Me.Label4)
        Me.PanelAcct.Controls.Add(Me.AsPerDespatches)
        Me.PanelAcct.Controls.Add(Me.AsPerSales)
        Me.PanelAcct.Controls.Add(Me.BLast)
        Me.PanelAcct.Controls.Add(Me.BFirst)
        Me.PanelAcct.Controls.Add(Me.BForward)
        Me.PanelAcct.Controls.Add(Me.BBack)
        Me.PanelAcct.Controls.Add(Me.BranchList)
        Me.PanelAcct.Controls.Add(Me.Label2)
        Me.PanelAcct.Controls.Add(Me.dateto)
        Me.PanelAcct.Controls.Add(Me.Label1)
        Me.PanelAcct.Controls.Add(Me.datefm)
        Me.PanelAcct.Controls.Add(Me.itemcdfm_desc)
        Me.PanelAcct.Controls.Add(Me.h_itemcdfm)
        Me.PanelAcct.Controls.Add(Me.Label5)
        Me.PanelAcct.Controls.Add(Me.itemcdfm)
        Me.PanelAcct.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelAcct.Location = New System.Drawing.Point(0, 83)
        Me.PanelAcct.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PanelAcct.Name = "PanelAcct"
        Me.PanelAcct.Size = New System.Drawing.Size(1614, 164)
        Me.PanelAcct.TabIndex = 316
        '
        'cmdRecalc
        '
        Me.cmdRecalc.BackColor = System.Drawing.Color.White
        Me.cmdRecalc.Location = New System.Drawing.Point(756, 29)
        Me.cmdRecalc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdRecalc.Name = "cmdRecalc"
        Me.cmdRecalc.Size = New System.Drawing.Size(160, 68)
        Me.cmdRecalc.TabIndex = 461
        Me.cmdRecalc.TabStop = False
        Me.cmdRecalc.Text = "ReCalc-Valuation"
        Me.cmdRecalc.UseVisualStyleBackColor = False
        '
        'BranDefault
        '
        Me.BranDefault.BackColor = System.Drawing.Color.White
        Me.BranDefault.Location = New System.Drawing.Point(1437, 123)
        Me.BranDefault.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BranDefault.Name = "BranDefault"
        Me.BranDefault.Size = New System.Drawing.Size(136, 35)
        Me.BranDefault.TabIndex = 460
        Me.BranDefault.TabStop = False
        Me.BranDefault.Text = "Select Default"
        Me.BranDefault.UseVisualStyleBackColor = False
        '
        'BranAll
        '
        Me.BranAll.BackColor = System.Drawing.Color.White
        Me.BranAll.Location = New System.Drawing.Point(1318, 123)
        Me.BranAll.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BranAll.Name = "BranAll"
        Me.BranAll.Size = New System.Drawing.Size(117, 35)
        Me.BranAll.TabIndex = 459
        Me.BranAll.TabStop = False
        Me.BranAll.Text = "Select ALL"
        Me.BranAll.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(1116, 29)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(135, 20)
        Me.Label4.TabIndex = 448
        Me.Label4.Text = "Stock Method :"
        '
        'AsPerDespatches
        '
        Me.AsPerDespatches.AutoSize = True
        Me.AsPerDespatches.Location = New System.Drawing.Point(1112, 98)
        Me.AsPerDespatches.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.AsPerDespatches.Name = "AsPerDespatches"
        Me.AsPerDespatches.Size = New System.Drawing.Size(171, 24)
        Me.AsPerDespatches.TabIndex = 447
        Me.AsPerDespatches.Text = "As Per Despatches"
        Me.AsPerDespatches.UseVisualStyleBackColor = True
        '
        'AsPerSales
        '
        Me.AsPerSales.AutoSize = True
        Me.AsPerSales.Checked = True
        Me.AsPerSales.Location = New System.Drawing.Point(1112, 63)
        Me.AsPerSales.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.AsPerSales.Name = "AsPerSales"
        Me.AsPerSales.Size = New System.Drawing.Size(125, 24)
        Me.AsPerSales.TabIndex = 446
        Me.AsPerSales.TabStop = True
        Me.AsPerSales.Text = "As Per Sales"
        Me.AsPerSales.UseVisualStyleBackColor = True
        '
        'BLast
        '
        Me.BLast.BackColor = System.Drawing.Color.DarkGray
        Me.BLast.Location = New System.Drawing.Point(432, 69)
        Me.BLast.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BLast.Name = "BLast"
        Me.BLast.Size = New System.Drawing.Size(42, 35)
        Me.BLast.TabIndex = 440
        Me.BLast.TabStop = False
        Me.BLast.Text = ">>"
        Me.BLast.UseVisualStyleBackColor = False
        '
        'BFirst
        '
        Me.BFirst.BackColor = System.Drawing.Color.DarkGray
        Me.BFirst.Location = New System.Drawing.Point(387, 69)
        Me.BFirst.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BFirst.Name = "BFirst"
        Me.BFirst.Size = New System.Drawing.Size(42, 35)
        Me.BFirst.TabIndex = 439
        Me.BFirst.TabStop = False
        Me.BFirst.Text = "<<"
        Me.BFirst.UseVisualStyleBackColor = False
        '
        'BForward
        '
        Me.BForward.BackColor = System.Drawing.Color.DarkGray
        Me.BForward.Location = New System.Drawing.Point(352, 69)
        Me.BForward.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BForward.Name = "BForward"
        Me.BForward.Size = New System.Drawing.Size(32, 35)
        Me.BForward.TabIndex = 438
        Me.BForward.TabStop = False
        Me.BForward.Text = ">"
        Me.BForward.UseVisualStyleBackColor = False
        '
        'BBack
        '
        Me.BBack.BackColor = System.Drawing.Color.DarkGray
        Me.BBack.Location = New System.Drawing.Point(318, 69)
        Me.BBack.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BBack.Name = "BBack"
        Me.BBack.Size = New System.Drawing.Size(32, 35)
        Me.BBack.TabIndex = 437
        Me.BBack.TabStop = False
        Me.BBack.Text = "<"
        Me.BBack.UseVisualStyleBackColor = False
        '
        'BranchList
        '
        Me.BranchList.Enabled = False
        Me.BranchList.FormattingEnabled = True
        Me.BranchList.Location = New System.Drawing.Point(1318, 12)
        Me.BranchList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BranchList.Name = "BranchList"
        Me.BranchList.ScrollAlwaysVisible = True
        Me.BranchList.Size = New System.Drawing.Size(253, 88)
        Me.BranchList.TabIndex = 436
        Me.BranchList.ThreeDCheckBoxes = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(273, 18)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 20)
        Me.Label2.TabIndex = 197
        Me.Label2.Text = "To :"
        '
        'dateto
        '
        Me.dateto.CustomFormat = "dd/MMM/yyyy"
        Me.dateto.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dateto.Location = New System.Drawing.Point(318, 12)
        Me.dateto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dateto.Name = "dateto"
        Me.dateto.Size = New System.Drawing.Size(157, 26)
        Me.dateto.TabIndex = 195
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 18)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 20)
        Me.Label1.TabIndex = 196
        Me.Label1.Text = "Date From :"
        '
        'datefm
        '
        Me.datefm.CustomFormat = "dd/MMM/yyyy"
        Me.datefm.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.datefm.Location = New System.Drawing.Point(105, 12)
        Me.datefm.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.datefm.Name = "datefm"
        Me.datefm.Size = New System.Drawing.Size(158, 26)
        Me.datefm.TabIndex = 194
        '
        'itemcdfm_desc
        '
        Me.itemcdfm_desc.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.itemcdfm_desc.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.itemcdfm_desc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.itemcdfm_desc.Location = New System.Drawing.Point(15, 114)
        Me.itemcdfm_desc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.itemcdfm_desc.MaxLength = 0
        Me.itemcdfm_desc.Name = "itemcdfm_desc"
        Me.itemcdfm_desc.ReadOnly = True
        Me.itemcdfm_desc.Size = New System.Drawing.Size(532, 30)
        Me.itemcdfm_desc.TabIndex = 11
        Me.itemcdfm_desc.TabStop = False
        '
        'h_itemcdfm
        '
        Me.h_itemcdfm.BackColor = System.Drawing.Color.DarkGray
        Me.h_itemcdfm.Location = New System.Drawing.Point(273, 71)
        Me.h_itemcdfm.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.h_itemcdfm.Name = "h_itemcdfm"
        Me.h_itemcdfm.Size = New System.Drawing.Size(32, 35)
        Me.h_itemcdfm.TabIndex = 10
        Me.h_itemcdfm.TabStop = False
        Me.h_itemcdfm.Text = ">"
        Me.h_itemcdfm.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 78)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 20)
        Me.Label5.TabIndex = 191
        Me.Label5.Text = "Item Code"
        '
        'itemcdfm
        '
        Me.itemcdfm.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.itemcdfm.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.itemcdfm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.itemcdfm.Location = New System.Drawing.Point(104, 71)
        Me.itemcdfm.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.itemcdfm.MaxLength = 0
        Me.itemcdfm.Name = "itemcdfm"
        Me.itemcdfm.Size = New System.Drawing.Size(164, 30)
        Me.itemcdfm.TabIndex = 9
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 247)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(1614, 566)
        Me.DataGridView1.TabIndex = 319
        '
        'h_locacode
        '
        Me.h_locacode.BackColor = System.Drawing.Color.DarkGray
        Me.h_locacode.Location = New System.Drawing.Point(916, 114)
        Me.h_locacode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.h_locacode.Name = "h_locacode"
        Me.h_locacode.Size = New System.Drawing.Size(32, 35)
        Me.h_locacode.TabIndex = 520
        Me.h_locacode.TabStop = False
        Me.h_locacode.Text = ">"
        Me.h_locacode.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(631, 121)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 20)
        Me.Label6.TabIndex = 521
        Me.Label6.Text = "Store Location"
        '
        'locacode
        '
        Me.locacode.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.locacode.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.locacode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.locacode.Location = New System.Drawing.Point(752, 114)
        Me.locacode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.locacode.MaxLength = 0
        Me.locacode.Name = "locacode"
        Me.locacode.Size = New System.Drawing.Size(164, 30)
        Me.locacode.TabIndex = 519
        '
        'ICViewLdgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1614, 875)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.PanelAcct)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.Panel1)
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ICViewLdgr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.PanelAcct.ResumeLayout(False)
        Me.PanelAcct.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ttrcr As System.Windows.Forms.TextBox
    Friend WithEvents ttrdr As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tclose As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdShowReport As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPrvw As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExt As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanelAcct As System.Windows.Forms.Panel
    Friend WithEvents BLast As System.Windows.Forms.Button
    Friend WithEvents BFirst As System.Windows.Forms.Button
    Friend WithEvents BForward As System.Windows.Forms.Button
    Friend WithEvents BBack As System.Windows.Forms.Button
    Friend WithEvents BranchList As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dateto As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents datefm As System.Windows.Forms.DateTimePicker
    Friend WithEvents itemcdfm_desc As System.Windows.Forms.TextBox
    Friend WithEvents h_itemcdfm As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents itemcdfm As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents AsPerDespatches As System.Windows.Forms.RadioButton
    Friend WithEvents AsPerSales As System.Windows.Forms.RadioButton
    Friend WithEvents BranDefault As System.Windows.Forms.Button
    Friend WithEvents BranAll As System.Windows.Forms.Button
    Friend WithEvents cmdRecalc As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents h_locacode As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents locacode As System.Windows.Forms.TextBox
End Class
