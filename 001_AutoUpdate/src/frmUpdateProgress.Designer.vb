<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblUpgradeStatus As System.Windows.Forms.Label
    Friend WithEvents pgbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdateProgress))
        Me.lblUpgradeStatus = New System.Windows.Forms.Label
        Me.pgbProgress = New System.Windows.Forms.ProgressBar
        Me.lblCurrentOperation = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblUpgradeStatus
        '
        Me.lblUpgradeStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpgradeStatus.Location = New System.Drawing.Point(2, 6)
        Me.lblUpgradeStatus.Name = "lblUpgradeStatus"
        Me.lblUpgradeStatus.Size = New System.Drawing.Size(368, 16)
        Me.lblUpgradeStatus.TabIndex = 0
        Me.lblUpgradeStatus.Text = "Upgrading wMug.NET ..."
        Me.lblUpgradeStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pgbProgress
        '
        Me.pgbProgress.ForeColor = System.Drawing.Color.DarkOrange
        Me.pgbProgress.Location = New System.Drawing.Point(23, 44)
        Me.pgbProgress.Name = "pgbProgress"
        Me.pgbProgress.Size = New System.Drawing.Size(308, 19)
        Me.pgbProgress.Step = 1
        Me.pgbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbProgress.TabIndex = 1
        '
        'lblCurrentOperation
        '
        Me.lblCurrentOperation.Location = New System.Drawing.Point(2, 28)
        Me.lblCurrentOperation.Name = "lblCurrentOperation"
        Me.lblCurrentOperation.Size = New System.Drawing.Size(368, 13)
        Me.lblCurrentOperation.TabIndex = 2
        Me.lblCurrentOperation.Text = "Starting Upgrade Process..."
        Me.lblCurrentOperation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(127, 69)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(103, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmUpdateProgress
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(371, 98)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblCurrentOperation)
        Me.Controls.Add(Me.pgbProgress)
        Me.Controls.Add(Me.lblUpgradeStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmUpdateProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Updating FenmeVan Media Manager..."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCurrentOperation As System.Windows.Forms.Label
End Class
