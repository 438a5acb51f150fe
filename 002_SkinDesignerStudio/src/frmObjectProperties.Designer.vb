<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmObjectProperties
    Inherits System.Windows.Forms.Form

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
        Me.cmbObjectList = New System.Windows.Forms.ComboBox()
        Me.pgProperties = New System.Windows.Forms.PropertyGrid()
        Me.SuspendLayout()
        '
        'cmbObjectList
        '
        Me.cmbObjectList.DisplayMember = "Key"
        Me.cmbObjectList.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbObjectList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbObjectList.Name = "cmbObjectList"
        '
        'pgProperties
        '
        Me.pgProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgProperties.Name = "pgProperties"
        '
        'frmObjectProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 450)
        Me.ControlBox = False
        Me.Controls.Add(Me.pgProperties)
        Me.Controls.Add(Me.cmbObjectList)
        Me.Name = "frmObjectProperties"
        Me.Text = "Skin Object Properties"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbObjectList As System.Windows.Forms.ComboBox
    Friend WithEvents pgProperties As System.Windows.Forms.PropertyGrid
End Class
