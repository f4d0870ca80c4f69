' Holds the designer-side part of a Windows Forms window: the grid columns, status labels, menu
' items and timer it exposes through WithEvents, and plain state fields for a timeline panel, cell
' fonts, a filter value, counters, a DataTable, and public integer IDs that start at 0 and that
' other code can assign. The constructor builds the controls through InitializeComponent, and
' Dispose releases the designer's component container before the base form disposes itself.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SMS As DataGridViewTextBoxColumn
    Friend WithEvents ORG As DataGridViewTextBoxColumn
    Friend WithEvents MODULID As DataGridViewTextBoxColumn
    Friend WithEvents CON As DataGridViewTextBoxColumn
    Friend WithEvents IMEI As DataGridViewTextBoxColumn
    Friend WithEvents StatusLabel_Filter_lb As ToolStripStatusLabel
    Friend WithEvents StatusLabel_Filter As ToolStripStatusLabel
    Friend WithEvents StatusLabel_SurgarStatus_lb As ToolStripStatusLabel
    Friend WithEvents StatusLabel_SurgarStatus As ToolStripStatusLabel
    Friend WithEvents Timer_Update_SH_Status As Timer
    Friend WithEvents Menu_Card As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents MenuItem_Evants As ToolStripMenuItem
    Friend WithEvents N As DataGridViewTextBoxColumn
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents MODUL As DataGridViewTextBoxColumn
    Friend WithEvents SECTION As DataGridViewTextBoxColumn
    Friend WithEvents ZONE As DataGridViewTextBoxColumn
    Friend WithEvents USER As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents EVENTCODE As DataGridViewTextBoxColumn
    Friend WithEvents EVENTDEF As DataGridViewTextBoxColumn
    Friend WithEvents EVENTTYPE As DataGridViewTextBoxColumn
    Friend WithEvents CHANNEL As DataGridViewTextBoxColumn
    Friend WithEvents EVENTTYPEID As DataGridViewTextBoxColumn
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents Menu_Copy As ToolStripMenuItem

    Private Const TimelineHeight As Integer = 112
    Private Timeline_Band    As SimTimeline
    Private Panel_Timeline   As Panel
    Private Timeline_Title   As Label
    Private Timeline_Subject As Label
    ''' <summary>
    ''' ReadOnly fixes only the list reference, so buttons can still be added to or removed from the
    ''' list.
    ''' </summary>
    Private ReadOnly _timelineRanges As New List(Of Button)
    Private _timelineRangeFonts As Drawing.Font()
    Private _timelineRow As Integer = -1
    Private _timelineModul As Integer = -1
    Private filter_param As Integer = 4
    ''' <summary>
    ''' As a field initializer this runs while the form is being constructed, before
    ''' InitializeComponent is called in New.
    ''' </summary>
    Dim ConString As String = New ConnectionString().ConnectopnString
    Public GLOBAL_PCNID As Integer = 0
    Public GLOBAL_ORGID As Integer = 0
    Public _MODUL_ID As Integer = 0

    Dim MODUL_NUM_Form_Update_Events As Integer
    Dim timer_Update_Count As Integer = 0
    Dim timer_Max_Count As Integer = 30

    Dim _Evant_Table As New DataTable
    Dim splash As frmSplashScreen

    Private _cellFontBold   As Drawing.Font
    Private _cellFontRegular As Drawing.Font

    Private _Max_Row_Id As Integer = 0

    ''' <summary>
    ''' Every field initializer, including the connection string and the DataTable, has run before
    ''' this body executes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False, for example during finalization, the managed components are
            ' left alone, and the Nothing check covers a container that was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
