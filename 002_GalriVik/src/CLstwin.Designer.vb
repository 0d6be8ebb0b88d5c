<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CLstwin
    Inherits GalriVik.CForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdF04 As GalriVik.CButton
    Friend WithEvents cmdF08 As GalriVik.CButton
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents cmdF12 As GalriVik.CButton

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CLstwin))
        Dim MENAME As GalriVik.Str = New GalriVik.Str
        Dim BUFFER As GalriVik.Str = New GalriVik.Str
        Dim MENAME1 As GalriVik.Str = New GalriVik.Str
        Dim BUFFER1 As GalriVik.Str = New GalriVik.Str
        Dim MENAME2 As GalriVik.Str = New GalriVik.Str
        Dim BUFFER2 As GalriVik.Str = New GalriVik.Str
        Me.cmdF04 = New GalriVik.CButton
        Me.cmdF08 = New GalriVik.CButton
        Me.cmdF12 = New GalriVik.CButton
        Me.Panel = New System.Windows.Forms.Panel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.frSearch = New System.Windows.Forms.FlowLayoutPanel
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdF04
        '
        Me.cmdF04.CausesValidation = False
        Me.cmdF04.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdF04.iID = 4
        Me.cmdF04.Location = New System.Drawing.Point(3, 3)
        Me.cmdF04.Name = "cmdF04"
        Me.cmdF04.oImage = Nothing
        MENAME.Val = ""
        Me.cmdF04.sBaseName = MENAME
        BUFFER.Val = "名称検索(F4)"
        Me.cmdF04.sBufferValue = BUFFER
        Me.cmdF04.Size = New System.Drawing.Size(72, 33)
        Me.cmdF04.TabIndex = 10
        Me.cmdF04.TabStop = False
        Me.cmdF04.Tag = "4"
        Me.cmdF04.Text = "名称検索(F4)"
        '
        'cmdF08
        '
        Me.cmdF08.CausesValidation = False
        Me.cmdF08.iID = 8
        Me.cmdF08.Location = New System.Drawing.Point(146, 3)
        Me.cmdF08.Name = "cmdF08"
        Me.cmdF08.oImage = Nothing
        MENAME1.Val = ""
        Me.cmdF08.sBaseName = MENAME1
        BUFFER1.Val = "戻る   (F8)"
        Me.cmdF08.sBufferValue = BUFFER1
        Me.cmdF08.Size = New System.Drawing.Size(72, 33)
        Me.cmdF08.TabIndex = 11
        Me.cmdF08.TabStop = False
        Me.cmdF08.Tag = "8"
        Me.cmdF08.Text = "戻る   (F8)"
        '
        'cmdF12
        '
        Me.cmdF12.iID = 12
        Me.cmdF12.Location = New System.Drawing.Point(478, 3)
        Me.cmdF12.Name = "cmdF12"
        Me.cmdF12.oImage = Nothing
        MENAME2.Val = ""
        Me.cmdF12.sBaseName = MENAME2
        BUFFER2.Val = "選択(F12)"
        Me.cmdF12.sBufferValue = BUFFER2
        Me.cmdF12.Size = New System.Drawing.Size(72, 33)
        Me.cmdF12.TabIndex = 14
        Me.cmdF12.TabStop = False
        Me.cmdF12.Tag = "12"
        Me.cmdF12.Text = "選択(F12)"
        '
        'Panel
        '
        Me.Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel.Location = New System.Drawing.Point(3, 40)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(559, 337)
        Me.Panel.TabIndex = 22
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.frSearch, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(565, 425)
        Me.TableLayoutPanel1.TabIndex = 23
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF04, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF08, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmdF12, 4, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 383)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(559, 39)
        Me.TableLayoutPanel3.TabIndex = 24
        '
        'frSearch
        '
        Me.frSearch.AutoScroll = True
        Me.frSearch.AutoSize = True
        Me.frSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frSearch.Location = New System.Drawing.Point(3, 3)
        Me.frSearch.Name = "frSearch"
        Me.frSearch.Size = New System.Drawing.Size(559, 31)
        Me.frSearch.TabIndex = 25
        '
        'CLstwin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 13)
        Me.ClientSize = New System.Drawing.Size(565, 425)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CLstwin"
        Me.Text = "共通検索画面"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents frSearch As System.Windows.Forms.FlowLayoutPanel

End Class
