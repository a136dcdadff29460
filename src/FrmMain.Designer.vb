<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TssLblProductionLine = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblStaion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TsLblCheckSum = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblInvalidCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblValidCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblPassCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblFailCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TssLblYield = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.TsChangeStation = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.LblResult = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CboProductionLines = New System.Windows.Forms.ComboBox()
        Me.BtnCommit = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.PicProduct = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RtxBarcodeSn = New System.Windows.Forms.RichTextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RtxRecord = New System.Windows.Forms.RichTextBox()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PicProduct, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TssLblProductionLine, Me.TssLblStaion, Me.TsLblCheckSum, Me.TssLblInvalidCount, Me.TssLblValidCount, Me.TssLblPassCount, Me.TssLblFailCount, Me.TssLblYield})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 582)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(790, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TssLblProductionLine
        '
        Me.TssLblProductionLine.ForeColor = System.Drawing.Color.Black
        Me.TssLblProductionLine.Name = "TssLblProductionLine"
        Me.TssLblProductionLine.Size = New System.Drawing.Size(44, 17)
        Me.TssLblProductionLine.Text = "A-Line"
        '
        'TssLblStaion
        '
        Me.TssLblStaion.ForeColor = System.Drawing.Color.Black
        Me.TssLblStaion.Name = "TssLblStaion"
        Me.TssLblStaion.Size = New System.Drawing.Size(68, 17)
        Me.TssLblStaion.Text = "BLV-12 A1"
        '
        'TsLblCheckSum
        '
        Me.TsLblCheckSum.Name = "TsLblCheckSum"
        Me.TsLblCheckSum.Size = New System.Drawing.Size(64, 17)
        Me.TsLblCheckSum.Text = "Sum:0000"
        '
        'TssLblInvalidCount
        '
        Me.TssLblInvalidCount.Name = "TssLblInvalidCount"
        Me.TssLblInvalidCount.Size = New System.Drawing.Size(77, 17)
        Me.TssLblInvalidCount.Text = "Invalid:0000"
        '
        'TssLblValidCount
        '
        Me.TssLblValidCount.Name = "TssLblValidCount"
        Me.TssLblValidCount.Size = New System.Drawing.Size(68, 17)
        Me.TssLblValidCount.Text = "Valid:0000"
        '
        'TssLblPassCount
        '
        Me.TssLblPassCount.Name = "TssLblPassCount"
        Me.TssLblPassCount.Size = New System.Drawing.Size(65, 17)
        Me.TssLblPassCount.Text = "Pass:0000"
        '
        'TssLblFailCount
        '
        Me.TssLblFailCount.Name = "TssLblFailCount"
        Me.TssLblFailCount.Size = New System.Drawing.Size(58, 17)
        Me.TssLblFailCount.Text = "Fail:0000"
        '
        'TssLblYield
        '
        Me.TssLblYield.Name = "TssLblYield"
        Me.TssLblYield.Size = New System.Drawing.Size(81, 17)
        Me.TssLblYield.Text = "Yield:00.00%"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsChangeStation})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(790, 40)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'TsChangeStation
        '
        Me.TsChangeStation.Image = CType(resources.GetObject("TsChangeStation.Image"), System.Drawing.Image)
        Me.TsChangeStation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TsChangeStation.Name = "TsChangeStation"
        Me.TsChangeStation.Size = New System.Drawing.Size(60, 37)
        Me.TsChangeStation.Text = "切换站位"
        Me.TsChangeStation.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TsChangeStation.ToolTipText = "切换站位"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 40)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.LblResult)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.BtnCommit)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Size = New System.Drawing.Size(790, 542)
        Me.SplitContainer1.SplitterDistance = 429
        Me.SplitContainer1.TabIndex = 0
        Me.SplitContainer1.TabStop = False
        '
        'LblResult
        '
        Me.LblResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblResult.Font = New System.Drawing.Font("宋体", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblResult.Location = New System.Drawing.Point(13, 499)
        Me.LblResult.Name = "LblResult"
        Me.LblResult.Size = New System.Drawing.Size(249, 40)
        Me.LblResult.TabIndex = 4
        Me.LblResult.Text = "待开始测试"
        Me.LblResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.CboProductionLines)
        Me.GroupBox4.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(12, 9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(409, 50)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "产线"
        '
        'CboProductionLines
        '
        Me.CboProductionLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboProductionLines.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboProductionLines.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CboProductionLines.ForeColor = System.Drawing.Color.Gray
        Me.CboProductionLines.FormattingEnabled = True
        Me.CboProductionLines.Items.AddRange(New Object() {"Q1", "Q2", "Q3", "Q4"})
        Me.CboProductionLines.Location = New System.Drawing.Point(3, 22)
        Me.CboProductionLines.Name = "CboProductionLines"
        Me.CboProductionLines.Size = New System.Drawing.Size(403, 24)
        Me.CboProductionLines.TabIndex = 0
        Me.CboProductionLines.TabStop = False
        '
        'BtnCommit
        '
        Me.BtnCommit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCommit.Font = New System.Drawing.Font("宋体", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.BtnCommit.Location = New System.Drawing.Point(316, 499)
        Me.BtnCommit.Name = "BtnCommit"
        Me.BtnCommit.Size = New System.Drawing.Size(105, 40)
        Me.BtnCommit.TabIndex = 2
        Me.BtnCommit.Text = "提交"
        Me.BtnCommit.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.PicProduct)
        Me.GroupBox2.Font = New System.Drawing.Font("微软雅黑", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 154)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(409, 339)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "目检结果"
        '
        'PicProduct
        '
        Me.PicProduct.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PicProduct.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PicProduct.Location = New System.Drawing.Point(3, 28)
        Me.PicProduct.Name = "PicProduct"
        Me.PicProduct.Size = New System.Drawing.Size(403, 305)
        Me.PicProduct.TabIndex = 3
        Me.PicProduct.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.RtxBarcodeSn)
        Me.GroupBox1.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 65)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(409, 86)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "产品序号"
        '
        'RtxBarcodeSn
        '
        Me.RtxBarcodeSn.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtxBarcodeSn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtxBarcodeSn.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.RtxBarcodeSn.ForeColor = System.Drawing.Color.Gray
        Me.RtxBarcodeSn.Location = New System.Drawing.Point(3, 22)
        Me.RtxBarcodeSn.Name = "RtxBarcodeSn"
        Me.RtxBarcodeSn.Size = New System.Drawing.Size(403, 61)
        Me.RtxBarcodeSn.TabIndex = 0
        Me.RtxBarcodeSn.Text = "123456ABCDEFabcdef"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RtxRecord)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(357, 542)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "校验日志"
        '
        'RtxRecord
        '
        Me.RtxRecord.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtxRecord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtxRecord.Font = New System.Drawing.Font("微软雅黑", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RtxRecord.Location = New System.Drawing.Point(3, 22)
        Me.RtxRecord.Name = "RtxRecord"
        Me.RtxRecord.ReadOnly = True
        Me.RtxRecord.Size = New System.Drawing.Size(351, 517)
        Me.RtxRecord.TabIndex = 0
        Me.RtxRecord.TabStop = False
        Me.RtxRecord.Text = ""
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 604)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.ForeColor = System.Drawing.Color.Gray
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.Text = "Form1"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PicProduct, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents TsChangeStation As ToolStripButton
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RtxBarcodeSn As RichTextBox
    Friend WithEvents RtxRecord As RichTextBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents TsLblCheckSum As ToolStripStatusLabel
    Friend WithEvents TssLblPassCount As ToolStripStatusLabel
    Friend WithEvents TssLblFailCount As ToolStripStatusLabel
    Friend WithEvents BtnCommit As Button
    Friend WithEvents TssLblStaion As ToolStripStatusLabel
    Friend WithEvents TssLblYield As ToolStripStatusLabel
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents CboProductionLines As ComboBox
    Friend WithEvents TssLblProductionLine As ToolStripStatusLabel
    Friend WithEvents TssLblInvalidCount As ToolStripStatusLabel
    Friend WithEvents TssLblValidCount As ToolStripStatusLabel
    Friend WithEvents PicProduct As PictureBox
    Friend WithEvents LblResult As Label
End Class
