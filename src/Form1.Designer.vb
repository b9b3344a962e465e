Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pgProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents lblHeading As System.Windows.Forms.Label
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents txtCount As System.Windows.Forms.TextBox
    Friend WithEvents lblBytes As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.pgProgress = New System.Windows.Forms.ProgressBar
        Me.lblProgress = New System.Windows.Forms.Label
        Me.lblHeading = New System.Windows.Forms.Label
        Me.txtMin = New System.Windows.Forms.TextBox
        Me.txtMax = New System.Windows.Forms.TextBox
        Me.txtCount = New System.Windows.Forms.TextBox
        Me.lblBytes = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pgProgress
        '
        Me.pgProgress.Location = New System.Drawing.Point(16, 43)
        Me.pgProgress.Name = "pgProgress"
        Me.pgProgress.Size = New System.Drawing.Size(272, 23)
        Me.pgProgress.TabIndex = 0
        Me.pgProgress.Value = 75
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(16, 89)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(272, 23)
        Me.lblProgress.TabIndex = 2
        Me.lblProgress.Text = "lblProgress"
        '
        'lblHeading
        '
        Me.lblHeading.Location = New System.Drawing.Point(16, 14)
        Me.lblHeading.Name = "lblHeading"
        Me.lblHeading.Size = New System.Drawing.Size(272, 23)
        Me.lblHeading.TabIndex = 4
        Me.lblHeading.Text = "Please wait while updates are installed."
        '
        'txtMin
        '
        Me.txtMin.Location = New System.Drawing.Point(4, 197)
        Me.txtMin.Name = "txtMin"
        Me.txtMin.Size = New System.Drawing.Size(108, 21)
        Me.txtMin.TabIndex = 5
        Me.txtMin.Text = ""
        Me.txtMin.Visible = False
        '
        'txtMax
        '
        Me.txtMax.Location = New System.Drawing.Point(116, 197)
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(107, 21)
        Me.txtMax.TabIndex = 6
        Me.txtMax.Text = ""
        Me.txtMax.Visible = False
        '
        'txtCount
        '
        Me.txtCount.Location = New System.Drawing.Point(228, 197)
        Me.txtCount.Name = "txtCount"
        Me.txtCount.Size = New System.Drawing.Size(70, 21)
        Me.txtCount.TabIndex = 7
        Me.txtCount.Text = ""
        Me.txtCount.Visible = False
        '
        'lblBytes
        '
        Me.lblBytes.Location = New System.Drawing.Point(17, 67)
        Me.lblBytes.Name = "lblBytes"
        Me.lblBytes.Size = New System.Drawing.Size(266, 23)
        Me.lblBytes.TabIndex = 8
        Me.lblBytes.Text = "lblBytes"
        Me.lblBytes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(304, 125)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.lblBytes)
        Me.Controls.Add(Me.txtCount)
        Me.Controls.Add(Me.txtMax)
        Me.Controls.Add(Me.txtMin)
        Me.Controls.Add(Me.lblHeading)
        Me.Controls.Add(Me.pgProgress)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "VELMENO Update"
        Me.ResumeLayout(False)

    End Sub

End Class
