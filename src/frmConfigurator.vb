' Holds the designer-side part of a Windows Forms configurator: control fields, data-grid column
' fields, form-level state and the constructor that builds the controls. The column names in the
' two string arrays match the grid column fields declared below. Dispose frees the designer's
' component container and then the base form. All other fields are set only by their initializers
' here.
Imports MaterialSkin
Imports System.IO.Ports
Imports System.Threading.Timer
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports TypeConverter

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False when the finalizer calls this, so managed components are released
            ' only on an explicit Dispose, and components is Nothing if the designer added no
            ' components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is still disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind event handlers to these fields, and assigning a new
    ''' control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents Label7 As Label
    Friend WithEvents CheckBox_ETH_WIFI As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents CheckBo_SMS_SIM2 As CheckBox
    Friend WithEvents CheckBo_SMS_SIM1 As CheckBox
    Friend WithEvents lb_Active_SIM As Label
    Friend WithEvents bt_save_sim As Button
    Friend WithEvents btn_save_config As Button
    Friend WithEvents btn_ReadConfig As Button
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Button1 As Button
    Friend WithEvents ContextMenuStripArm As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_Arm As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Disarm As ToolStripMenuItem
    Friend WithEvents ZONENUM As DataGridViewTextBoxColumn
    Friend WithEvents ZONETYPEVIEW As DataGridViewComboBoxColumn
    Friend WithEvents ZONETYPE As DataGridViewTextBoxColumn
    Friend WithEvents RESTORETIMEOUT As DataGridViewTextBoxColumn
    Friend WithEvents ENTRYTIMEOUT As DataGridViewTextBoxColumn
    Friend WithEvents EXITTIMEOUT As DataGridViewTextBoxColumn
    Friend WithEvents BYPASS As DataGridViewCheckBoxColumn
    Friend WithEvents ENTRANCE As DataGridViewCheckBoxColumn
    Friend WithEvents MON As DataGridViewTextBoxColumn
    Friend WithEvents SECTION_1 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_2 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_3 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_4 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_5 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_6 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_7 As DataGridViewCheckBoxColumn
    Friend WithEvents SECTION_8 As DataGridViewCheckBoxColumn
    Friend WithEvents CONPARAMS As DataGridViewComboBoxColumn
    Friend WithEvents ZONESTATUS As DataGridViewTextBoxColumn
    Friend WithEvents SENSOR_STATUS As DataGridViewTextBoxColumn
    Friend WithEvents SENSORTYPE As DataGridViewTextBoxColumn
    Friend WithEvents RTR As DataGridViewTextBoxColumn
    Friend WithEvents SENSORID As DataGridViewTextBoxColumn
    Friend WithEvents ATZ As DataGridViewTextBoxColumn
    Friend WithEvents CONPARAM As DataGridViewTextBoxColumn
    Friend WithEvents ContextMenuStripForKey As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_KeyAdd As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_KeyEdit As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_KeyDelet As ToolStripMenuItem

    ''' <summary>
    ''' A new GUID string is made for each form instance, so two open configurators get different
    ''' values.
    ''' </summary>
    Dim sessionId As String = Guid.NewGuid().ToString()
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, and the same holds for the other Integer fields set
    ''' to Nothing.
    ''' </summary>
    Dim MAXID As Integer = Nothing
    Private _MODULNUM As Integer
    Dim MODULID As Integer = Nothing
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so a ConnectionString object is built
    ''' before InitializeComponent, and an exception there stops the form from being constructed.
    ''' </summary>
    Dim ConString As String = New ConnectionString().ConnectopnString
    ''' <summary>
    ''' These 16 names are all also in ColumnForSort and match grid column fields declared above.
    ''' </summary>
    Dim HideColumnsForParadox() As String = {"ENTRYTIMEOUT", "EXITTIMEOUT", "BYPASS", "ENTRANCE", "MON", "CONPARAMS", "SECTION_1", "SECTION_2", "SECTION_3", "SECTION_4", "SECTION_5", "SECTION_6", "SECTION_7", "SECTION_8", "RTR", "SENSOR_STATUS"}
    ''' <summary>
    ''' These 25 names cover every grid column field declared above, in an order that differs
    ''' slightly from the declarations: ZONESTATUS follows SENSORTYPE here.
    ''' </summary>
    Dim ColumnForSort() As String = {"ZONENUM", "ZONETYPEVIEW", "ZONETYPE", "RESTORETIMEOUT",
                                     "ENTRYTIMEOUT", "EXITTIMEOUT", "BYPASS", "ENTRANCE",
                                     "MON", "CONPARAMS", "SECTION_1", "SECTION_2", "SECTION_3",
                                     "SECTION_4", "SECTION_5", "SECTION_6", "SECTION_7",
                                     "SECTION_8", "SENSORTYPE", "ZONESTATUS",
                                     "SENSOR_STATUS", "RTR", "SENSORID", "ATZ", "CONPARAM"}
    Dim MaxZoneCount As Integer = 64
    Dim ModulType As Integer = Nothing
    Dim ModulGroup As Integer = Nothing
    Dim SectionCount As Integer = Nothing
    Dim signalLevel As Integer = Nothing
    ''' <summary>
    ''' With no As clause the field is typed Object and holds a boxed False.
    ''' </summary>
    Dim USER_INTERFACE_ENABLE = False
    Dim dt_ZONESTATE As New DataTable()
    Dim splash As frmSplashScreen
    Dim brshToolTip As ToolTip
    Dim SectionState As New List(Of Integer)
    ' Объявляем переменные уровня формы
    Private currentColumnIndex As Integer
    Private handlerAttached As Boolean = False
    Dim controlStates As New Dictionary(Of String, Object)
    Dim requests As New List(Of Request)()
    Dim _isEditing As Boolean = False

    ''' <summary>
    ''' InitializeComponent creates and lays out the controls assigned to the fields above, after
    ''' all field initializers have already run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
