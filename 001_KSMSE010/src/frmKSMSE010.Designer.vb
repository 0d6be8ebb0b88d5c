<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKSMSE010
    Inherits GalriVik.CForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim CBaseCtl_CtlAttribute15 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str61 As GalriVik.Str = New GalriVik.Str()
        Dim Str62 As GalriVik.Str = New GalriVik.Str()
        Dim Str63 As GalriVik.Str = New GalriVik.Str()
        Dim Str64 As GalriVik.Str = New GalriVik.Str()
        Dim Str65 As GalriVik.Str = New GalriVik.Str()
        Dim Str66 As GalriVik.Str = New GalriVik.Str()
        Dim Str67 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute16 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str68 As GalriVik.Str = New GalriVik.Str()
        Dim Str69 As GalriVik.Str = New GalriVik.Str()
        Dim Str70 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute17 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str71 As GalriVik.Str = New GalriVik.Str()
        Dim Str72 As GalriVik.Str = New GalriVik.Str()
        Dim Str73 As GalriVik.Str = New GalriVik.Str()
        Dim Str74 As GalriVik.Str = New GalriVik.Str()
        Dim Str75 As GalriVik.Str = New GalriVik.Str()
        Dim Str76 As GalriVik.Str = New GalriVik.Str()
        Dim Str77 As GalriVik.Str = New GalriVik.Str()
        Dim Str78 As GalriVik.Str = New GalriVik.Str()
        Dim Str79 As GalriVik.Str = New GalriVik.Str()
        Dim Str80 As GalriVik.Str = New GalriVik.Str()
        Dim Str81 As GalriVik.Str = New GalriVik.Str()
        Dim Str82 As GalriVik.Str = New GalriVik.Str()
        Dim Str83 As GalriVik.Str = New GalriVik.Str()
        Dim Str84 As GalriVik.Str = New GalriVik.Str()
        Dim Str85 As GalriVik.Str = New GalriVik.Str()
        Dim Str86 As GalriVik.Str = New GalriVik.Str()
        Dim Str87 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute18 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str88 As GalriVik.Str = New GalriVik.Str()
        Dim Str89 As GalriVik.Str = New GalriVik.Str()
        Dim Str90 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute19 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str91 As GalriVik.Str = New GalriVik.Str()
        Dim Str92 As GalriVik.Str = New GalriVik.Str()
        Dim Str93 As GalriVik.Str = New GalriVik.Str()
        Dim Str94 As GalriVik.Str = New GalriVik.Str()
        Dim Str95 As GalriVik.Str = New GalriVik.Str()
        Dim Str96 As GalriVik.Str = New GalriVik.Str()
        Dim Str97 As GalriVik.Str = New GalriVik.Str()
        Dim Str98 As GalriVik.Str = New GalriVik.Str()
        Dim Str99 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute20 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str100 As GalriVik.Str = New GalriVik.Str()
        Dim Str101 As GalriVik.Str = New GalriVik.Str()
        Dim Str102 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute21 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str103 As GalriVik.Str = New GalriVik.Str()
        Dim Str104 As GalriVik.Str = New GalriVik.Str()
        Dim Str105 As GalriVik.Str = New GalriVik.Str()
        Dim CBaseCtl_CtlAttribute22 As GalriVik.CBaseCtl_CtlAttribute = New GalriVik.CBaseCtl_CtlAttribute()
        Dim Str106 As GalriVik.Str = New GalriVik.Str()
        Dim Str107 As GalriVik.Str = New GalriVik.Str()
        Dim Str108 As GalriVik.Str = New GalriVik.Str()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.CLabel1 = New GalriVik.CLabel()
        Me.cmbHSyozokuCD = New GalriVik.CComboBox()
        Me.cmbHTantoName = New GalriVik.CComboBox()
        Me.CLabel2 = New GalriVik.CLabel()
        Me.CLabel3 = New GalriVik.CLabel()
        Me.cmbHTantoCD = New GalriVik.CComboBox()
        Me.frForm = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdF12 = New GalriVik.CButton()
        Me.cmdF11 = New GalriVik.CButton()
        Me.cmdF10 = New GalriVik.CButton()
        Me.cmdF09 = New GalriVik.CButton()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdF08 = New GalriVik.CButton()
        Me.cmdF07 = New GalriVik.CButton()
        Me.cmdF06 = New GalriVik.CButton()
        Me.cmdF05 = New GalriVik.CButton()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdF04 = New GalriVik.CButton()
        Me.cmdF03 = New GalriVik.CButton()
        Me.cmdF02 = New GalriVik.CButton()
        Me.cmdF01 = New GalriVik.CButton()
        Me.panelbody = New System.Windows.Forms.Panel()
        Me.lblSyozokuName = New GalriVik.CLabel()
        Me.lblSyozokuNameTitle = New GalriVik.CLabel()
        Me.txtTantoName = New GalriVik.CTextBox()
        Me.txtTantoCD = New GalriVik.CTextBox()
        Me.txtSyozokuCD = New GalriVik.CTextBox()
        Me.lblTantoNameTitle = New GalriVik.CLabel()
        Me.lblTantoCDTitle = New GalriVik.CLabel()
        Me.lblSyozokuCDTitle = New GalriVik.CLabel()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.frForm.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.panelbody.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel6)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(1)
        Me.GroupBox1.Size = New System.Drawing.Size(283, 88)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.CLabel1, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.cmbHSyozokuCD, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.cmbHTantoName, 1, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.CLabel2, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.CLabel3, 0, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.cmbHTantoCD, 1, 1)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(1, 13)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 3
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(281, 74)
        Me.TableLayoutPanel6.TabIndex = 3
        '
        'CLabel1
        '
        Me.CLabel1.AutoSize = True
        Me.CLabel1.bSizeChangeFlg = False
        Me.CLabel1.bSortable = False
        Me.CLabel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CLabel1.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.CLabel1.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.CLabel1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CLabel1.Location = New System.Drawing.Point(3, 0)
        Me.CLabel1.Name = "CLabel1"
        CBaseCtl_CtlAttribute15.iGroup = 0
        CBaseCtl_CtlAttribute15.iMaxLength = 0
        CBaseCtl_CtlAttribute15.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute15.oOrgFColor = System.Drawing.Color.Empty
        Str61.Val = ""
        CBaseCtl_CtlAttribute15.sFormatting = Str61
        Str62.Val = ""
        CBaseCtl_CtlAttribute15.sInputChars = Str62
        Me.CLabel1.oAttribute = CBaseCtl_CtlAttribute15
        Me.CLabel1.oFormatting = ""
        Str63.Val = ""
        Me.CLabel1.sBaseName = Str63
        Me.CLabel1.sBufferValue = "所属コード"
        Me.CLabel1.Size = New System.Drawing.Size(74, 24)
        Me.CLabel1.TabIndex = 1
        Me.CLabel1.Text = "所属コード"
        Me.CLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbHSyozokuCD
        '
        Me.cmbHSyozokuCD.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cmbHSyozokuCD.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbHSyozokuCD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbHSyozokuCD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHSyozokuCD.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.cmbHSyozokuCD.FormattingEnabled = True
        Me.cmbHSyozokuCD.iGroup = 0
        Me.cmbHSyozokuCD.iTabindex = 2
        Me.cmbHSyozokuCD.Location = New System.Drawing.Point(83, 3)
        Me.cmbHSyozokuCD.Name = "cmbHSyozokuCD"
        Me.cmbHSyozokuCD.oCheck = Nothing
        Me.cmbHSyozokuCD.oFormatting = ""
        Me.cmbHSyozokuCD.oNextCtl = Nothing
        Str64.Val = ""
        Me.cmbHSyozokuCD.sBaseName = Str64
        Me.cmbHSyozokuCD.sBufferValue = ""
        Me.cmbHSyozokuCD.sCode = ""
        Me.cmbHSyozokuCD.sInputChars = ""
        Me.cmbHSyozokuCD.Size = New System.Drawing.Size(195, 20)
        Str65.Val = ""
        Me.cmbHSyozokuCD.TabIndex = 2
        '
        'cmbHTantoName
        '
        Me.cmbHTantoName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cmbHTantoName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbHTantoName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbHTantoName.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.cmbHTantoName.FormattingEnabled = True
        Me.cmbHTantoName.iGroup = 0
        Me.cmbHTantoName.iTabindex = 6
        Me.cmbHTantoName.Location = New System.Drawing.Point(83, 51)
        Me.cmbHTantoName.Name = "cmbHTantoName"
        Me.cmbHTantoName.oCheck = Nothing
        Me.cmbHTantoName.oFormatting = ""
        Me.cmbHTantoName.oNextCtl = Nothing
        Str66.Val = ""
        Me.cmbHTantoName.sBaseName = Str66
        Me.cmbHTantoName.sBufferValue = ""
        Me.cmbHTantoName.sCode = ""
        Me.cmbHTantoName.sInputChars = ""
        Me.cmbHTantoName.Size = New System.Drawing.Size(195, 20)
        Str67.Val = ""
        Me.cmbHTantoName.TabIndex = 6
        '
        'CLabel2
        '
        Me.CLabel2.AutoSize = True
        Me.CLabel2.bSizeChangeFlg = False
        Me.CLabel2.bSortable = False
        Me.CLabel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CLabel2.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.CLabel2.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.CLabel2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CLabel2.Location = New System.Drawing.Point(3, 24)
        Me.CLabel2.Name = "CLabel2"
        CBaseCtl_CtlAttribute16.iGroup = 0
        CBaseCtl_CtlAttribute16.iMaxLength = 0
        CBaseCtl_CtlAttribute16.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute16.oOrgFColor = System.Drawing.Color.Empty
        Str68.Val = ""
        CBaseCtl_CtlAttribute16.sFormatting = Str68
        Str69.Val = ""
        CBaseCtl_CtlAttribute16.sInputChars = Str69
        Me.CLabel2.oAttribute = CBaseCtl_CtlAttribute16
        Me.CLabel2.oFormatting = ""
        Str70.Val = ""
        Me.CLabel2.sBaseName = Str70
        Me.CLabel2.sBufferValue = "担当コード"
        Me.CLabel2.Size = New System.Drawing.Size(74, 24)
        Me.CLabel2.TabIndex = 3
        Me.CLabel2.Text = "担当コード"
        Me.CLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CLabel3
        '
        Me.CLabel3.AutoSize = True
        Me.CLabel3.bSizeChangeFlg = False
        Me.CLabel3.bSortable = False
        Me.CLabel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CLabel3.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.CLabel3.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.CLabel3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CLabel3.Location = New System.Drawing.Point(3, 48)
        Me.CLabel3.Name = "CLabel3"
        CBaseCtl_CtlAttribute17.iGroup = 0
        CBaseCtl_CtlAttribute17.iMaxLength = 0
        CBaseCtl_CtlAttribute17.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute17.oOrgFColor = System.Drawing.Color.Empty
        Str71.Val = ""
        CBaseCtl_CtlAttribute17.sFormatting = Str71
        Str72.Val = ""
        CBaseCtl_CtlAttribute17.sInputChars = Str72
        Me.CLabel3.oAttribute = CBaseCtl_CtlAttribute17
        Me.CLabel3.oFormatting = ""
        Str73.Val = ""
        Me.CLabel3.sBaseName = Str73
        Me.CLabel3.sBufferValue = "担当名"
        Me.CLabel3.Size = New System.Drawing.Size(74, 26)
        Me.CLabel3.TabIndex = 5
        Me.CLabel3.Text = "担当名"
        Me.CLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbHTantoCD
        '
        Me.cmbHTantoCD.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cmbHTantoCD.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbHTantoCD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbHTantoCD.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.cmbHTantoCD.FormattingEnabled = True
        Me.cmbHTantoCD.iGroup = 0
        Me.cmbHTantoCD.iTabindex = 4
        Me.cmbHTantoCD.Location = New System.Drawing.Point(83, 27)
        Me.cmbHTantoCD.Name = "cmbHTantoCD"
        Me.cmbHTantoCD.oCheck = Nothing
        Me.cmbHTantoCD.oFormatting = ""
        Me.cmbHTantoCD.oNextCtl = Nothing
        Str74.Val = ""
        Me.cmbHTantoCD.sBaseName = Str74
        Me.cmbHTantoCD.sBufferValue = ""
        Me.cmbHTantoCD.sCode = ""
        Me.cmbHTantoCD.sInputChars = ""
        Me.cmbHTantoCD.Size = New System.Drawing.Size(195, 20)
        Str75.Val = ""
        Me.cmbHTantoCD.TabIndex = 4
        '
        'frForm
        '
        Me.frForm.CausesValidation = False
        Me.frForm.ColumnCount = 1
        Me.frForm.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.frForm.Controls.Add(Me.TableLayoutPanel2, 0, 2)
        Me.frForm.Controls.Add(Me.GroupBox1, 0, 0)
        Me.frForm.Controls.Add(Me.panelbody, 0, 1)
        Me.frForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frForm.Location = New System.Drawing.Point(0, 0)
        Me.frForm.Margin = New System.Windows.Forms.Padding(0)
        Me.frForm.Name = "frForm"
        Me.frForm.RowCount = 3
        Me.frForm.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 94.0!))
        Me.frForm.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.frForm.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 47.0!))
        Me.frForm.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.frForm.Size = New System.Drawing.Size(1016, 734)
        Me.frForm.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.CausesValidation = False
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel5, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel4, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(10, 690)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(10, 3, 5, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(1001, 41)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 4
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.cmdF12, 3, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.cmdF11, 2, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.cmdF10, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.cmdF09, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(676, 0)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(315, 41)
        Me.TableLayoutPanel5.TabIndex = 5
        '
        'cmdF12
        '
        Me.cmdF12.CausesValidation = False
        Me.cmdF12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF12.iID = 12
        Me.cmdF12.Location = New System.Drawing.Point(237, 3)
        Me.cmdF12.Name = "cmdF12"
        Str76.Val = ""
        Me.cmdF12.sBaseName = Str76
        Me.cmdF12.sBufferValue = ""
        Me.cmdF12.Size = New System.Drawing.Size(75, 35)
        Me.cmdF12.TabIndex = 3
        Me.cmdF12.UseVisualStyleBackColor = True
        '
        'cmdF11
        '
        Me.cmdF11.CausesValidation = False
        Me.cmdF11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF11.iID = 11
        Me.cmdF11.Location = New System.Drawing.Point(159, 3)
        Me.cmdF11.Name = "cmdF11"
        Str77.Val = ""
        Me.cmdF11.sBaseName = Str77
        Me.cmdF11.sBufferValue = ""
        Me.cmdF11.Size = New System.Drawing.Size(72, 35)
        Me.cmdF11.TabIndex = 2
        Me.cmdF11.UseVisualStyleBackColor = True
        '
        'cmdF10
        '
        Me.cmdF10.CausesValidation = False
        Me.cmdF10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF10.iID = 10
        Me.cmdF10.Location = New System.Drawing.Point(81, 3)
        Me.cmdF10.Name = "cmdF10"
        Str78.Val = ""
        Me.cmdF10.sBaseName = Str78
        Me.cmdF10.sBufferValue = ""
        Me.cmdF10.Size = New System.Drawing.Size(72, 35)
        Me.cmdF10.TabIndex = 1
        Me.cmdF10.UseVisualStyleBackColor = True
        '
        'cmdF09
        '
        Me.cmdF09.CausesValidation = False
        Me.cmdF09.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF09.iID = 9
        Me.cmdF09.Location = New System.Drawing.Point(3, 3)
        Me.cmdF09.Name = "cmdF09"
        Str79.Val = ""
        Me.cmdF09.sBaseName = Str79
        Me.cmdF09.sBufferValue = ""
        Me.cmdF09.Size = New System.Drawing.Size(72, 35)
        Me.cmdF09.TabIndex = 0
        Me.cmdF09.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.CausesValidation = False
        Me.TableLayoutPanel4.ColumnCount = 4
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.cmdF08, 3, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cmdF07, 2, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cmdF06, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cmdF05, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(343, 0)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(313, 41)
        Me.TableLayoutPanel4.TabIndex = 4
        '
        'cmdF08
        '
        Me.cmdF08.CausesValidation = False
        Me.cmdF08.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF08.iID = 8
        Me.cmdF08.Location = New System.Drawing.Point(237, 3)
        Me.cmdF08.Name = "cmdF08"
        Str80.Val = ""
        Me.cmdF08.sBaseName = Str80
        Me.cmdF08.sBufferValue = "F8 終了" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF08.Size = New System.Drawing.Size(73, 35)
        Me.cmdF08.TabIndex = 3
        Me.cmdF08.Text = "F8 終了" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF08.UseVisualStyleBackColor = True
        '
        'cmdF07
        '
        Me.cmdF07.CausesValidation = False
        Me.cmdF07.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF07.iID = 7
        Me.cmdF07.Location = New System.Drawing.Point(159, 3)
        Me.cmdF07.Name = "cmdF07"
        Str81.Val = ""
        Me.cmdF07.sBaseName = Str81
        Me.cmdF07.sBufferValue = ""
        Me.cmdF07.Size = New System.Drawing.Size(72, 35)
        Me.cmdF07.TabIndex = 2
        Me.cmdF07.UseVisualStyleBackColor = True
        '
        'cmdF06
        '
        Me.cmdF06.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF06.iID = 6
        Me.cmdF06.Location = New System.Drawing.Point(81, 3)
        Me.cmdF06.Name = "cmdF06"
        Str82.Val = ""
        Me.cmdF06.sBaseName = Str82
        Me.cmdF06.sBufferValue = "F6 更新" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF06.Size = New System.Drawing.Size(72, 35)
        Me.cmdF06.TabIndex = 1
        Me.cmdF06.Text = "F6 更新" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF06.UseVisualStyleBackColor = True
        '
        'cmdF05
        '
        Me.cmdF05.CausesValidation = False
        Me.cmdF05.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF05.iID = 5
        Me.cmdF05.Location = New System.Drawing.Point(3, 3)
        Me.cmdF05.Name = "cmdF05"
        Str83.Val = ""
        Me.cmdF05.sBaseName = Str83
        Me.cmdF05.sBufferValue = ""
        Me.cmdF05.Size = New System.Drawing.Size(72, 35)
        Me.cmdF05.TabIndex = 0
        Me.cmdF05.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 4
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF04, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF03, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF02, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF01, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(10, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(313, 41)
        Me.TableLayoutPanel3.TabIndex = 3
        '
        'cmdF04
        '
        Me.cmdF04.CausesValidation = False
        Me.cmdF04.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF04.iID = 4
        Me.cmdF04.Location = New System.Drawing.Point(237, 3)
        Me.cmdF04.Name = "cmdF04"
        Str84.Val = ""
        Me.cmdF04.sBaseName = Str84
        Me.cmdF04.sBufferValue = ""
        Me.cmdF04.Size = New System.Drawing.Size(73, 35)
        Me.cmdF04.TabIndex = 3
        Me.cmdF04.UseVisualStyleBackColor = True
        '
        'cmdF03
        '
        Me.cmdF03.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF03.iID = 3
        Me.cmdF03.Location = New System.Drawing.Point(159, 3)
        Me.cmdF03.Name = "cmdF03"
        Str85.Val = ""
        Me.cmdF03.sBaseName = Str85
        Me.cmdF03.sBufferValue = "F3 表示" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF03.Size = New System.Drawing.Size(72, 35)
        Me.cmdF03.TabIndex = 2
        Me.cmdF03.Text = "F3 表示" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdF03.UseVisualStyleBackColor = True
        '
        'cmdF02
        '
        Me.cmdF02.CausesValidation = False
        Me.cmdF02.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF02.iID = 2
        Me.cmdF02.Location = New System.Drawing.Point(81, 3)
        Me.cmdF02.Name = "cmdF02"
        Str86.Val = ""
        Me.cmdF02.sBaseName = Str86
        Me.cmdF02.sBufferValue = "F2 検索"
        Me.cmdF02.Size = New System.Drawing.Size(72, 35)
        Me.cmdF02.TabIndex = 1
        Me.cmdF02.Text = "F2 検索"
        Me.cmdF02.UseVisualStyleBackColor = True
        '
        'cmdF01
        '
        Me.cmdF01.CausesValidation = False
        Me.cmdF01.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdF01.iID = 1
        Me.cmdF01.Location = New System.Drawing.Point(3, 3)
        Me.cmdF01.Name = "cmdF01"
        Str87.Val = ""
        Me.cmdF01.sBaseName = Str87
        Me.cmdF01.sBufferValue = ""
        Me.cmdF01.Size = New System.Drawing.Size(72, 35)
        Me.cmdF01.TabIndex = 0
        Me.cmdF01.UseVisualStyleBackColor = True
        '
        'panelbody
        '
        Me.panelbody.Controls.Add(Me.lblSyozokuName)
        Me.panelbody.Controls.Add(Me.lblSyozokuNameTitle)
        Me.panelbody.Controls.Add(Me.txtTantoName)
        Me.panelbody.Controls.Add(Me.txtTantoCD)
        Me.panelbody.Controls.Add(Me.txtSyozokuCD)
        Me.panelbody.Controls.Add(Me.lblTantoNameTitle)
        Me.panelbody.Controls.Add(Me.lblTantoCDTitle)
        Me.panelbody.Controls.Add(Me.lblSyozokuCDTitle)
        Me.panelbody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelbody.Location = New System.Drawing.Point(3, 97)
        Me.panelbody.Name = "panelbody"
        Me.panelbody.Size = New System.Drawing.Size(1010, 587)
        Me.panelbody.TabIndex = 3
        '
        'lblSyozokuName
        '
        Me.lblSyozokuName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyozokuName.bSizeChangeFlg = False
        Me.lblSyozokuName.bSortable = False
        Me.lblSyozokuName.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.lblSyozokuName.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.lblSyozokuName.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSyozokuName.Location = New System.Drawing.Point(145, 22)
        Me.lblSyozokuName.Name = "lblSyozokuName"
        CBaseCtl_CtlAttribute18.iGroup = 0
        CBaseCtl_CtlAttribute18.iMaxLength = 0
        CBaseCtl_CtlAttribute18.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute18.oOrgFColor = System.Drawing.Color.Empty
        Str88.Val = ""
        CBaseCtl_CtlAttribute18.sFormatting = Str88
        Str89.Val = ""
        CBaseCtl_CtlAttribute18.sInputChars = Str89
        Me.lblSyozokuName.oAttribute = CBaseCtl_CtlAttribute18
        Me.lblSyozokuName.oFormatting = ""
        Str90.Val = ""
        Me.lblSyozokuName.sBaseName = Str90
        Me.lblSyozokuName.sBufferValue = ""
        Me.lblSyozokuName.Size = New System.Drawing.Size(114, 17)
        Me.lblSyozokuName.TabIndex = 20
        '
        'lblSyozokuNameTitle
        '
        Me.lblSyozokuNameTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyozokuNameTitle.bSizeChangeFlg = False
        Me.lblSyozokuNameTitle.bSortable = False
        Me.lblSyozokuNameTitle.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.lblSyozokuNameTitle.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.lblSyozokuNameTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSyozokuNameTitle.Location = New System.Drawing.Point(145, 4)
        Me.lblSyozokuNameTitle.Name = "lblSyozokuNameTitle"
        CBaseCtl_CtlAttribute19.iGroup = 0
        CBaseCtl_CtlAttribute19.iMaxLength = 0
        CBaseCtl_CtlAttribute19.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute19.oOrgFColor = System.Drawing.Color.Empty
        Str91.Val = ""
        CBaseCtl_CtlAttribute19.sFormatting = Str91
        Str92.Val = ""
        CBaseCtl_CtlAttribute19.sInputChars = Str92
        Me.lblSyozokuNameTitle.oAttribute = CBaseCtl_CtlAttribute19
        Me.lblSyozokuNameTitle.oFormatting = ""
        Str93.Val = ""
        Me.lblSyozokuNameTitle.sBaseName = Str93
        Me.lblSyozokuNameTitle.sBufferValue = "所属名"
        Me.lblSyozokuNameTitle.Size = New System.Drawing.Size(114, 15)
        Me.lblSyozokuNameTitle.TabIndex = 19
        Me.lblSyozokuNameTitle.Text = "所属名"
        '
        'txtTantoName
        '
        Me.txtTantoName.BackColor = System.Drawing.SystemColors.Window
        Me.txtTantoName.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.txtTantoName.iGroup = 1
        Me.txtTantoName.iTabIndex = 18
        Me.txtTantoName.Location = New System.Drawing.Point(374, 21)
        Me.txtTantoName.MaxLength = 0
        Me.txtTantoName.Name = "txtTantoName"
        Me.txtTantoName.oCheck = Nothing
        Me.txtTantoName.sFormatting = ""
        Me.txtTantoName.oNameCtl = Nothing
        Me.txtTantoName.oNextCtl = Nothing
        Str94.Val = ""
        Me.txtTantoName.sBaseName = Str94
        Me.txtTantoName.sBufferValue = ""
        Me.txtTantoName.sCode = ""
        Me.txtTantoName.sInputChars = ""
        Me.txtTantoName.Size = New System.Drawing.Size(115, 19)
        Str95.Val = ""
        Me.txtTantoName.sStr = Str95
        Me.txtTantoName.TabIndex = 18
        '
        'txtTantoCD
        '
        Me.txtTantoCD.BackColor = System.Drawing.SystemColors.Window
        Me.txtTantoCD.eType = GalriVik.enum_CBaseCtl_StrType.NUM
        Me.txtTantoCD.iGroup = 1
        Me.txtTantoCD.iTabIndex = 17
        Me.txtTantoCD.Location = New System.Drawing.Point(259, 21)
        Me.txtTantoCD.MaxLength = 0
        Me.txtTantoCD.Name = "txtTantoCD"
        Me.txtTantoCD.oCheck = Nothing
        Me.txtTantoCD.sFormatting = ""
        Me.txtTantoCD.oNameCtl = Nothing
        Me.txtTantoCD.oNextCtl = Nothing
        Str96.Val = ""
        Me.txtTantoCD.sBaseName = Str96
        Me.txtTantoCD.sBufferValue = ""
        Me.txtTantoCD.sCode = ""
        Me.txtTantoCD.sInputChars = ""
        Me.txtTantoCD.Size = New System.Drawing.Size(115, 19)
        Str97.Val = ""
        Me.txtTantoCD.sStr = Str97
        Me.txtTantoCD.TabIndex = 17
        '
        'txtSyozokuCD
        '
        Me.txtSyozokuCD.BackColor = System.Drawing.SystemColors.Window
        Me.txtSyozokuCD.eType = GalriVik.enum_CBaseCtl_StrType.NUM
        Me.txtSyozokuCD.iGroup = 1
        Me.txtSyozokuCD.iTabIndex = 16
        Me.txtSyozokuCD.Location = New System.Drawing.Point(30, 21)
        Me.txtSyozokuCD.MaxLength = 0
        Me.txtSyozokuCD.Name = "txtSyozokuCD"
        Me.txtSyozokuCD.oCheck = Nothing
        Me.txtSyozokuCD.sFormatting = ""
        Me.txtSyozokuCD.oNameCtl = Nothing
        Me.txtSyozokuCD.oNextCtl = Nothing
        Str98.Val = ""
        Me.txtSyozokuCD.sBaseName = Str98
        Me.txtSyozokuCD.sBufferValue = ""
        Me.txtSyozokuCD.sCode = ""
        Me.txtSyozokuCD.sInputChars = ""
        Me.txtSyozokuCD.Size = New System.Drawing.Size(115, 19)
        Str99.Val = ""
        Me.txtSyozokuCD.sStr = Str99
        Me.txtSyozokuCD.TabIndex = 16
        '
        'lblTantoNameTitle
        '
        Me.lblTantoNameTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTantoNameTitle.bSizeChangeFlg = False
        Me.lblTantoNameTitle.bSortable = False
        Me.lblTantoNameTitle.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.lblTantoNameTitle.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.lblTantoNameTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTantoNameTitle.Location = New System.Drawing.Point(374, 4)
        Me.lblTantoNameTitle.Name = "lblTantoNameTitle"
        CBaseCtl_CtlAttribute20.iGroup = 0
        CBaseCtl_CtlAttribute20.iMaxLength = 0
        CBaseCtl_CtlAttribute20.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute20.oOrgFColor = System.Drawing.Color.Empty
        Str100.Val = ""
        CBaseCtl_CtlAttribute20.sFormatting = Str100
        Str101.Val = ""
        CBaseCtl_CtlAttribute20.sInputChars = Str101
        Me.lblTantoNameTitle.oAttribute = CBaseCtl_CtlAttribute20
        Me.lblTantoNameTitle.oFormatting = ""
        Str102.Val = ""
        Me.lblTantoNameTitle.sBaseName = Str102
        Me.lblTantoNameTitle.sBufferValue = "担当名"
        Me.lblTantoNameTitle.Size = New System.Drawing.Size(115, 14)
        Me.lblTantoNameTitle.TabIndex = 13
        Me.lblTantoNameTitle.Text = "担当名"
        '
        'lblTantoCDTitle
        '
        Me.lblTantoCDTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTantoCDTitle.bSizeChangeFlg = False
        Me.lblTantoCDTitle.bSortable = False
        Me.lblTantoCDTitle.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.lblTantoCDTitle.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.lblTantoCDTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTantoCDTitle.Location = New System.Drawing.Point(259, 4)
        Me.lblTantoCDTitle.Name = "lblTantoCDTitle"
        CBaseCtl_CtlAttribute21.iGroup = 0
        CBaseCtl_CtlAttribute21.iMaxLength = 0
        CBaseCtl_CtlAttribute21.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute21.oOrgFColor = System.Drawing.Color.Empty
        Str103.Val = ""
        CBaseCtl_CtlAttribute21.sFormatting = Str103
        Str104.Val = ""
        CBaseCtl_CtlAttribute21.sInputChars = Str104
        Me.lblTantoCDTitle.oAttribute = CBaseCtl_CtlAttribute21
        Me.lblTantoCDTitle.oFormatting = ""
        Str105.Val = ""
        Me.lblTantoCDTitle.sBaseName = Str105
        Me.lblTantoCDTitle.sBufferValue = "担当コード"
        Me.lblTantoCDTitle.Size = New System.Drawing.Size(115, 14)
        Me.lblTantoCDTitle.TabIndex = 12
        Me.lblTantoCDTitle.Text = "担当コード"
        '
        'lblSyozokuCDTitle
        '
        Me.lblSyozokuCDTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyozokuCDTitle.bSizeChangeFlg = False
        Me.lblSyozokuCDTitle.bSortable = False
        Me.lblSyozokuCDTitle.eSortOrder = GalriVik.CLabel.enum_SortOrder.none
        Me.lblSyozokuCDTitle.eType = GalriVik.enum_CBaseCtl_StrType.All
        Me.lblSyozokuCDTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSyozokuCDTitle.Location = New System.Drawing.Point(30, 4)
        Me.lblSyozokuCDTitle.Name = "lblSyozokuCDTitle"
        CBaseCtl_CtlAttribute22.iGroup = 0
        CBaseCtl_CtlAttribute22.iMaxLength = 0
        CBaseCtl_CtlAttribute22.oOrgBColor = System.Drawing.Color.Empty
        CBaseCtl_CtlAttribute22.oOrgFColor = System.Drawing.Color.Empty
        Str106.Val = ""
        CBaseCtl_CtlAttribute22.sFormatting = Str106
        Str107.Val = ""
        CBaseCtl_CtlAttribute22.sInputChars = Str107
        Me.lblSyozokuCDTitle.oAttribute = CBaseCtl_CtlAttribute22
        Me.lblSyozokuCDTitle.oFormatting = ""
        Str108.Val = ""
        Me.lblSyozokuCDTitle.sBaseName = Str108
        Me.lblSyozokuCDTitle.sBufferValue = "所属コード"
        Me.lblSyozokuCDTitle.Size = New System.Drawing.Size(115, 14)
        Me.lblSyozokuCDTitle.TabIndex = 8
        Me.lblSyozokuCDTitle.Text = "所属コード"
        '
        'frmKSMSE010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1016, 734)
        Me.Controls.Add(Me.frForm)
        Me.KeyPreview = True
        Me.Name = "frmKSMSE010"
        Me.Text = "担当マスタ保守"
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.frForm.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.panelbody.ResumeLayout(False)
        Me.panelbody.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CLabel1 As GalriVik.CLabel
    Friend WithEvents cmbHSyozokuCD As GalriVik.CComboBox
    Friend WithEvents frForm As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdF01 As GalriVik.CButton
    Friend WithEvents cmdF02 As GalriVik.CButton
    Friend WithEvents cmdF03 As GalriVik.CButton
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdF04 As GalriVik.CButton
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdF12 As GalriVik.CButton
    Friend WithEvents cmdF11 As GalriVik.CButton
    Friend WithEvents cmdF10 As GalriVik.CButton
    Friend WithEvents cmdF09 As GalriVik.CButton
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdF08 As GalriVik.CButton
    Friend WithEvents cmdF07 As GalriVik.CButton
    Friend WithEvents cmdF06 As GalriVik.CButton
    Friend WithEvents cmdF05 As GalriVik.CButton
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbHTantoName As GalriVik.CComboBox
    Friend WithEvents CLabel2 As GalriVik.CLabel
    Friend WithEvents CLabel3 As GalriVik.CLabel
    Friend WithEvents cmbHTantoCD As GalriVik.CComboBox
    Friend WithEvents panelbody As System.Windows.Forms.Panel
    Friend WithEvents lblSyozokuCDTitle As GalriVik.CLabel
    Friend WithEvents lblTantoNameTitle As GalriVik.CLabel
    Friend WithEvents lblTantoCDTitle As GalriVik.CLabel
    Friend WithEvents txtTantoName As GalriVik.CTextBox
    Friend WithEvents txtTantoCD As GalriVik.CTextBox
    Friend WithEvents txtSyozokuCD As GalriVik.CTextBox
    Friend WithEvents lblSyozokuNameTitle As GalriVik.CLabel
    Friend WithEvents lblSyozokuName As GalriVik.CLabel

End Class
