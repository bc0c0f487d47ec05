<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormBatch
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
        Me.components = New System.ComponentModel.Container()
        Me.SplitContBatch = New System.Windows.Forms.SplitContainer()
        Me.PbImportBatch = New System.Windows.Forms.PictureBox()
        Me.PbSaveBatch = New System.Windows.Forms.PictureBox()
        Me.DgvBatch = New System.Windows.Forms.DataGridView()
        Me.DgvBatchKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvBatchValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StStripBatch = New System.Windows.Forms.StatusStrip()
        Me.StatusBatch = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTipBatch = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SplitContBatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContBatch.Panel1.SuspendLayout()
        Me.SplitContBatch.Panel2.SuspendLayout()
        Me.SplitContBatch.SuspendLayout()
        CType(Me.PbImportBatch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbSaveBatch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvBatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StStripBatch.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContBatch
        '
        Me.SplitContBatch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContBatch.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContBatch.IsSplitterFixed = True
        Me.SplitContBatch.Location = New System.Drawing.Point(0, 0)
        Me.SplitContBatch.Name = "SplitContBatch"
        '
        'SplitContBatch.Panel1
        '
        Me.SplitContBatch.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.SplitContBatch.Panel1.Controls.Add(Me.PbSaveBatch)
        Me.SplitContBatch.Panel1.Controls.Add(Me.PbImportBatch)
        '
        'SplitContBatch.Panel2
        '
        Me.SplitContBatch.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(53, Byte), Integer))
        Me.SplitContBatch.Panel2.Controls.Add(Me.DgvBatch)
        Me.SplitContBatch.Panel2.Padding = New System.Windows.Forms.Padding(6)
        Me.SplitContBatch.Size = New System.Drawing.Size(584, 339)
        Me.SplitContBatch.SplitterDistance = 48
        Me.SplitContBatch.TabIndex = 0
        '
        'PbImportBatch
        '
        Me.PbImportBatch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PbImportBatch.Location = New System.Drawing.Point(6, 8)
        Me.PbImportBatch.Name = "PbImportBatch"
        Me.PbImportBatch.Size = New System.Drawing.Size(36, 36)
        Me.PbImportBatch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PbImportBatch.TabIndex = 0
        Me.PbImportBatch.TabStop = False
        '
        'PbSaveBatch
        '
        Me.PbSaveBatch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PbSaveBatch.Location = New System.Drawing.Point(6, 56)
        Me.PbSaveBatch.Name = "PbSaveBatch"
        Me.PbSaveBatch.Size = New System.Drawing.Size(36, 36)
        Me.PbSaveBatch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PbSaveBatch.TabIndex = 1
        Me.PbSaveBatch.TabStop = False
        '
        'DgvBatch
        '
        Me.DgvBatch.AllowUserToAddRows = False
        Me.DgvBatch.AllowUserToDeleteRows = False
        Me.DgvBatch.AllowUserToResizeRows = False
        Me.DgvBatch.ColumnHeadersVisible = False
        Me.DgvBatch.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvBatchKey, Me.DgvBatchValue})
        Me.DgvBatch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvBatch.Location = New System.Drawing.Point(6, 6)
        Me.DgvBatch.MultiSelect = False
        Me.DgvBatch.Name = "DgvBatch"
        Me.DgvBatch.RowHeadersVisible = False
        Me.DgvBatch.RowTemplate.Height = 25
        Me.DgvBatch.Size = New System.Drawing.Size(520, 327)
        Me.DgvBatch.TabIndex = 0
        '
        'DgvBatchKey
        '
        Me.DgvBatchKey.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DgvBatchKey.Name = "DgvBatchKey"
        Me.DgvBatchKey.ReadOnly = True
        Me.DgvBatchKey.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DgvBatchValue
        '
        Me.DgvBatchValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DgvBatchValue.Name = "DgvBatchValue"
        Me.DgvBatchValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'StStripBatch
        '
        Me.StStripBatch.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.StStripBatch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusBatch})
        Me.StStripBatch.Location = New System.Drawing.Point(0, 339)
        Me.StStripBatch.Name = "StStripBatch"
        Me.StStripBatch.Size = New System.Drawing.Size(584, 22)
        Me.StStripBatch.TabIndex = 1
        '
        'StatusBatch
        '
        Me.StatusBatch.ForeColor = System.Drawing.Color.White
        Me.StatusBatch.Name = "StatusBatch"
        Me.StatusBatch.Size = New System.Drawing.Size(569, 17)
        Me.StatusBatch.Spring = True
        Me.StatusBatch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormBatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.SplitContBatch)
        Me.Controls.Add(Me.StStripBatch)
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "FormBatch"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.SplitContBatch.Panel1.ResumeLayout(False)
        Me.SplitContBatch.Panel2.ResumeLayout(False)
        CType(Me.SplitContBatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContBatch.ResumeLayout(False)
        CType(Me.PbImportBatch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbSaveBatch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvBatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StStripBatch.ResumeLayout(False)
        Me.StStripBatch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SplitContBatch As SplitContainer
    Friend WithEvents PbImportBatch As PictureBox
    Friend WithEvents PbSaveBatch As PictureBox
    Friend WithEvents DgvBatch As DataGridView
    Friend WithEvents DgvBatchKey As DataGridViewTextBoxColumn
    Friend WithEvents DgvBatchValue As DataGridViewTextBoxColumn
    Friend WithEvents StStripBatch As StatusStrip
    Friend WithEvents StatusBatch As ToolStripStatusLabel
    Friend WithEvents ToolTipBatch As ToolTip
End Class
