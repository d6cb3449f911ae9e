Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorMiniMultiplexer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorMiniMultiplexer))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgAnalogs = New System.Windows.Forms.TabPage()
        Me.lblChannelsInfo = New System.Windows.Forms.Label()
        Me.picChannels = New System.Windows.Forms.PictureBox()
        Me.btnChannel4 = New System.Windows.Forms.Button()
        Me.txtChannel4 = New System.Windows.Forms.TextBox()
        Me.lblChannel4 = New System.Windows.Forms.Label()
        Me.btnChannel3Setup = New System.Windows.Forms.Button()
        Me.txtChannel3 = New System.Windows.Forms.TextBox()
        Me.lblChannel3 = New System.Windows.Forms.Label()
        Me.btnChannel2Setup = New System.Windows.Forms.Button()
        Me.txtChannel2 = New System.Windows.Forms.TextBox()
        Me.lblChannel2 = New System.Windows.Forms.Label()
        Me.btnChannel1Setup = New System.Windows.Forms.Button()
        Me.txtChannel1 = New System.Windows.Forms.TextBox()
        Me.lblChannel1 = New System.Windows.Forms.Label()
        Me.lblChannelsHeader = New Bribelio.WinForms.DividerLabel()
        Me.dtpSampleTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSampleTimeInfo = New System.Windows.Forms.Label()
        Me.picSampleTime = New System.Windows.Forms.PictureBox()
        Me.lblSampleTimeHeader = New Bribelio.WinForms.DividerLabel()
        Me.pgRelays = New System.Windows.Forms.TabPage()
        Me.btnRelay4Clear = New System.Windows.Forms.Button()
        Me.btnRelay3Clear = New System.Windows.Forms.Button()
        Me.btnRelay2Clear = New System.Windows.Forms.Button()
        Me.btnRelay1Clear = New System.Windows.Forms.Button()
        Me.btnRelay4Setup = New System.Windows.Forms.Button()
        Me.btnRelay3Setup = New System.Windows.Forms.Button()
        Me.btnRelay2Setup = New System.Windows.Forms.Button()
        Me.btnRelay1Setup = New System.Windows.Forms.Button()
        Me.txtRelay4 = New System.Windows.Forms.TextBox()
        Me.txtRelay3 = New System.Windows.Forms.TextBox()
        Me.txtRelay2 = New System.Windows.Forms.TextBox()
        Me.txtRelay1 = New System.Windows.Forms.TextBox()
        Me.picRelay = New System.Windows.Forms.PictureBox()
        Me.lblRelayInfo = New System.Windows.Forms.Label()
        Me.lblRelay4 = New System.Windows.Forms.Label()
        Me.lblRelay3 = New System.Windows.Forms.Label()
        Me.lblRelay2 = New System.Windows.Forms.Label()
        Me.lblRelay1 = New System.Windows.Forms.Label()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.tabMain.SuspendLayout()
        Me.pgAnalogs.SuspendLayout()
        CType(Me.picChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgRelays.SuspendLayout()
        CType(Me.picRelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgAnalogs)
        Me.tabMain.Controls.Add(Me.pgRelays)
        resources.ApplyResources(Me.tabMain, "tabMain")
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        '
        'pgAnalogs
        '
        Me.pgAnalogs.Controls.Add(Me.lblChannelsInfo)
        Me.pgAnalogs.Controls.Add(Me.picChannels)
        Me.pgAnalogs.Controls.Add(Me.btnChannel4)
        Me.pgAnalogs.Controls.Add(Me.txtChannel4)
        Me.pgAnalogs.Controls.Add(Me.lblChannel4)
        Me.pgAnalogs.Controls.Add(Me.btnChannel3Setup)
        Me.pgAnalogs.Controls.Add(Me.txtChannel3)
        Me.pgAnalogs.Controls.Add(Me.lblChannel3)
        Me.pgAnalogs.Controls.Add(Me.btnChannel2Setup)
        Me.pgAnalogs.Controls.Add(Me.txtChannel2)
        Me.pgAnalogs.Controls.Add(Me.lblChannel2)
        Me.pgAnalogs.Controls.Add(Me.btnChannel1Setup)
        Me.pgAnalogs.Controls.Add(Me.txtChannel1)
        Me.pgAnalogs.Controls.Add(Me.lblChannel1)
        Me.pgAnalogs.Controls.Add(Me.lblChannelsHeader)
        Me.pgAnalogs.Controls.Add(Me.dtpSampleTime)
        Me.pgAnalogs.Controls.Add(Me.lblSampleTimeInfo)
        Me.pgAnalogs.Controls.Add(Me.picSampleTime)
        Me.pgAnalogs.Controls.Add(Me.lblSampleTimeHeader)
        resources.ApplyResources(Me.pgAnalogs, "pgAnalogs")
        Me.pgAnalogs.Name = "pgAnalogs"
        Me.pgAnalogs.UseVisualStyleBackColor = True
        '
        'lblChannelsInfo
        '
        resources.ApplyResources(Me.lblChannelsInfo, "lblChannelsInfo")
        Me.lblChannelsInfo.Name = "lblChannelsInfo"
        '
        'picChannels
        '
        Me.picChannels.Image = Images.AnalogChannel_32x32
        resources.ApplyResources(Me.picChannels, "picChannels")
        Me.picChannels.Name = "picChannels"
        Me.picChannels.TabStop = False
        '
        'btnChannel4
        '
        resources.ApplyResources(Me.btnChannel4, "btnChannel4")
        Me.btnChannel4.Name = "btnChannel4"
        '
        'txtChannel4
        '
        resources.ApplyResources(Me.txtChannel4, "txtChannel4")
        Me.txtChannel4.Name = "txtChannel4"
        Me.txtChannel4.ReadOnly = True
        '
        'lblChannel4
        '
        resources.ApplyResources(Me.lblChannel4, "lblChannel4")
        Me.lblChannel4.Name = "lblChannel4"
        '
        'btnChannel3Setup
        '
        resources.ApplyResources(Me.btnChannel3Setup, "btnChannel3Setup")
        Me.btnChannel3Setup.Name = "btnChannel3Setup"
        '
        'txtChannel3
        '
        resources.ApplyResources(Me.txtChannel3, "txtChannel3")
        Me.txtChannel3.Name = "txtChannel3"
        Me.txtChannel3.ReadOnly = True
        '
        'lblChannel3
        '
        resources.ApplyResources(Me.lblChannel3, "lblChannel3")
        Me.lblChannel3.Name = "lblChannel3"
        '
        'btnChannel2Setup
        '
        resources.ApplyResources(Me.btnChannel2Setup, "btnChannel2Setup")
        Me.btnChannel2Setup.Name = "btnChannel2Setup"
        '
        'txtChannel2
        '
        resources.ApplyResources(Me.txtChannel2, "txtChannel2")
        Me.txtChannel2.Name = "txtChannel2"
        Me.txtChannel2.ReadOnly = True
        '
        'lblChannel2
        '
        resources.ApplyResources(Me.lblChannel2, "lblChannel2")
        Me.lblChannel2.Name = "lblChannel2"
        '
        'btnChannel1Setup
        '
        resources.ApplyResources(Me.btnChannel1Setup, "btnChannel1Setup")
        Me.btnChannel1Setup.Name = "btnChannel1Setup"
        '
        'txtChannel1
        '
        resources.ApplyResources(Me.txtChannel1, "txtChannel1")
        Me.txtChannel1.Name = "txtChannel1"
        Me.txtChannel1.ReadOnly = True
        '
        'lblChannel1
        '
        resources.ApplyResources(Me.lblChannel1, "lblChannel1")
        Me.lblChannel1.Name = "lblChannel1"
        '
        'lblChannelsHeader
        '
        resources.ApplyResources(Me.lblChannelsHeader, "lblChannelsHeader")
        Me.lblChannelsHeader.Name = "lblChannelsHeader"
        '
        'dtpSampleTime
        '
        resources.ApplyResources(Me.dtpSampleTime, "dtpSampleTime")
        Me.dtpSampleTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSampleTime.Name = "dtpSampleTime"
        Me.dtpSampleTime.ShowUpDown = True
        '
        'lblSampleTimeInfo
        '
        resources.ApplyResources(Me.lblSampleTimeInfo, "lblSampleTimeInfo")
        Me.lblSampleTimeInfo.Name = "lblSampleTimeInfo"
        '
        'picSampleTime
        '
        resources.ApplyResources(Me.picSampleTime, "picSampleTime")
        Me.picSampleTime.Name = "picSampleTime"
        Me.picSampleTime.TabStop = False
        '
        'lblSampleTimeHeader
        '
        resources.ApplyResources(Me.lblSampleTimeHeader, "lblSampleTimeHeader")
        Me.lblSampleTimeHeader.Name = "lblSampleTimeHeader"
        '
        'pgRelays
        '
        Me.pgRelays.Controls.Add(Me.btnRelay4Clear)
        Me.pgRelays.Controls.Add(Me.btnRelay3Clear)
        Me.pgRelays.Controls.Add(Me.btnRelay2Clear)
        Me.pgRelays.Controls.Add(Me.btnRelay1Clear)
        Me.pgRelays.Controls.Add(Me.btnRelay4Setup)
        Me.pgRelays.Controls.Add(Me.btnRelay3Setup)
        Me.pgRelays.Controls.Add(Me.btnRelay2Setup)
        Me.pgRelays.Controls.Add(Me.btnRelay1Setup)
        Me.pgRelays.Controls.Add(Me.txtRelay4)
        Me.pgRelays.Controls.Add(Me.txtRelay3)
        Me.pgRelays.Controls.Add(Me.txtRelay2)
        Me.pgRelays.Controls.Add(Me.txtRelay1)
        Me.pgRelays.Controls.Add(Me.picRelay)
        Me.pgRelays.Controls.Add(Me.lblRelayInfo)
        Me.pgRelays.Controls.Add(Me.lblRelay4)
        Me.pgRelays.Controls.Add(Me.lblRelay3)
        Me.pgRelays.Controls.Add(Me.lblRelay2)
        Me.pgRelays.Controls.Add(Me.lblRelay1)
        resources.ApplyResources(Me.pgRelays, "pgRelays")
        Me.pgRelays.Name = "pgRelays"
        Me.pgRelays.UseVisualStyleBackColor = True
        '
        'btnRelay4Clear
        '
        Me.btnRelay4Clear.Image = Images.Delete_16x16
        resources.ApplyResources(Me.btnRelay4Clear, "btnRelay4Clear")
        Me.btnRelay4Clear.Name = "btnRelay4Clear"
        Me.btnRelay4Clear.UseVisualStyleBackColor = True
        '
        'btnRelay3Clear
        '
        Me.btnRelay3Clear.Image = Images.Delete_16x16
        resources.ApplyResources(Me.btnRelay3Clear, "btnRelay3Clear")
        Me.btnRelay3Clear.Name = "btnRelay3Clear"
        Me.btnRelay3Clear.UseVisualStyleBackColor = True
        '
        'btnRelay2Clear
        '
        Me.btnRelay2Clear.Image = Images.Delete_16x16
        resources.ApplyResources(Me.btnRelay2Clear, "btnRelay2Clear")
        Me.btnRelay2Clear.Name = "btnRelay2Clear"
        Me.btnRelay2Clear.UseVisualStyleBackColor = True
        '
        'btnRelay1Clear
        '
        Me.btnRelay1Clear.Image = Images.Delete_16x16
        resources.ApplyResources(Me.btnRelay1Clear, "btnRelay1Clear")
        Me.btnRelay1Clear.Name = "btnRelay1Clear"
        Me.btnRelay1Clear.UseVisualStyleBackColor = True
        '
        'btnRelay4Setup
        '
        resources.ApplyResources(Me.btnRelay4Setup, "btnRelay4Setup")
        Me.btnRelay4Setup.Name = "btnRelay4Setup"
        Me.btnRelay4Setup.UseVisualStyleBackColor = True
        '
        'btnRelay3Setup
        '
        resources.ApplyResources(Me.btnRelay3Setup, "btnRelay3Setup")
        Me.btnRelay3Setup.Name = "btnRelay3Setup"
        Me.btnRelay3Setup.UseVisualStyleBackColor = True
        '
        'btnRelay2Setup
        '
        resources.ApplyResources(Me.btnRelay2Setup, "btnRelay2Setup")
        Me.btnRelay2Setup.Name = "btnRelay2Setup"
        Me.btnRelay2Setup.UseVisualStyleBackColor = True
        '
        'btnRelay1Setup
        '
        resources.ApplyResources(Me.btnRelay1Setup, "btnRelay1Setup")
        Me.btnRelay1Setup.Name = "btnRelay1Setup"
        Me.btnRelay1Setup.UseVisualStyleBackColor = True
        '
        'txtRelay4
        '
        resources.ApplyResources(Me.txtRelay4, "txtRelay4")
        Me.txtRelay4.Name = "txtRelay4"
        Me.txtRelay4.ReadOnly = True
        '
        'txtRelay3
        '
        resources.ApplyResources(Me.txtRelay3, "txtRelay3")
        Me.txtRelay3.Name = "txtRelay3"
        Me.txtRelay3.ReadOnly = True
        '
        'txtRelay2
        '
        resources.ApplyResources(Me.txtRelay2, "txtRelay2")
        Me.txtRelay2.Name = "txtRelay2"
        Me.txtRelay2.ReadOnly = True
        '
        'txtRelay1
        '
        resources.ApplyResources(Me.txtRelay1, "txtRelay1")
        Me.txtRelay1.Name = "txtRelay1"
        Me.txtRelay1.ReadOnly = True
        '
        'picRelay
        '
        Me.picRelay.Image = Images.ViewAlarmTriggers_32x32
        resources.ApplyResources(Me.picRelay, "picRelay")
        Me.picRelay.Name = "picRelay"
        Me.picRelay.TabStop = False
        '
        'lblRelayInfo
        '
        resources.ApplyResources(Me.lblRelayInfo, "lblRelayInfo")
        Me.lblRelayInfo.Name = "lblRelayInfo"
        '
        'lblRelay4
        '
        resources.ApplyResources(Me.lblRelay4, "lblRelay4")
        Me.lblRelay4.Name = "lblRelay4"
        '
        'lblRelay3
        '
        resources.ApplyResources(Me.lblRelay3, "lblRelay3")
        Me.lblRelay3.Name = "lblRelay3"
        '
        'lblRelay2
        '
        resources.ApplyResources(Me.lblRelay2, "lblRelay2")
        Me.lblRelay2.Name = "lblRelay2"
        '
        'lblRelay1
        '
        resources.ApplyResources(Me.lblRelay1, "lblRelay1")
        Me.lblRelay1.Name = "lblRelay1"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupDriverLorledorMiniMultiplexer
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorMiniMultiplexer"
        Me.ShowInTaskbar = False
        Me.tabMain.ResumeLayout(False)
        Me.pgAnalogs.ResumeLayout(False)
        Me.pgAnalogs.PerformLayout()
        CType(Me.picChannels, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSampleTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgRelays.ResumeLayout(False)
        Me.pgRelays.PerformLayout()
        CType(Me.picRelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgAnalogs As System.Windows.Forms.TabPage
    Friend WithEvents lblChannelsInfo As System.Windows.Forms.Label
    Friend WithEvents picChannels As System.Windows.Forms.PictureBox
    Friend WithEvents btnChannel4 As System.Windows.Forms.Button
    Friend WithEvents txtChannel4 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel4 As System.Windows.Forms.Label
    Friend WithEvents btnChannel3Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel3 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel3 As System.Windows.Forms.Label
    Friend WithEvents btnChannel2Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel2 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel2 As System.Windows.Forms.Label
    Friend WithEvents btnChannel1Setup As System.Windows.Forms.Button
    Friend WithEvents txtChannel1 As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel1 As System.Windows.Forms.Label
    Friend WithEvents lblChannelsHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents dtpSampleTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSampleTimeInfo As System.Windows.Forms.Label
    Friend WithEvents picSampleTime As System.Windows.Forms.PictureBox
    Friend WithEvents lblSampleTimeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblRelay4 As System.Windows.Forms.Label
    Friend WithEvents lblRelay3 As System.Windows.Forms.Label
    Friend WithEvents lblRelay2 As System.Windows.Forms.Label
    Friend WithEvents lblRelay1 As System.Windows.Forms.Label
    Friend WithEvents lblRelayInfo As System.Windows.Forms.Label
    Friend WithEvents picRelay As System.Windows.Forms.PictureBox
    Friend WithEvents btnRelay2Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay1Setup As System.Windows.Forms.Button
    Friend WithEvents txtRelay4 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay3 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRelay1 As System.Windows.Forms.TextBox
    Friend WithEvents btnRelay4Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay3Setup As System.Windows.Forms.Button
    Friend WithEvents btnRelay3Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay2Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay1Clear As System.Windows.Forms.Button
    Friend WithEvents btnRelay4Clear As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents pgRelays As System.Windows.Forms.TabPage
End Class
End Namespace
