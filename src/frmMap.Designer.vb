<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMap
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

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents btnSize1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSize2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSize3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSize4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFull As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnNN As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBilin As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBicub As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMap))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnFull = New System.Windows.Forms.ToolStripButton()
        Me.btnSize1 = New System.Windows.Forms.ToolStripButton()
        Me.btnSize2 = New System.Windows.Forms.ToolStripButton()
        Me.btnSize3 = New System.Windows.Forms.ToolStripButton()
        Me.btnSize4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnNN = New System.Windows.Forms.ToolStripButton()
        Me.btnBilin = New System.Windows.Forms.ToolStripButton()
        Me.btnBicub = New System.Windows.Forms.ToolStripButton()
        Me.ScrollPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRefresh, Me.ToolStripSeparator2, Me.btnFull, Me.btnSize1, Me.btnSize2, Me.btnSize3, Me.btnSize4, Me.ToolStripSeparator1, Me.btnNN, Me.btnBilin, Me.btnBicub})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(391, 23)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(23, 20)
        Me.btnRefresh.Text = "ToolStripButton1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'btnFull
        '
        Me.btnFull.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnFull.Image = CType(resources.GetObject("btnFull.Image"), System.Drawing.Image)
        Me.btnFull.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFull.Name = "btnFull"
        Me.btnFull.Size = New System.Drawing.Size(27, 17)
        Me.btnFull.Text = "Full"
        '
        'btnSize1
        '
        Me.btnSize1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSize1.Image = CType(resources.GetObject("btnSize1.Image"), System.Drawing.Image)
        Me.btnSize1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSize1.Name = "btnSize1"
        Me.btnSize1.Size = New System.Drawing.Size(27, 17)
        Me.btnSize1.Text = "1/2"
        '
        'btnSize2
        '
        Me.btnSize2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSize2.Image = CType(resources.GetObject("btnSize2.Image"), System.Drawing.Image)
        Me.btnSize2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSize2.Name = "btnSize2"
        Me.btnSize2.Size = New System.Drawing.Size(27, 17)
        Me.btnSize2.Text = "1/4"
        '
        'btnSize3
        '
        Me.btnSize3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSize3.Image = CType(resources.GetObject("btnSize3.Image"), System.Drawing.Image)
        Me.btnSize3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSize3.Name = "btnSize3"
        Me.btnSize3.Size = New System.Drawing.Size(27, 17)
        Me.btnSize3.Text = "1/8"
        '
        'btnSize4
        '
        Me.btnSize4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSize4.Image = CType(resources.GetObject("btnSize4.Image"), System.Drawing.Image)
        Me.btnSize4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSize4.Name = "btnSize4"
        Me.btnSize4.Size = New System.Drawing.Size(33, 17)
        Me.btnSize4.Text = "1/16"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'btnNN
        '
        Me.btnNN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNN.Image = CType(resources.GetObject("btnNN.Image"), System.Drawing.Image)
        Me.btnNN.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNN.Name = "btnNN"
        Me.btnNN.Size = New System.Drawing.Size(32, 17)
        Me.btnNN.Text = "Ugly"
        '
        'btnBilin
        '
        Me.btnBilin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBilin.Image = CType(resources.GetObject("btnBilin.Image"), System.Drawing.Image)
        Me.btnBilin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBilin.Name = "btnBilin"
        Me.btnBilin.Size = New System.Drawing.Size(47, 17)
        Me.btnBilin.Text = "Smooth"
        '
        'btnBicub
        '
        Me.btnBicub.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBicub.Image = CType(resources.GetObject("btnBicub.Image"), System.Drawing.Image)
        Me.btnBicub.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBicub.Name = "btnBicub"
        Me.btnBicub.Size = New System.Drawing.Size(77, 17)
        Me.btnBicub.Text = "Smoooooooth"
        '
        'ScrollPanel
        '
        Me.ScrollPanel.AutoScroll = True
        Me.ScrollPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScrollPanel.Location = New System.Drawing.Point(0, 23)
        Me.ScrollPanel.Name = "ScrollPanel"
        Me.ScrollPanel.Size = New System.Drawing.Size(391, 243)
        Me.ScrollPanel.TabIndex = 1
        '
        'frmMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 266)
        Me.Controls.Add(Me.ScrollPanel)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmMap"
        Me.Text = "Map"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
