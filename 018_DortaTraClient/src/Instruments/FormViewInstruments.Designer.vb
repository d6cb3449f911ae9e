Namespace Instruments
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewInstruments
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

    Friend WithEvents lstInstruments As System.Windows.Forms.ListView
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents cmbView As System.Windows.Forms.ComboBox
    Friend WithEvents lblView As System.Windows.Forms.Label

    Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    Friend WithEvents clmName As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmModel As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmSerialNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmFlowRate As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmFirmwareVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmCalDueDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmLastDownload As System.Windows.Forms.ColumnHeader

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewInstruments))
        Me.lstInstruments = New System.Windows.Forms.ListView()
        Me.clmName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmModel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmSerialNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmFlowRate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmLastDownload = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.cmbView = New System.Windows.Forms.ComboBox()
        Me.lblView = New System.Windows.Forms.Label()
        Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.clmFirmwareVersion = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmCalDueDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'lstInstruments
        '
        resources.ApplyResources(Me.lstInstruments, "lstInstruments")
        Me.lstInstruments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName, Me.clmModel, Me.clmSerialNumber, Me.clmFlowRate, Me.clmLastDownload, Me.clmCalDueDate, Me.clmFirmwareVersion})
        Me.lstInstruments.FullRowSelect = True
        Me.lstInstruments.HideSelection = False
        Me.lstInstruments.MultiSelect = False
        Me.lstInstruments.Name = "lstInstruments"
        Me.lstInstruments.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstInstruments.UseCompatibleStateImageBehavior = False
        Me.lstInstruments.View = System.Windows.Forms.View.Details
        '
        'clmName
        '
        resources.ApplyResources(Me.clmName, "clmName")
        '
        'clmModel
        '
        resources.ApplyResources(Me.clmModel, "clmModel")
        '
        'clmSerialNumber
        '
        resources.ApplyResources(Me.clmSerialNumber, "clmSerialNumber")
        '
        'clmFlowRate
        '
        resources.ApplyResources(Me.clmFlowRate, "clmFlowRate")
        '
        'clmLastDownload
        '
        resources.ApplyResources(Me.clmLastDownload, "clmLastDownload")
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'cmbView
        '
        resources.ApplyResources(Me.cmbView, "cmbView")
        Me.cmbView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbView.Name = "cmbView"
        '
        'lblView
        '
        resources.ApplyResources(Me.lblView, "lblView")
        Me.lblView.Name = "lblView"
        '
        'm_listViewExtender
        '
        Me.m_listViewExtender.ListView = Me.lstInstruments
        Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.Ascending
        '
        'clmFirmwareVersion
        '
        Me.clmFirmwareVersion.Tag = ""
        resources.ApplyResources(Me.clmFirmwareVersion, "clmFirmwareVersion")
        '
        'clmCalDueDate
        '
        resources.ApplyResources(Me.clmCalDueDate, "clmCalDueDate")
        '
        'FormViewInstruments
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.lblView)
        Me.Controls.Add(Me.cmbView)
        Me.Controls.Add(Me.lstInstruments)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewInstruments"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
