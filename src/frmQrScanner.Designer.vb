Partial Class frmQrScanner
    Inherits Form

    Private WithEvents btnCancelScan As Button
    Private cmbCameras As ComboBox
    Private picPreview As PictureBox
    Private lblStatus As Label

End Class
