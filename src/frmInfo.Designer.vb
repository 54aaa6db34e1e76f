<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmInfo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInfo))
        Me.MainSplit = New System.Windows.Forms.SplitContainer()
        Me.DgvCheckList = New System.Windows.Forms.DataGridView()
        Me.部位 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubSplit = New System.Windows.Forms.SplitContainer()
        Me.Sub2Split = New System.Windows.Forms.SplitContainer()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnPhoto = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.MainSplit.SuspendLayout()
        CType(Me.DgvCheckList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SubSplit.Panel1.SuspendLayout()
        Me.SubSplit.Panel2.SuspendLayout()
        Me.SubSplit.SuspendLayout()
        CType(Me.Sub2Split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sub2Split.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplit
        '
        Me.MainSplit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainSplit.Location = New System.Drawing.Point(12, 12)
        Me.MainSplit.Name = "MainSplit"
        '
        'MainSplit.Panel1
        '
        Me.MainSplit.Panel1.Controls.Add(Me.DgvCheckList)
        '
        'MainSplit.Panel2
        '
        Me.MainSplit.Panel2.AutoScroll = True
        Me.MainSplit.Panel2.AutoScrollMinSize = New System.Drawing.Size(100, 100)
        Me.MainSplit.Panel2.BackColor = System.Drawing.Color.White
        Me.MainSplit.Panel2.Controls.Add(Me.SubSplit)
        Me.MainSplit.Size = New System.Drawing.Size(960, 637)
        Me.MainSplit.SplitterDistance = 200
        Me.MainSplit.TabIndex = 6
        '
        'DgvCheckList
        '
        Me.DgvCheckList.AllowUserToAddRows = False
        Me.DgvCheckList.AllowUserToDeleteRows = False
        Me.DgvCheckList.AllowUserToResizeColumns = False
        Me.DgvCheckList.AllowUserToResizeRows = False
        Me.DgvCheckList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvCheckList.BackgroundColor = System.Drawing.Color.White
        Me.DgvCheckList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvCheckList.ColumnHeadersVisible = False
        Me.DgvCheckList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.部位})
        Me.DgvCheckList.Location = New System.Drawing.Point(0, 0)
        Me.DgvCheckList.MultiSelect = False
        Me.DgvCheckList.Name = "DgvCheckList"
        Me.DgvCheckList.RowHeadersVisible = False
        Me.DgvCheckList.RowTemplate.Height = 50
        Me.DgvCheckList.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvCheckList.Size = New System.Drawing.Size(202, 639)
        Me.DgvCheckList.TabIndex = 6
        '
        '部位
        '
        Me.部位.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.部位.DefaultCellStyle = DataGridViewCellStyle12
        Me.部位.HeaderText = "部位"
        Me.部位.Name = "部位"
        Me.部位.ReadOnly = True
        '
        'SubSplit
        '
        Me.SubSplit.BackColor = System.Drawing.SystemColors.Control
        Me.SubSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SubSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SubSplit.IsSplitterFixed = True
        Me.SubSplit.Location = New System.Drawing.Point(0, 0)
        Me.SubSplit.Name = "SubSplit"
        Me.SubSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SubSplit.Panel1
        '
        Me.SubSplit.Panel1.Controls.Add(Me.Sub2Split)
        '
        'SubSplit.Panel2
        '
        Me.SubSplit.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SubSplit.Panel2.Controls.Add(Me.btnPrint)
        Me.SubSplit.Panel2.Controls.Add(Me.btnPhoto)
        Me.SubSplit.Panel2.Controls.Add(Me.btnSave)
        Me.SubSplit.Panel2.Controls.Add(Me.btnClose)
        Me.SubSplit.Size = New System.Drawing.Size(756, 637)
        Me.SubSplit.SplitterDistance = 591
        Me.SubSplit.TabIndex = 0
        '
        'Sub2Split
        '
        Me.Sub2Split.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Sub2Split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sub2Split.Location = New System.Drawing.Point(0, 0)
        Me.Sub2Split.Name = "Sub2Split"
        '
        'Sub2Split.Panel1
        '
        Me.Sub2Split.Panel1.BackColor = System.Drawing.Color.White
        Me.Sub2Split.Panel1MinSize = 0
        Me.Sub2Split.Panel2MinSize = 0
        Me.Sub2Split.Size = New System.Drawing.Size(756, 591)
        Me.Sub2Split.SplitterDistance = 443
        Me.Sub2Split.SplitterWidth = 6
        Me.Sub2Split.TabIndex = 0
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.Location = New System.Drawing.Point(328, 4)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(99, 32)
        Me.btnPrint.TabIndex = 4
        Me.btnPrint.Text = "印刷"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnPhoto
        '
        Me.btnPhoto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPhoto.Location = New System.Drawing.Point(8, 4)
        Me.btnPhoto.Name = "btnPhoto"
        Me.btnPhoto.Size = New System.Drawing.Size(107, 32)
        Me.btnPhoto.TabIndex = 3
        Me.btnPhoto.Text = "写真：表示"
        Me.btnPhoto.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(536, 4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(99, 32)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "保存"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(648, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(99, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 661)
        Me.Controls.Add(Me.MainSplit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInfo"
        Me.Text = "既存住宅状況調査 for 国土交通省版"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainSplit.Panel1.ResumeLayout(False)
        Me.MainSplit.Panel2.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        CType(Me.DgvCheckList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SubSplit.Panel1.ResumeLayout(False)
        Me.SubSplit.Panel2.ResumeLayout(False)
        CType(Me.SubSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SubSplit.ResumeLayout(False)
        CType(Me.Sub2Split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sub2Split.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents DgvCheckList As System.Windows.Forms.DataGridView
    Friend WithEvents 部位 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SubSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnPhoto As System.Windows.Forms.Button
    Friend WithEvents Sub2Split As System.Windows.Forms.SplitContainer
    Friend WithEvents btnPrint As System.Windows.Forms.Button
End Class
