<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdates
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdates))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lvwUpdates = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.lblUpdateAvailable = New System.Windows.Forms.Label
        Me.btnUpgrade = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.chkBackupfiles = New System.Windows.Forms.CheckBox
        Me.lblMoreInfo = New System.Windows.Forms.LinkLabel
        Me.txtErrors = New System.Windows.Forms.TextBox
        Me.chkSuppression = New System.Windows.Forms.CheckBox
        Me.BetaLink = New System.Windows.Forms.LinkLabel
        Me.lblInstructions = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(7, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 69)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(77, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(438, 28)
        Me.lblHeader.TabIndex = 1
        Me.lblHeader.Text = "FenmeVan Media Manager " & Global.Microsoft.VisualBasic.ChrW(13)
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(74, 36)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(439, 20)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.Text = "New updates for FenmeVan Media Manager are available!"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvwUpdates
        '
        Me.lvwUpdates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwUpdates.CheckBoxes = True
        Me.lvwUpdates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvwUpdates.FullRowSelect = True
        Me.lvwUpdates.LabelWrap = False
        Me.lvwUpdates.Location = New System.Drawing.Point(6, 81)
        Me.lvwUpdates.MultiSelect = False
        Me.lvwUpdates.Name = "lvwUpdates"
        Me.lvwUpdates.Size = New System.Drawing.Size(509, 120)
        Me.lvwUpdates.TabIndex = 3
        Me.lvwUpdates.UseCompatibleStateImageBehavior = False
        Me.lvwUpdates.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Update Name"
        Me.ColumnHeader1.Width = 220
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Release Date"
        Me.ColumnHeader2.Width = 115
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Current Version"
        Me.ColumnHeader3.Width = 87
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "New Version"
        Me.ColumnHeader4.Width = 78
        '
        'lblUpdateAvailable
        '
        Me.lblUpdateAvailable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateAvailable.Location = New System.Drawing.Point(9, 204)
        Me.lblUpdateAvailable.Name = "lblUpdateAvailable"
        Me.lblUpdateAvailable.Size = New System.Drawing.Size(207, 15)
        Me.lblUpdateAvailable.TabIndex = 4
        '
        'btnUpgrade
        '
        Me.btnUpgrade.Location = New System.Drawing.Point(415, 235)
        Me.btnUpgrade.Name = "btnUpgrade"
        Me.btnUpgrade.Size = New System.Drawing.Size(98, 25)
        Me.btnUpgrade.TabIndex = 5
        Me.btnUpgrade.Text = "Upgrade Now!"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(312, 235)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(98, 25)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'chkBackupfiles
        '
        Me.chkBackupfiles.Location = New System.Drawing.Point(12, 243)
        Me.chkBackupfiles.Name = "chkBackupfiles"
        Me.chkBackupfiles.Size = New System.Drawing.Size(163, 17)
        Me.chkBackupfiles.TabIndex = 7
        Me.chkBackupfiles.Text = "Backup upgraded files"
        '
        'lblMoreInfo
        '
        Me.lblMoreInfo.LinkColor = System.Drawing.Color.DarkOrange
        Me.lblMoreInfo.Location = New System.Drawing.Point(370, 204)
        Me.lblMoreInfo.Name = "lblMoreInfo"
        Me.lblMoreInfo.Size = New System.Drawing.Size(145, 15)
        Me.lblMoreInfo.TabIndex = 8
        Me.lblMoreInfo.TabStop = True
        Me.lblMoreInfo.Text = "More Details..."
        Me.lblMoreInfo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblMoreInfo.Visible = False
        '
        'txtErrors
        '
        Me.txtErrors.Location = New System.Drawing.Point(6, 80)
        Me.txtErrors.Multiline = True
        Me.txtErrors.Name = "txtErrors"
        Me.txtErrors.Size = New System.Drawing.Size(509, 121)
        Me.txtErrors.TabIndex = 9
        Me.txtErrors.Visible = False
        '
        'chkSuppression
        '
        Me.chkSuppression.Location = New System.Drawing.Point(12, 222)
        Me.chkSuppression.Name = "chkSuppression"
        Me.chkSuppression.Size = New System.Drawing.Size(258, 17)
        Me.chkSuppression.TabIndex = 10
        Me.chkSuppression.Text = "Hide updates I do not install"
        '
        'BetaLink
        '
        Me.BetaLink.LinkColor = System.Drawing.Color.ForestGreen
        Me.BetaLink.Location = New System.Drawing.Point(12, 274)
        Me.BetaLink.Name = "BetaLink"
        Me.BetaLink.Size = New System.Drawing.Size(501, 20)
        Me.BetaLink.TabIndex = 11
        Me.BetaLink.TabStop = True
        Me.BetaLink.Text = "Beta Link Text"
        Me.BetaLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInstructions
        '
        Me.lblInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstructions.Location = New System.Drawing.Point(74, 58)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(439, 20)
        Me.lblInstructions.TabIndex = 12
        Me.lblInstructions.Text = "Select the updates to install"
        Me.lblInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmUpdates
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(525, 303)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.BetaLink)
        Me.Controls.Add(Me.chkSuppression)
        Me.Controls.Add(Me.txtErrors)
        Me.Controls.Add(Me.lblMoreInfo)
        Me.Controls.Add(Me.chkBackupfiles)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpgrade)
        Me.Controls.Add(Me.lblUpdateAvailable)
        Me.Controls.Add(Me.lvwUpdates)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmUpdates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FenmeVan Media Manager Auto-Update"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwUpdates As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblUpdateAvailable As System.Windows.Forms.Label
    Friend WithEvents btnUpgrade As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkBackupfiles As System.Windows.Forms.CheckBox
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblMoreInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents txtErrors As System.Windows.Forms.TextBox
    Friend WithEvents chkSuppression As System.Windows.Forms.CheckBox
    Friend WithEvents BetaLink As System.Windows.Forms.LinkLabel
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
End Class
