Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupInstrumentContact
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

    Friend WithEvents lblEnableHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblLocationHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblLocationInfo As System.Windows.Forms.Label
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnLocationSelect As System.Windows.Forms.Button
    Friend WithEvents lblAddressHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblAddressInfo As System.Windows.Forms.Label
    Friend WithEvents cmbAddress As System.Windows.Forms.ComboBox
    Friend WithEvents lblTypeHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblTypeInfo As System.Windows.Forms.Label
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents btnDriverOptions As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents chkBufferDownloadEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteBufferEnable As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupInstrumentContact))
        Me.lblEnableHeader = New Bribelio.WinForms.DividerLabel()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.lblLocationHeader = New Bribelio.WinForms.DividerLabel()
        Me.lblLocationInfo = New System.Windows.Forms.Label()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.btnLocationSelect = New System.Windows.Forms.Button()
        Me.lblAddressHeader = New Bribelio.WinForms.DividerLabel()
        Me.lblAddressInfo = New System.Windows.Forms.Label()
        Me.cmbAddress = New System.Windows.Forms.ComboBox()
        Me.lblTypeHeader = New Bribelio.WinForms.DividerLabel()
        Me.lblTypeInfo = New System.Windows.Forms.Label()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.btnDriverOptions = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.chkBufferDownloadEnable = New System.Windows.Forms.CheckBox()
        Me.chkDeleteBufferEnable = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblEnableHeader
        '
        resources.ApplyResources(Me.lblEnableHeader, "lblEnableHeader")
        Me.lblEnableHeader.Name = "lblEnableHeader"
        '
        'chkEnable
        '
        resources.ApplyResources(Me.chkEnable, "chkEnable")
        Me.chkEnable.Name = "chkEnable"
        '
        'lblLocationHeader
        '
        resources.ApplyResources(Me.lblLocationHeader, "lblLocationHeader")
        Me.lblLocationHeader.Name = "lblLocationHeader"
        '
        'lblLocationInfo
        '
        resources.ApplyResources(Me.lblLocationInfo, "lblLocationInfo")
        Me.lblLocationInfo.Name = "lblLocationInfo"
        '
        'txtLocation
        '
        resources.ApplyResources(Me.txtLocation, "txtLocation")
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.ReadOnly = True
        '
        'btnLocationSelect
        '
        resources.ApplyResources(Me.btnLocationSelect, "btnLocationSelect")
        Me.btnLocationSelect.Name = "btnLocationSelect"
        '
        'lblAddressHeader
        '
        resources.ApplyResources(Me.lblAddressHeader, "lblAddressHeader")
        Me.lblAddressHeader.Name = "lblAddressHeader"
        '
        'lblAddressInfo
        '
        resources.ApplyResources(Me.lblAddressInfo, "lblAddressInfo")
        Me.lblAddressInfo.Name = "lblAddressInfo"
        '
        'cmbAddress
        '
        Me.cmbAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAddress, "cmbAddress")
        Me.cmbAddress.Name = "cmbAddress"
        '
        'lblTypeHeader
        '
        resources.ApplyResources(Me.lblTypeHeader, "lblTypeHeader")
        Me.lblTypeHeader.Name = "lblTypeHeader"
        '
        'lblTypeInfo
        '
        resources.ApplyResources(Me.lblTypeInfo, "lblTypeInfo")
        Me.lblTypeInfo.Name = "lblTypeInfo"
        '
        'cmbType
        '
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbType, "cmbType")
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Sorted = True
        '
        'btnDriverOptions
        '
        resources.ApplyResources(Me.btnDriverOptions, "btnDriverOptions")
        Me.btnDriverOptions.Name = "btnDriverOptions"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'chkBufferDownloadEnable
        '
        resources.ApplyResources(Me.chkBufferDownloadEnable, "chkBufferDownloadEnable")
        Me.chkBufferDownloadEnable.Name = "chkBufferDownloadEnable"
        Me.chkBufferDownloadEnable.UseVisualStyleBackColor = True
        '
        'chkDeleteBufferEnable
        '
        resources.ApplyResources(Me.chkDeleteBufferEnable, "chkDeleteBufferEnable")
        Me.chkDeleteBufferEnable.Name = "chkDeleteBufferEnable"
        Me.chkDeleteBufferEnable.UseVisualStyleBackColor = True
        '
        'FormSetupInstrumentContact
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.chkDeleteBufferEnable)
        Me.Controls.Add(Me.chkBufferDownloadEnable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnDriverOptions)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.lblTypeInfo)
        Me.Controls.Add(Me.lblTypeHeader)
        Me.Controls.Add(Me.cmbAddress)
        Me.Controls.Add(Me.lblAddressInfo)
        Me.Controls.Add(Me.lblAddressHeader)
        Me.Controls.Add(Me.btnLocationSelect)
        Me.Controls.Add(Me.txtLocation)
        Me.Controls.Add(Me.lblLocationInfo)
        Me.Controls.Add(Me.lblLocationHeader)
        Me.Controls.Add(Me.chkEnable)
        Me.Controls.Add(Me.lblEnableHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupInstrumentContact"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
