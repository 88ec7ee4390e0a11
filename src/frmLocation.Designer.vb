Partial Class frmLocation
    Inherits System.Windows.Forms.Form

    Public WithEvents lblCity As System.Windows.Forms.Label
    Public WithEvents lblHeightM As System.Windows.Forms.Label
    Public WithEvents lblHeight As System.Windows.Forms.Label
    Public WithEvents lblNeighborhood As System.Windows.Forms.Label
End Class
