<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSearch))
        Me.BtSearch = New System.Windows.Forms.Button()
        Me.TbSearch = New VelviLin.CustControl.CustomTextBox()
        Me.PanSearch = New System.Windows.Forms.Panel()
        Me.PanSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtSearch
        '
        resources.ApplyResources(Me.BtSearch, "BtSearch")
        Me.BtSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.BtSearch.ForeColor = System.Drawing.Color.White
        Me.BtSearch.Name = "BtSearch"
        Me.BtSearch.UseVisualStyleBackColor = True
        '
        'TbSearch
        '
        resources.ApplyResources(Me.TbSearch, "TbSearch")
        Me.TbSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.TbSearch.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.TbSearch.BorderSize = 1
        Me.TbSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TbSearch.ForeColor = System.Drawing.Color.White
        Me.TbSearch.Name = "TbSearch"
        '
        'PanSearch
        '
        Me.PanSearch.Controls.Add(Me.TbSearch)
        Me.PanSearch.Controls.Add(Me.BtSearch)
        resources.ApplyResources(Me.PanSearch, "PanSearch")
        Me.PanSearch.ForeColor = System.Drawing.Color.White
        Me.PanSearch.Name = "PanSearch"
        '
        'FormSearch
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(53, Byte), Integer))
        Me.Controls.Add(Me.PanSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSearch"
        Me.TopMost = True
        Me.PanSearch.ResumeLayout(False)
        Me.PanSearch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TbSearch As CustControl.CustomTextBox
    Friend WithEvents BtSearch As Button
    Friend WithEvents PanSearch As Panel
End Class
