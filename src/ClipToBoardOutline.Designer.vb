<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClipToBoardOutline
    Inherits CAMMaster_Sample_Scripts.ScriptPanel

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboSelectBoardOutlineLayer = New System.Windows.Forms.ComboBox()
        Me.btnClipToBoardOutline = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.pnlLayersToClip = New System.Windows.Forms.Panel()
        Me.optAllOff = New System.Windows.Forms.RadioButton()
        Me.optAllOn = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtClipMargin = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Select Board Outline Layer"
        '
        'cboSelectBoardOutlineLayer
        '
        Me.cboSelectBoardOutlineLayer.FormattingEnabled = True
        Me.cboSelectBoardOutlineLayer.Location = New System.Drawing.Point(17, 21)
        Me.cboSelectBoardOutlineLayer.Name = "cboSelectBoardOutlineLayer"
        Me.cboSelectBoardOutlineLayer.Size = New System.Drawing.Size(239, 21)
        Me.cboSelectBoardOutlineLayer.TabIndex = 2
        '
        'btnClipToBoardOutline
        '
        Me.btnClipToBoardOutline.Location = New System.Drawing.Point(79, 16)
        Me.btnClipToBoardOutline.Name = "btnClipToBoardOutline"
        Me.btnClipToBoardOutline.Size = New System.Drawing.Size(129, 23)
        Me.btnClipToBoardOutline.TabIndex = 1
        Me.btnClipToBoardOutline.Text = "Clip To Board Outline"
        Me.btnClipToBoardOutline.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnRefresh)
        Me.GroupBox1.Controls.Add(Me.btnClipToBoardOutline)
        Me.GroupBox1.Controls.Add(Me.pnlLayersToClip)
        Me.GroupBox1.Controls.Add(Me.optAllOff)
        Me.GroupBox1.Controls.Add(Me.optAllOn)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 48)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(343, 363)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Check the Layers to Clip"
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(14, 16)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(57, 23)
        Me.btnRefresh.TabIndex = 0
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'pnlLayersToClip
        '
        Me.pnlLayersToClip.AutoScroll = True
        Me.pnlLayersToClip.Location = New System.Drawing.Point(14, 42)
        Me.pnlLayersToClip.Name = "pnlLayersToClip"
        Me.pnlLayersToClip.Size = New System.Drawing.Size(313, 293)
        Me.pnlLayersToClip.TabIndex = 2
        '
        'optAllOff
        '
        Me.optAllOff.AutoSize = True
        Me.optAllOff.Location = New System.Drawing.Point(274, 19)
        Me.optAllOff.Name = "optAllOff"
        Me.optAllOff.Size = New System.Drawing.Size(53, 17)
        Me.optAllOff.TabIndex = 3
        Me.optAllOff.TabStop = True
        Me.optAllOff.Text = "All Off"
        Me.optAllOff.UseVisualStyleBackColor = True
        '
        'optAllOn
        '
        Me.optAllOn.AutoSize = True
        Me.optAllOn.Location = New System.Drawing.Point(214, 19)
        Me.optAllOn.Name = "optAllOn"
        Me.optAllOn.Size = New System.Drawing.Size(53, 17)
        Me.optAllOn.TabIndex = 2
        Me.optAllOn.TabStop = True
        Me.optAllOn.Text = "All On"
        Me.optAllOn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(261, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Clip Margin"
        '
        'txtClipMargin
        '
        Me.txtClipMargin.Location = New System.Drawing.Point(264, 22)
        Me.txtClipMargin.Name = "txtClipMargin"
        Me.txtClipMargin.Size = New System.Drawing.Size(66, 20)
        Me.txtClipMargin.TabIndex = 4
        Me.txtClipMargin.Text = "0.012"
        Me.txtClipMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ClipToBoardOutline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.txtClipMargin)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cboSelectBoardOutlineLayer)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ClipToBoardOutline"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboSelectBoardOutlineLayer As System.Windows.Forms.ComboBox
    Friend WithEvents btnClipToBoardOutline As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlLayersToClip As System.Windows.Forms.Panel
    Friend WithEvents optAllOff As System.Windows.Forms.RadioButton
    Friend WithEvents optAllOn As System.Windows.Forms.RadioButton
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClipMargin As System.Windows.Forms.TextBox

End Class
