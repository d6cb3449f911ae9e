Namespace DataCollection.RealTime
Partial Class FormSetupDriverLorledorMiniManifoldController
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorMiniManifoldController))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgTiming = New System.Windows.Forms.TabPage()
        Me.dtpHoldTime = New System.Windows.Forms.DateTimePicker()
        Me.lblHoldTimeInfo = New System.Windows.Forms.Label()
        Me.picHoldTime = New System.Windows.Forms.PictureBox()
        Me.lblHoldTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.dtpSampleTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.dtpPurgeTime = New System.Windows.Forms.DateTimePicker()
        Me.lblPurgeTimeInfo = New System.Windows.Forms.Label()
        Me.picPurgeTime = New System.Windows.Forms.PictureBox()
        Me.lblPurgeTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.pgSequence = New System.Windows.Forms.TabPage()
        Me.lstSequence = New System.Windows.Forms.ListView()
        Me.clmSeqPosition = New System.Windows.Forms.ColumnHeader()
        Me.clmSeqPurgeTime = New System.Windows.Forms.ColumnHeader()
        Me.clmSeqSampleTime = New System.Windows.Forms.ColumnHeader()
        Me.clmSeqHoldTime = New System.Windows.Forms.ColumnHeader()
        Me.btnPositionDown = New System.Windows.Forms.Button()
        Me.btnPositionUp = New System.Windows.Forms.Button()
        Me.btnPositionRemove = New System.Windows.Forms.Button()
        Me.btnPositionChange = New System.Windows.Forms.Button()
        Me.btnPositionAdd = New System.Windows.Forms.Button()
        Me.lblSequence = New System.Windows.Forms.Label()
        Me.pgLocationMapping = New System.Windows.Forms.TabPage()
        Me.btnSetLocation = New System.Windows.Forms.Button()
        Me.lstPositions = New System.Windows.Forms.ListView()
        Me.clmMapPosition = New System.Windows.Forms.ColumnHeader()
        Me.clmMapLocation = New System.Windows.Forms.ColumnHeader()
        Me.lblPositionInfo = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgTiming.SuspendLayout()
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPurgeTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgSequence.SuspendLayout()
        Me.pgLocationMapping.SuspendLayout()
        Me.SuspendLayout()
        'tabMain
        Me.tabMain.Controls.Add(Me.pgTiming)
        Me.tabMain.Controls.Add(Me.pgSequence)
        Me.tabMain.Controls.Add(Me.pgLocationMapping)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        'pgTiming
        Me.pgTiming.Controls.Add(Me.dtpHoldTime)
        Me.pgTiming.Controls.Add(Me.lblHoldTimeInfo)
        Me.pgTiming.Controls.Add(Me.picHoldTime)
        Me.pgTiming.Controls.Add(Me.lblHoldTimeHeader)
        Me.pgTiming.Controls.Add(Me.dtpSampleTime)
        Me.pgTiming.Controls.Add(Me.lblSampleTimeInfo)
        Me.pgTiming.Controls.Add(Me.picSampleTime)
        Me.pgTiming.Controls.Add(Me.lblSampleTimeHeader)
        Me.pgTiming.Controls.Add(Me.dtpPurgeTime)
        Me.pgTiming.Controls.Add(Me.lblPurgeTimeInfo)
        Me.pgTiming.Controls.Add(Me.picPurgeTime)
        Me.pgTiming.Controls.Add(Me.lblPurgeTimeHeader)
        resources.ApplyResources(Me.pgTiming, "pgTiming")
        Me.pgTiming.Name = "pgTiming"
        Me.pgTiming.UseVisualStyleBackColor = True
        'dtpHoldTime
        resources.ApplyResources(Me.dtpHoldTime, "dtpHoldTime")
        Me.dtpHoldTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHoldTime.Name = "dtpHoldTime"
        Me.dtpHoldTime.ShowUpDown = True
        'lblHoldTimeInfo
        resources.ApplyResources(Me.lblHoldTimeInfo, "lblHoldTimeInfo")
        Me.lblHoldTimeInfo.Name = "lblHoldTimeInfo"
        'picHoldTime
        resources.ApplyResources(Me.picHoldTime, "picHoldTime")
        Me.picHoldTime.Name = "picHoldTime"
        Me.picHoldTime.TabStop = False
        'lblHoldTimeHeader
        resources.ApplyResources(Me.lblHoldTimeHeader, "lblHoldTimeHeader")
        Me.lblHoldTimeHeader.Name = "lblHoldTimeHeader"
        'dtpSampleTime
        resources.ApplyResources(Me.dtpSampleTime, "dtpSampleTime")
        Me.dtpSampleTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSampleTime.Name = "dtpSampleTime"
        Me.dtpSampleTime.ShowUpDown = True
        'lblSampleTimeInfo
        resources.ApplyResources(Me.lblSampleTimeInfo, "lblSampleTimeInfo")
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        'picSampleTime
        resources.ApplyResources(Me.picSampleTime, "picSampleTime")
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.TabStop = False
        'lblSampleTimeHeader
        resources.ApplyResources(Me.lblSampleTimeHeader, "lblSampleTimeHeader")
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        'dtpPurgeTime
        resources.ApplyResources(Me.dtpPurgeTime, "dtpPurgeTime")
        Me.dtpPurgeTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpPurgeTime.Name = "dtpPurgeTime"
        Me.dtpPurgeTime.ShowUpDown = True
        'lblPurgeTimeInfo
        resources.ApplyResources(Me.lblPurgeTimeInfo, "lblPurgeTimeInfo")
        Me.lblPurgeTimeInfo.Name = "lblPurgeTimeInfo"
        'picPurgeTime
        resources.ApplyResources(Me.picPurgeTime, "picPurgeTime")
        Me.picPurgeTime.Name = "picPurgeTime"
        Me.picPurgeTime.TabStop = False
        'lblPurgeTimeHeader
        resources.ApplyResources(Me.lblPurgeTimeHeader, "lblPurgeTimeHeader")
        Me.lblPurgeTimeHeader.Name = "lblPurgeTimeHeader"
        'pgSequence
        Me.pgSequence.Controls.Add(Me.lstSequence)
        Me.pgSequence.Controls.Add(Me.btnPositionDown)
        Me.pgSequence.Controls.Add(Me.btnPositionUp)
        Me.pgSequence.Controls.Add(Me.btnPositionRemove)
        Me.pgSequence.Controls.Add(Me.btnPositionChange)
        Me.pgSequence.Controls.Add(Me.btnPositionAdd)
        Me.pgSequence.Controls.Add(Me.lblSequence)
        resources.ApplyResources(Me.pgSequence, "pgSequence")
        Me.pgSequence.Name = "pgSequence"
        Me.pgSequence.UseVisualStyleBackColor = True
        'lstSequence
        Me.lstSequence.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmSeqPosition, Me.clmSeqPurgeTime, Me.clmSeqSampleTime, Me.clmSeqHoldTime})
        Me.lstSequence.FullRowSelect = True
        Me.lstSequence.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstSequence.HideSelection = False
        resources.ApplyResources(Me.lstSequence, "lstSequence")
        Me.lstSequence.MultiSelect = False
        Me.lstSequence.Name = "lstSequence"
        Me.lstSequence.UseCompatibleStateImageBehavior = False
        Me.lstSequence.View = System.Windows.Forms.View.Details
        'clmSeqPosition
        resources.ApplyResources(Me.clmSeqPosition, "clmSeqPosition")
        'clmSeqPurgeTime
        resources.ApplyResources(Me.clmSeqPurgeTime, "clmSeqPurgeTime")
        'clmSeqSampleTime
        resources.ApplyResources(Me.clmSeqSampleTime, "clmSeqSampleTime")
        'clmSeqHoldTime
        resources.ApplyResources(Me.clmSeqHoldTime, "clmSeqHoldTime")
        'btnPositionDown
        resources.ApplyResources(Me.btnPositionDown, "btnPositionDown")
        Me.btnPositionDown.Name = "btnPositionDown"
        'btnPositionUp
        resources.ApplyResources(Me.btnPositionUp, "btnPositionUp")
        Me.btnPositionUp.Name = "btnPositionUp"
        'btnPositionRemove
        resources.ApplyResources(Me.btnPositionRemove, "btnPositionRemove")
        Me.btnPositionRemove.Name = "btnPositionRemove"
        'btnPositionChange
        resources.ApplyResources(Me.btnPositionChange, "btnPositionChange")
        Me.btnPositionChange.Name = "btnPositionChange"
        'btnPositionAdd
        resources.ApplyResources(Me.btnPositionAdd, "btnPositionAdd")
        Me.btnPositionAdd.Name = "btnPositionAdd"
        'lblSequence
        resources.ApplyResources(Me.lblSequence, "lblSequence")
        Me.lblSequence.Name = "lblSequence"
        'pgLocationMapping
        Me.pgLocationMapping.Controls.Add(Me.btnSetLocation)
        Me.pgLocationMapping.Controls.Add(Me.lstPositions)
        Me.pgLocationMapping.Controls.Add(Me.lblPositionInfo)
        resources.ApplyResources(Me.pgLocationMapping, "pgLocationMapping")
        Me.pgLocationMapping.Name = "pgLocationMapping"
        Me.pgLocationMapping.UseVisualStyleBackColor = True
        'btnSetLocation
        resources.ApplyResources(Me.btnSetLocation, "btnSetLocation")
        Me.btnSetLocation.Name = "btnSetLocation"
        'lstPositions
        Me.lstPositions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmMapPosition, Me.clmMapLocation})
        Me.lstPositions.FullRowSelect = True
        Me.lstPositions.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstPositions.HideSelection = False
        resources.ApplyResources(Me.lstPositions, "lstPositions")
        Me.lstPositions.MultiSelect = False
        Me.lstPositions.Name = "lstPositions"
        Me.lstPositions.UseCompatibleStateImageBehavior = False
        Me.lstPositions.View = System.Windows.Forms.View.Details
        'clmMapPosition
        resources.ApplyResources(Me.clmMapPosition, "clmMapPosition")
        'clmMapLocation
        resources.ApplyResources(Me.clmMapLocation, "clmMapLocation")
        'lblPositionInfo
        resources.ApplyResources(Me.lblPositionInfo, "lblPositionInfo")
        Me.lblPositionInfo.Name = "lblPositionInfo"
        'btnOK
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        'btnCancel
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        'm_fontController
        Me.m_fontController.Target = Me
        'FormSetupDriverLorledorMiniManifoldController
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorMiniManifoldController"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgTiming.ResumeLayout(False)
        CType(Me.picHoldTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPurgeTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgSequence.ResumeLayout(False)
        Me.pgLocationMapping.ResumeLayout(False)
        Me.pgLocationMapping.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgTiming As System.Windows.Forms.TabPage
    Friend WithEvents pgSequence As System.Windows.Forms.TabPage
    Friend WithEvents pgLocationMapping As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblPurgeTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picPurgeTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblPurgeTimeInfo As System.Windows.Forms.Label
    Friend WithEvents dtpPurgeTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picSampleTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblSampleTimeInfo As System.Windows.Forms.Label
    Friend WithEvents dtpSampleTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHoldTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents picHoldTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblHoldTimeInfo As System.Windows.Forms.Label
    Friend WithEvents dtpHoldTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSequence As System.Windows.Forms.Label
    Friend WithEvents btnPositionAdd As System.Windows.Forms.Button
    Friend WithEvents btnPositionChange As System.Windows.Forms.Button
    Friend WithEvents btnPositionRemove As System.Windows.Forms.Button
    Friend WithEvents btnPositionUp As System.Windows.Forms.Button
    Friend WithEvents btnPositionDown As System.Windows.Forms.Button
    Friend WithEvents lblPositionInfo As System.Windows.Forms.Label
    Friend WithEvents lstPositions As System.Windows.Forms.ListView
    Friend WithEvents btnSetLocation As System.Windows.Forms.Button
    Friend WithEvents lstSequence As System.Windows.Forms.ListView
    Friend WithEvents clmMapPosition As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmMapLocation As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmSeqPosition As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmSeqPurgeTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmSeqSampleTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents clmSeqHoldTime As System.Windows.Forms.ColumnHeader
End Class
End Namespace
