Public Class frmToolbox
    Private _StudioForm As frmStudio

    ''' <summary>
    ''' Keeps the owning studio form so that the Shown handler can hand this toolbox to it for
    ''' docking.
    ''' </summary>
    Public Sub New(ByRef MyOwner As frmStudio)

        _StudioForm = MyOwner

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Fills whatever container docks it, and with no control box it cannot be closed or
        ' minimised from its own title bar.
        Me.Dock = DockStyle.Fill
        Me.WindowState = FormWindowState.Normal
        ' Add any initialization after the InitializeComponent() call.
        Me.ControlBox = False

    End Sub

    Private Sub frmToolbox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmToolbox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' This runs on Shown, after the form has been created and displayed, and only then does
        ' the studio form take it into its dock.
        _StudioForm.AddToDock(Me)
    End Sub
End Class
