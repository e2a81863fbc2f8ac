<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditCave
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
        Me.cboCaves = New System.Windows.Forms.ComboBox
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.SuspendLayout()
        '
        'cboCaves
        '
        Me.cboCaves.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboCaves.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCaves.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboCaves.FormattingEnabled = True
        Me.cboCaves.Items.AddRange(New Object() {"Cave 0", "Cave 1", "Cave 2", "Cave 3", "Cave 4", "Cave 5", "Cave 6", "Cave 7", "Cave 8", "Cave 9", "Cave 10", "Cave 11", "Cave 12", "Cave 13", "Cave 14", "Cave 15", "Cave 16", "Cave 17", "Cave 18", "Cave 19"})
        Me.cboCaves.Location = New System.Drawing.Point(0, 0)
        Me.cboCaves.Name = "cboCaves"
        Me.cboCaves.Size = New System.Drawing.Size(292, 21)
        Me.cboCaves.TabIndex = 0
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.Location = New System.Drawing.Point(0, 21)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(292, 245)
        Me.PropertyGrid1.TabIndex = 1
        Me.PropertyGrid1.ToolbarVisible = False
        '
        'frmEditCave
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.cboCaves)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditCave"
        Me.ShowIcon = False
        Me.Text = "Cave Editor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboCaves As System.Windows.Forms.ComboBox
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
End Class
