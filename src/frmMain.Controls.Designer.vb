Partial Class frmMain
    Inherits System.Windows.Forms.Form


    Private WithEvents MainMenuStrip As MenuStrip
    Friend WithEvents ToolStripMenuItem_Admin As ToolStripMenuItem
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents MenuItem_DraroVexConfig As ToolStripMenuItem
    Friend WithEvents DataGridView_Moduls As DataGridView
    Private WithEvents ContextMenuStrip As ContextMenuStrip
    Friend WithEvents Menu_ReadConfig As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents Menu_ResetModul As ToolStripMenuItem
    Friend WithEvents Menu_AddModul As ToolStripMenuItem
    Friend WithEvents Menu_SearchModul As ToolStripMenuItem
    Friend WithEvents Menu_DeletModul As ToolStripMenuItem
    Friend WithEvents MenuItem_MobileAppConfig As ToolStripMenuItem
    Friend WithEvents MenuItem_SimRotation As ToolStripMenuItem
    Friend WithEvents MenuItem_SimRotationConfig As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Journals As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents Menu_EditModul As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Menu_ShowEvents As ToolStripMenuItem
    Friend WithEvents DataGridView_Events As DataGridView
    Friend WithEvents Splitter As Splitter
    Friend WithEvents ToolStripMenuItem_Directory As ToolStripMenuItem
    Friend WithEvents MenuItem_Respon As ToolStripMenuItem
    Friend WithEvents Timer_Update_Event As Timer
    Friend WithEvents Panel_Evants As Panel
    Friend WithEvents ProgressBar_Load_Event As MaterialSkin.Controls.MaterialProgressBar
    Friend WithEvents Menu_RefresModuls As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents Menu_Filter As ToolStripMenuItem
    Friend WithEvents Menu_Filter_All As ToolStripMenuItem
    Friend WithEvents Menu_Filter_Online As ToolStripMenuItem
    Friend WithEvents Menu_Filter_Offline As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents Panel_Moduls As Panel
    Friend WithEvents ProgressBar_load_moduls As MaterialSkin.Controls.MaterialProgressBar
    Friend WithEvents MODULN As DataGridViewTextBoxColumn
    Friend WithEvents MODULNUM As DataGridViewTextBoxColumn
    Friend WithEvents INTERNET As DataGridViewTextBoxColumn
    Friend WithEvents ADTNAME As DataGridViewTextBoxColumn
    Friend WithEvents STATUS As DataGridViewTextBoxColumn
    Friend WithEvents LTE As DataGridViewTextBoxColumn
    Friend WithEvents WSIM As DataGridViewTextBoxColumn
    Friend WithEvents SIM As DataGridViewTextBoxColumn
    Friend WithEvents DT As DataGridViewTextBoxColumn
    Friend WithEvents PROVIDER As DataGridViewTextBoxColumn
End Class
