<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetNumber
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetNumber))
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.BtOk = New System.Windows.Forms.Button()
        Me.BtCancel = New System.Windows.Forms.Button()
        Me.TlpSetNumber = New System.Windows.Forms.TableLayoutPanel()
        Me.PbMsg = New System.Windows.Forms.PictureBox()
        Me.TbMeasNumber = New VelviLin.CustControl.CustomTextBox()
        Me.TlpSetNumber.SuspendLayout()
        CType(Me.PbMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblMsg
        '
        resources.ApplyResources(Me.LblMsg, "LblMsg")
        Me.TlpSetNumber.SetColumnSpan(Me.LblMsg, 5)
        Me.LblMsg.ForeColor = System.Drawing.Color.White
        Me.LblMsg.Name = "LblMsg"
        '
        'BtOk
        '
        resources.ApplyResources(Me.BtOk, "BtOk")
        Me.TlpSetNumber.SetColumnSpan(Me.BtOk, 2)
        Me.BtOk.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtOk.ForeColor = System.Drawing.Color.White
        Me.BtOk.Name = "BtOk"
        Me.BtOk.UseVisualStyleBackColor = True
        '
        'BtCancel
        '
        resources.ApplyResources(Me.BtCancel, "BtCancel")
        Me.TlpSetNumber.SetColumnSpan(Me.BtCancel, 2)
        Me.BtCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtCancel.ForeColor = System.Drawing.Color.White
        Me.BtCancel.Name = "BtCancel"
        Me.BtCancel.UseVisualStyleBackColor = True
        '
        'TlpSetNumber
        '
        resources.ApplyResources(Me.TlpSetNumber, "TlpSetNumber")
        Me.TlpSetNumber.Controls.Add(Me.LblMsg, 1, 0)
        Me.TlpSetNumber.Controls.Add(Me.PbMsg, 0, 0)
        Me.TlpSetNumber.Controls.Add(Me.BtOk, 4, 1)
        Me.TlpSetNumber.Controls.Add(Me.TbMeasNumber, 1, 1)
        Me.TlpSetNumber.Controls.Add(Me.BtCancel, 4, 2)
        Me.TlpSetNumber.Name = "TlpSetNumber"
        '
        'PbMsg
        '
        resources.ApplyResources(Me.PbMsg, "PbMsg")
        Me.PbMsg.Image = My.Resources.Resources.ExclamationLight
        Me.PbMsg.Name = "PbMsg"
        Me.PbMsg.TabStop = False
        '
        'TbMeasNumber
        '
        resources.ApplyResources(Me.TbMeasNumber, "TbMeasNumber")
        Me.TbMeasNumber.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbMeasNumber.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbMeasNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TlpSetNumber.SetColumnSpan(Me.TbMeasNumber, 2)
        Me.TbMeasNumber.Name = "TbMeasNumber"
        '
        'FormSetNumber
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(53, Byte), Integer))
        Me.ControlBox = False
        Me.Controls.Add(Me.TlpSetNumber)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetNumber"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.TlpSetNumber.ResumeLayout(False)
        Me.TlpSetNumber.PerformLayout()
        CType(Me.PbMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
