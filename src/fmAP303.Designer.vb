<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmAP303
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmAP303))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.TabPage = New C1.Win.C1Command.C1DockingTab()
        Me.pag1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmd2M = New System.Windows.Forms.Button()
        Me.cmdPrintS = New System.Windows.Forms.Button()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.chkSelectKPType = New System.Windows.Forms.CheckBox()
        Me.txtRankCount = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkPrintODRate = New System.Windows.Forms.CheckBox()
        Me.chkNoS2 = New System.Windows.Forms.CheckBox()
        Me.chk1 = New System.Windows.Forms.CheckBox()
        Me.optRankAmt = New System.Windows.Forms.RadioButton()
        Me.optRankQty = New System.Windows.Forms.RadioButton()
        Me.imgNextB = New System.Windows.Forms.Button()
        Me.imgPrevB = New System.Windows.Forms.Button()
        Me.txtDateE = New System.Windows.Forms.TextBox()
        Me.txtDateB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pag2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgMenuType = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.chkPriceType = New System.Windows.Forms.CheckBox()
        Me.cmdTypeOrder2 = New System.Windows.Forms.Button()
        Me.chkQryAllType = New System.Windows.Forms.CheckBox()
        Me.cmdPrintByGroup = New System.Windows.Forms.Button()
        Me.pag3 = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtKPTypeMaxCount = New System.Windows.Forms.TextBox()
        Me.fgKPtype = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdKPType = New System.Windows.Forms.Button()
        Me.chkTM88form = New System.Windows.Forms.CheckBox()
        Me.cmdPrintKPType = New System.Windows.Forms.Button()
        Me.pag4 = New C1.Win.C1Command.C1DockingTabPage()
        Me.fg4M = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fgList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fg3M = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.fg2M = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout
        Me.pnlTop.SuspendLayout
        Me.pnlMain.SuspendLayout
        CType(Me.TabPage,System.ComponentModel.ISupportInitialize).BeginInit
        Me.TabPage.SuspendLayout
        Me.pag1.SuspendLayout
        Me.Panel1.SuspendLayout
        Me.pag2.SuspendLayout
        CType(Me.fgMenuType,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pag3.SuspendLayout
        CType(Me.fgKPtype,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pag4.SuspendLayout
        CType(Me.fg4M,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.fgList,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.fg3M,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.fg2M,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.C1SizerLight1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Controls.Add(Me.lblMode)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 437)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(673, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(131, 2)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(400, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblMode.Location = New System.Drawing.Point(1, 7)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(146, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(563, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(108, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "結束"
        Me.cmdExit.UseVisualStyleBackColor = true
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239,Byte),Integer), CType(CType(246,Byte),Integer), CType(CType(253,Byte),Integer))
        Me.pnlTop.Controls.Add(Me.lblDate)
        Me.pnlTop.Controls.Add(Me.lblProgID)
        Me.pnlTop.Controls.Add(Me.lblTitle)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(673, 40)
        Me.pnlTop.TabIndex = 2
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblDate.Location = New System.Drawing.Point(522, 9)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(146, 26)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "2014-09-11"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProgID
        '
        Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblProgID.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblProgID.Location = New System.Drawing.Point(12, 9)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(110, 26)
        Me.lblProgID.TabIndex = 1
        Me.lblProgID.Text = "AP303"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitle
        '
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(187, 4)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(300, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "銷售排行榜"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.pnlMain.Controls.Add(Me.TabPage)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 40)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(673, 438)
        Me.pnlMain.TabIndex = 3
        '
        'TabPage
        '
        Me.TabPage.Controls.Add(Me.pag1)
        Me.TabPage.Controls.Add(Me.pag2)
        Me.TabPage.Controls.Add(Me.pag3)
        Me.TabPage.Controls.Add(Me.pag4)
        Me.TabPage.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.TabPage.ItemSize = New System.Drawing.Size(120, 36)
        Me.TabPage.Location = New System.Drawing.Point(0, 0)
        Me.TabPage.Name = "TabPage"
        Me.TabPage.Size = New System.Drawing.Size(673, 402)
        Me.TabPage.TabIndex = 4
        Me.TabPage.TabsSpacing = 1
        Me.TabPage.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me.TabPage.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'pag1
        '
        Me.pag1.CaptionText = "TabPage1"
        Me.pag1.Controls.Add(Me.Panel1)
        Me.pag1.Location = New System.Drawing.Point(1, 39)
        Me.pag1.Name = "pag1"
        Me.pag1.Size = New System.Drawing.Size(671, 362)
        Me.pag1.TabIndex = 0
        Me.pag1.Text = "基本排行"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.cmd2M)
        Me.Panel1.Controls.Add(Me.cmdPrintS)
        Me.Panel1.Controls.Add(Me.cmdPrint)
        Me.Panel1.Controls.Add(Me.chkSelectKPType)
        Me.Panel1.Controls.Add(Me.txtRankCount)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.chkPrintODRate)
        Me.Panel1.Controls.Add(Me.chkNoS2)
        Me.Panel1.Controls.Add(Me.chk1)
        Me.Panel1.Controls.Add(Me.optRankAmt)
        Me.Panel1.Controls.Add(Me.optRankQty)
        Me.Panel1.Controls.Add(Me.imgNextB)
        Me.Panel1.Controls.Add(Me.imgPrevB)
        Me.Panel1.Controls.Add(Me.txtDateE)
        Me.Panel1.Controls.Add(Me.txtDateB)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 352)
        Me.Panel1.TabIndex = 33
        '
        'cmd2M
        '
        Me.cmd2M.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmd2M.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmd2M.Location = New System.Drawing.Point(372, 231)
        Me.cmd2M.Name = "cmd2M"
        Me.cmd2M.Size = New System.Drawing.Size(137, 48)
        Me.cmd2M.TabIndex = 43
        Me.cmd2M.Text = "月排行比較分析"
        Me.cmd2M.UseVisualStyleBackColor = false
        '
        'cmdPrintS
        '
        Me.cmdPrintS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdPrintS.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdPrintS.Location = New System.Drawing.Point(509, 117)
        Me.cmdPrintS.Name = "cmdPrintS"
        Me.cmdPrintS.Size = New System.Drawing.Size(112, 64)
        Me.cmdPrintS.TabIndex = 42
        Me.cmdPrintS.Text = "銷售排行表(8cm)"
        Me.cmdPrintS.UseVisualStyleBackColor = false
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdPrint.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdPrint.Location = New System.Drawing.Point(509, 47)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(112, 64)
        Me.cmdPrint.TabIndex = 41
        Me.cmdPrint.Text = "銷售排行表(A4)"
        Me.cmdPrint.UseVisualStyleBackColor = false
        '
        'chkSelectKPType
        '
        Me.chkSelectKPType.AutoSize = true
        Me.chkSelectKPType.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkSelectKPType.Location = New System.Drawing.Point(317, 158)
        Me.chkSelectKPType.Name = "chkSelectKPType"
        Me.chkSelectKPType.Size = New System.Drawing.Size(129, 21)
        Me.chkSelectKPType.TabIndex = 40
        Me.chkSelectKPType.Text = "指定部門統計"
        Me.chkSelectKPType.UseVisualStyleBackColor = true
        '
        'txtRankCount
        '
        Me.txtRankCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.txtRankCount.Font = New System.Drawing.Font("新細明體", 12!)
        Me.txtRankCount.Location = New System.Drawing.Point(146, 244)
        Me.txtRankCount.Name = "txtRankCount"
        Me.txtRankCount.Size = New System.Drawing.Size(61, 27)
        Me.txtRankCount.TabIndex = 39
        Me.txtRankCount.Text = "30"
        Me.txtRankCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label3.Location = New System.Drawing.Point(93, 246)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 19)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "排行數"
        '
        'chkPrintODRate
        '
        Me.chkPrintODRate.AutoSize = true
        Me.chkPrintODRate.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkPrintODRate.Location = New System.Drawing.Point(96, 290)
        Me.chkPrintODRate.Name = "chkPrintODRate"
        Me.chkPrintODRate.Size = New System.Drawing.Size(112, 21)
        Me.chkPrintODRate.TabIndex = 37
        Me.chkPrintODRate.Text = "列印報廢率"
        Me.chkPrintODRate.UseVisualStyleBackColor = true
        Me.chkPrintODRate.Visible = false
        '
        'chkNoS2
        '
        Me.chkNoS2.AutoSize = true
        Me.chkNoS2.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkNoS2.Location = New System.Drawing.Point(96, 201)
        Me.chkNoS2.Name = "chkNoS2"
        Me.chkNoS2.Size = New System.Drawing.Size(207, 21)
        Me.chkNoS2.TabIndex = 36
        Me.chkNoS2.Text = "不統計套餐選項(S2項目)"
        Me.chkNoS2.UseVisualStyleBackColor = true
        '
        'chk1
        '
        Me.chk1.AutoSize = true
        Me.chk1.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chk1.Location = New System.Drawing.Point(96, 158)
        Me.chk1.Name = "chk1"
        Me.chk1.Size = New System.Drawing.Size(205, 21)
        Me.chk1.TabIndex = 35
        Me.chk1.Text = "不要統計金額為0的品項"
        Me.chk1.UseVisualStyleBackColor = true
        '
        'optRankAmt
        '
        Me.optRankAmt.AutoSize = true
        Me.optRankAmt.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.optRankAmt.Location = New System.Drawing.Point(228, 113)
        Me.optRankAmt.Name = "optRankAmt"
        Me.optRankAmt.Size = New System.Drawing.Size(111, 21)
        Me.optRankAmt.TabIndex = 34
        Me.optRankAmt.Text = "以金額統計"
        Me.optRankAmt.UseVisualStyleBackColor = true
        '
        'optRankQty
        '
        Me.optRankQty.AutoSize = true
        Me.optRankQty.Checked = true
        Me.optRankQty.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.optRankQty.Location = New System.Drawing.Point(73, 113)
        Me.optRankQty.Name = "optRankQty"
        Me.optRankQty.Size = New System.Drawing.Size(111, 21)
        Me.optRankQty.TabIndex = 33
        Me.optRankQty.TabStop = true
        Me.optRankQty.Text = "以數量統計"
        Me.optRankQty.UseVisualStyleBackColor = true
        '
        'imgNextB
        '
        Me.imgNextB.Image = CType(resources.GetObject("imgNextB.Image"),System.Drawing.Image)
        Me.imgNextB.Location = New System.Drawing.Point(345, 59)
        Me.imgNextB.Name = "imgNextB"
        Me.imgNextB.Size = New System.Drawing.Size(38, 37)
        Me.imgNextB.TabIndex = 32
        Me.imgNextB.UseVisualStyleBackColor = true
        '
        'imgPrevB
        '
        Me.imgPrevB.Image = CType(resources.GetObject("imgPrevB.Image"),System.Drawing.Image)
        Me.imgPrevB.Location = New System.Drawing.Point(125, 58)
        Me.imgPrevB.Name = "imgPrevB"
        Me.imgPrevB.Size = New System.Drawing.Size(38, 37)
        Me.imgPrevB.TabIndex = 31
        Me.imgPrevB.UseVisualStyleBackColor = true
        '
        'txtDateE
        '
        Me.txtDateE.BackColor = System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.txtDateE.Font = New System.Drawing.Font("新細明體", 12!)
        Me.txtDateE.Location = New System.Drawing.Point(269, 31)
        Me.txtDateE.Name = "txtDateE"
        Me.txtDateE.ReadOnly = true
        Me.txtDateE.Size = New System.Drawing.Size(114, 27)
        Me.txtDateE.TabIndex = 30
        Me.txtDateE.Text = "105/3/8"
        Me.txtDateE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDateB
        '
        Me.txtDateB.BackColor = System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.txtDateB.Font = New System.Drawing.Font("新細明體", 12!)
        Me.txtDateB.Location = New System.Drawing.Point(125, 31)
        Me.txtDateB.Name = "txtDateB"
        Me.txtDateB.ReadOnly = true
        Me.txtDateB.Size = New System.Drawing.Size(114, 27)
        Me.txtDateB.TabIndex = 29
        Me.txtDateB.Text = "105/3/8"
        Me.txtDateB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label2.Location = New System.Drawing.Point(238, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 19)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "-至-"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label1.Location = New System.Drawing.Point(48, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 19)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "統計日期:"
        '
        'pag2
        '
        Me.pag2.Controls.Add(Me.fgMenuType)
        Me.pag2.Controls.Add(Me.chkPriceType)
        Me.pag2.Controls.Add(Me.cmdTypeOrder2)
        Me.pag2.Controls.Add(Me.chkQryAllType)
        Me.pag2.Controls.Add(Me.cmdPrintByGroup)
        Me.pag2.Location = New System.Drawing.Point(1, 39)
        Me.pag2.Name = "pag2"
        Me.pag2.Size = New System.Drawing.Size(671, 362)
        Me.pag2.TabIndex = 1
        Me.pag2.Text = "分類排行"
        '
        'fgMenuType
        '
        Me.fgMenuType.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgMenuType.ExtendLastCol = true
        Me.fgMenuType.FixedCols = 0
        Me.fgMenuType.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgMenuType.Location = New System.Drawing.Point(332, 71)
        Me.fgMenuType.Name = "fgMenuType"
        Me.fgMenuType.NodeClosedPicture = Nothing
        Me.fgMenuType.NodeOpenPicture = Nothing
        Me.fgMenuType.OutlineCol = -1
        Me.fgMenuType.RowHeightMin = 30
        Me.fgMenuType.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgMenuType.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fgMenuType.Size = New System.Drawing.Size(221, 271)
        Me.fgMenuType.StyleInfo = resources.GetString("fgMenuType.StyleInfo")
        Me.fgMenuType.TabIndex = 21
        Me.fgMenuType.TreeColor = System.Drawing.Color.DarkGray
        Me.fgMenuType.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'chkPriceType
        '
        Me.chkPriceType.AutoSize = true
        Me.chkPriceType.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkPriceType.Location = New System.Drawing.Point(43, 40)
        Me.chkPriceType.Name = "chkPriceType"
        Me.chkPriceType.Size = New System.Drawing.Size(95, 21)
        Me.chkPriceType.TabIndex = 37
        Me.chkPriceType.Text = "區分價別"
        Me.chkPriceType.UseVisualStyleBackColor = true
        '
        'cmdTypeOrder2
        '
        Me.cmdTypeOrder2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdTypeOrder2.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdTypeOrder2.Location = New System.Drawing.Point(43, 196)
        Me.cmdTypeOrder2.Name = "cmdTypeOrder2"
        Me.cmdTypeOrder2.Size = New System.Drawing.Size(175, 64)
        Me.cmdTypeOrder2.TabIndex = 45
        Me.cmdTypeOrder2.Text = "分類排行表(TM88)"
        Me.cmdTypeOrder2.UseVisualStyleBackColor = false
        '
        'chkQryAllType
        '
        Me.chkQryAllType.AutoSize = true
        Me.chkQryAllType.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkQryAllType.Location = New System.Drawing.Point(43, 80)
        Me.chkQryAllType.Name = "chkQryAllType"
        Me.chkQryAllType.Size = New System.Drawing.Size(129, 21)
        Me.chkQryAllType.TabIndex = 38
        Me.chkQryAllType.Text = "統計全部類別"
        Me.chkQryAllType.UseVisualStyleBackColor = true
        '
        'cmdPrintByGroup
        '
        Me.cmdPrintByGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.cmdPrintByGroup.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdPrintByGroup.Location = New System.Drawing.Point(43, 126)
        Me.cmdPrintByGroup.Name = "cmdPrintByGroup"
        Me.cmdPrintByGroup.Size = New System.Drawing.Size(175, 64)
        Me.cmdPrintByGroup.TabIndex = 44
        Me.cmdPrintByGroup.Text = "分類銷售排行表"
        Me.cmdPrintByGroup.UseVisualStyleBackColor = false
        '
        'pag3
        '
        Me.pag3.Controls.Add(Me.txtKPTypeMaxCount)
        Me.pag3.Controls.Add(Me.fgKPtype)
        Me.pag3.Controls.Add(Me.Label4)
        Me.pag3.Controls.Add(Me.cmdKPType)
        Me.pag3.Controls.Add(Me.chkTM88form)
        Me.pag3.Controls.Add(Me.cmdPrintKPType)
        Me.pag3.Location = New System.Drawing.Point(1, 39)
        Me.pag3.Name = "pag3"
        Me.pag3.Size = New System.Drawing.Size(671, 362)
        Me.pag3.TabIndex = 2
        Me.pag3.Text = "部門排行"
        '
        'txtKPTypeMaxCount
        '
        Me.txtKPTypeMaxCount.BackColor = System.Drawing.Color.White
        Me.txtKPTypeMaxCount.Font = New System.Drawing.Font("新細明體", 12!)
        Me.txtKPTypeMaxCount.Location = New System.Drawing.Point(368, 261)
        Me.txtKPTypeMaxCount.Name = "txtKPTypeMaxCount"
        Me.txtKPTypeMaxCount.Size = New System.Drawing.Size(29, 27)
        Me.txtKPTypeMaxCount.TabIndex = 48
        Me.txtKPTypeMaxCount.Text = "30"
        Me.txtKPTypeMaxCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'fgKPtype
        '
        Me.fgKPtype.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgKPtype.ExtendLastCol = true
        Me.fgKPtype.FixedCols = 0
        Me.fgKPtype.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgKPtype.Location = New System.Drawing.Point(158, 27)
        Me.fgKPtype.Name = "fgKPtype"
        Me.fgKPtype.NodeClosedPicture = Nothing
        Me.fgKPtype.NodeOpenPicture = Nothing
        Me.fgKPtype.OutlineCol = -1
        Me.fgKPtype.RowHeightMin = 30
        Me.fgKPtype.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgKPtype.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fgKPtype.Size = New System.Drawing.Size(187, 189)
        Me.fgKPtype.StyleInfo = resources.GetString("fgKPtype.StyleInfo")
        Me.fgKPtype.TabIndex = 22
        Me.fgKPtype.TreeColor = System.Drawing.Color.DarkGray
        Me.fgKPtype.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.Label4.Location = New System.Drawing.Point(315, 263)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 19)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "排行數"
        '
        'cmdKPType
        '
        Me.cmdKPType.BackColor = System.Drawing.Color.Silver
        Me.cmdKPType.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdKPType.Location = New System.Drawing.Point(395, 65)
        Me.cmdKPType.Name = "cmdKPType"
        Me.cmdKPType.Size = New System.Drawing.Size(145, 54)
        Me.cmdKPType.TabIndex = 44
        Me.cmdKPType.Text = "依選定部門排行(F)"
        Me.cmdKPType.UseVisualStyleBackColor = false
        '
        'chkTM88form
        '
        Me.chkTM88form.AutoSize = true
        Me.chkTM88form.Font = New System.Drawing.Font("新細明體", 12.5!)
        Me.chkTM88form.Location = New System.Drawing.Point(170, 305)
        Me.chkTM88form.Name = "chkTM88form"
        Me.chkTM88form.Size = New System.Drawing.Size(135, 21)
        Me.chkTM88form.TabIndex = 46
        Me.chkTM88form.Text = "使用TM88列印"
        Me.chkTM88form.UseVisualStyleBackColor = true
        '
        'cmdPrintKPType
        '
        Me.cmdPrintKPType.BackColor = System.Drawing.Color.Silver
        Me.cmdPrintKPType.Font = New System.Drawing.Font("新細明體", 11!)
        Me.cmdPrintKPType.Location = New System.Drawing.Point(158, 245)
        Me.cmdPrintKPType.Name = "cmdPrintKPType"
        Me.cmdPrintKPType.Size = New System.Drawing.Size(145, 54)
        Me.cmdPrintKPType.TabIndex = 45
        Me.cmdPrintKPType.Text = "部門銷售雙排行"
        Me.cmdPrintKPType.UseVisualStyleBackColor = false
        '
        'pag4
        '
        Me.pag4.Controls.Add(Me.fg4M)
        Me.pag4.Controls.Add(Me.fgList)
        Me.pag4.Controls.Add(Me.fg3M)
        Me.pag4.Controls.Add(Me.fg2M)
        Me.pag4.Location = New System.Drawing.Point(1, 39)
        Me.pag4.Name = "pag4"
        Me.pag4.Size = New System.Drawing.Size(671, 362)
        Me.pag4.TabIndex = 3
        Me.pag4.Text = "temp"
        '
        'fg4M
        '
        Me.fg4M.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fg4M.ExtendLastCol = true
        Me.fg4M.FixedCols = 0
        Me.fg4M.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg4M.Location = New System.Drawing.Point(24, 232)
        Me.fg4M.Name = "fg4M"
        Me.fg4M.NodeClosedPicture = Nothing
        Me.fg4M.NodeOpenPicture = Nothing
        Me.fg4M.OutlineCol = -1
        Me.fg4M.RowHeightMin = 30
        Me.fg4M.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fg4M.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fg4M.Size = New System.Drawing.Size(389, 63)
        Me.fg4M.StyleInfo = resources.GetString("fg4M.StyleInfo")
        Me.fg4M.TabIndex = 25
        Me.fg4M.TreeColor = System.Drawing.Color.DarkGray
        Me.fg4M.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'fgList
        '
        Me.fgList.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgList.ExtendLastCol = true
        Me.fgList.FixedCols = 0
        Me.fgList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgList.Location = New System.Drawing.Point(24, 25)
        Me.fgList.Name = "fgList"
        Me.fgList.NodeClosedPicture = Nothing
        Me.fgList.NodeOpenPicture = Nothing
        Me.fgList.OutlineCol = -1
        Me.fgList.RowHeightMin = 30
        Me.fgList.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgList.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fgList.Size = New System.Drawing.Size(389, 63)
        Me.fgList.StyleInfo = resources.GetString("fgList.StyleInfo")
        Me.fgList.TabIndex = 22
        Me.fgList.TreeColor = System.Drawing.Color.DarkGray
        Me.fgList.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'fg3M
        '
        Me.fg3M.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fg3M.ExtendLastCol = true
        Me.fg3M.FixedCols = 0
        Me.fg3M.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg3M.Location = New System.Drawing.Point(24, 163)
        Me.fg3M.Name = "fg3M"
        Me.fg3M.NodeClosedPicture = Nothing
        Me.fg3M.NodeOpenPicture = Nothing
        Me.fg3M.OutlineCol = -1
        Me.fg3M.RowHeightMin = 30
        Me.fg3M.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fg3M.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fg3M.Size = New System.Drawing.Size(389, 63)
        Me.fg3M.StyleInfo = resources.GetString("fg3M.StyleInfo")
        Me.fg3M.TabIndex = 24
        Me.fg3M.TreeColor = System.Drawing.Color.DarkGray
        Me.fg3M.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'fg2M
        '
        Me.fg2M.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fg2M.ExtendLastCol = true
        Me.fg2M.FixedCols = 0
        Me.fg2M.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg2M.Location = New System.Drawing.Point(24, 94)
        Me.fg2M.Name = "fg2M"
        Me.fg2M.NodeClosedPicture = Nothing
        Me.fg2M.NodeOpenPicture = Nothing
        Me.fg2M.OutlineCol = -1
        Me.fg2M.RowHeightMin = 30
        Me.fg2M.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fg2M.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fg2M.Size = New System.Drawing.Size(389, 63)
        Me.fg2M.StyleInfo = resources.GetString("fg2M.StyleInfo")
        Me.fg2M.TabIndex = 23
        Me.fg2M.TreeColor = System.Drawing.Color.DarkGray
        Me.fg2M.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = false
        Me.C1SizerLight1.ResizeFonts = false
        Me.C1SizerLight1.SetAutoResize(Me, false)
        '
        'Timer1
        '
        '
        'fmAP303
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 16!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.ClientSize = New System.Drawing.Size(673, 478)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = false
        Me.Name = "fmAP303"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmMain"
        Me.pnlBottom.ResumeLayout(false)
        Me.pnlTop.ResumeLayout(false)
        Me.pnlMain.ResumeLayout(false)
        CType(Me.TabPage,System.ComponentModel.ISupportInitialize).EndInit
        Me.TabPage.ResumeLayout(false)
        Me.pag1.ResumeLayout(false)
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        Me.pag2.ResumeLayout(false)
        Me.pag2.PerformLayout
        CType(Me.fgMenuType,System.ComponentModel.ISupportInitialize).EndInit
        Me.pag3.ResumeLayout(false)
        Me.pag3.PerformLayout
        CType(Me.fgKPtype,System.ComponentModel.ISupportInitialize).EndInit
        Me.pag4.ResumeLayout(false)
        CType(Me.fg4M,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.fgList,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.fg3M,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.fg2M,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.C1SizerLight1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblProgID As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd2M As System.Windows.Forms.Button
    Friend WithEvents cmdPrintS As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents chkSelectKPType As System.Windows.Forms.CheckBox
    Friend WithEvents txtRankCount As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkPrintODRate As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoS2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk1 As System.Windows.Forms.CheckBox
    Friend WithEvents optRankAmt As System.Windows.Forms.RadioButton
    Friend WithEvents optRankQty As System.Windows.Forms.RadioButton
    Friend WithEvents imgNextB As System.Windows.Forms.Button
    Friend WithEvents imgPrevB As System.Windows.Forms.Button
    Friend WithEvents txtDateE As System.Windows.Forms.TextBox
    Friend WithEvents txtDateB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fgMenuType As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdTypeOrder2 As System.Windows.Forms.Button
    Friend WithEvents cmdPrintByGroup As System.Windows.Forms.Button
    Friend WithEvents chkQryAllType As System.Windows.Forms.CheckBox
    Friend WithEvents chkPriceType As System.Windows.Forms.CheckBox
    Friend WithEvents txtKPTypeMaxCount As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkTM88form As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrintKPType As System.Windows.Forms.Button
    Friend WithEvents cmdKPType As System.Windows.Forms.Button
    Friend WithEvents fgKPtype As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fg4M As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fg3M As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fg2M As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents TabPage As C1.Win.C1Command.C1DockingTab
    Friend WithEvents pag1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag4 As C1.Win.C1Command.C1DockingTabPage
End Class
