''' <summary>
''' Shows upgrade progress as a bar of files done against a total, plus two status labels, and lets
''' the user ask the owning frmUpdates to stop. Files should be set before counts arrive, since each
''' count copies both values into the bar. Cancel only sets the parent's CancelUpgrade flag, so
''' MyParentForm must be assigned first.
''' </summary>
Public Class frmUpdateProgress

    Private m_FileCount As Long
    Private m_Current As Long

    Private m_Parent As frmUpdates

    Public WriteOnly Property Files() As Long
        Set(ByVal Value As Long)
            m_FileCount = Value
        End Set
    End Property


    Public WriteOnly Property SetProgressCount() As Long
        Set(ByVal value As Long)
            m_Current = value
            UpdateProgressBar()
        End Set
    End Property

    Private Sub UpdateProgressBar()
        ' Maximum is set before Value so a count within the new total is not checked against the
        ' old maximum.
        pgbProgress.Maximum = m_FileCount
        pgbProgress.Value = m_Current
    End Sub
    Public WriteOnly Property UpdateProgressText() As String
        Set(ByVal value As String)
            lblCurrentOperation.Text = value
            lblCurrentOperation.Invalidate()
        End Set
    End Property
    Public WriteOnly Property UpdateStatusText() As String
        Set(ByVal value As String)
            lblUpgradeStatus.Text = value
        End Set
    End Property

    Public Property MyParentForm() As frmUpdates
        Get
            Return m_Parent
        End Get
        Set(ByVal value As frmUpdates)
            m_Parent = value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_Parent.CancelUpgrade = True
    End Sub
End Class
