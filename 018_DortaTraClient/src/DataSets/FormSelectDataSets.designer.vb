Namespace DataSets
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectDataSets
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectDataSets))
        Me.lblInstrument = New System.Windows.Forms.Label()
        Me.cmbInstrument = New System.Windows.Forms.ComboBox()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.cmbLocation = New System.Windows.Forms.ComboBox()
        Me.lblDataType = New System.Windows.Forms.Label()
        Me.cmbDataType = New System.Windows.Forms.ComboBox()
        Me.lblSubType = New System.Windows.Forms.Label()
        Me.cmbSubType = New System.Windows.Forms.ComboBox()
        Me.lstDataSets = New System.Windows.Forms.ListBox()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.lblMaxSelect = New System.Windows.Forms.Label()
        Me.lstSelected = New System.Windows.Forms.ListBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.RoomComboBox = New System.Windows.Forms.ComboBox()
        Me.RoomLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblInstrument
        '
        resources.ApplyResources(Me.lblInstrument, "lblInstrument")
        Me.lblInstrument.Name = "lblInstrument"
        '
        'cmbInstrument
        '
        resources.ApplyResources(Me.cmbInstrument, "cmbInstrument")
        Me.cmbInstrument.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInstrument.Name = "cmbInstrument"
        Me.cmbInstrument.Sorted = True
        '
        'lblLocation
        '
        resources.ApplyResources(Me.lblLocation, "lblLocation")
        Me.lblLocation.Name = "lblLocation"
        '
        'cmbLocation
        '
        resources.ApplyResources(Me.cmbLocation, "cmbLocation")
        Me.cmbLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLocation.Name = "cmbLocation"
        Me.cmbLocation.Sorted = True
        '
        'lblDataType
        '
        resources.ApplyResources(Me.lblDataType, "lblDataType")
        Me.lblDataType.Name = "lblDataType"
        '
        'cmbDataType
        '
        resources.ApplyResources(Me.cmbDataType, "cmbDataType")
        Me.cmbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataType.Name = "cmbDataType"
        Me.cmbDataType.Sorted = True
        '
        'lblSubType
        '
        resources.ApplyResources(Me.lblSubType, "lblSubType")
        Me.lblSubType.Name = "lblSubType"
        '
        'cmbSubType
        '
        resources.ApplyResources(Me.cmbSubType, "cmbSubType")
        Me.cmbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSubType.Name = "cmbSubType"
        '
        'lstDataSets
        '
        resources.ApplyResources(Me.lstDataSets, "lstDataSets")
        Me.lstDataSets.Name = "lstDataSets"
        Me.lstDataSets.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'lblSelected
        '
        resources.ApplyResources(Me.lblSelected, "lblSelected")
        Me.lblSelected.Name = "lblSelected"
        '
        'lblMaxSelect
        '
        resources.ApplyResources(Me.lblMaxSelect, "lblMaxSelect")
        Me.lblMaxSelect.Name = "lblMaxSelect"
        '
        'lstSelected
        '
        resources.ApplyResources(Me.lstSelected, "lstSelected")
        Me.lstSelected.Name = "lstSelected"
        Me.lstSelected.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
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
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Image = Images.ArrowDown_16x16
        Me.btnAdd.Name = "btnAdd"
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Image = Images.ArrowUp_16x16
        Me.btnRemove.Name = "btnRemove"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'RoomComboBox
        '
        resources.ApplyResources(Me.RoomComboBox, "RoomComboBox")
        Me.RoomComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RoomComboBox.Name = "RoomComboBox"
        Me.RoomComboBox.Sorted = True
        '
        'RoomLabel
        '
        resources.ApplyResources(Me.RoomLabel, "RoomLabel")
        Me.RoomLabel.Name = "RoomLabel"
        '
        'FormSelectDataSets
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.RoomComboBox)
        Me.Controls.Add(Me.RoomLabel)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lstSelected)
        Me.Controls.Add(Me.lblMaxSelect)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.lstDataSets)
        Me.Controls.Add(Me.cmbSubType)
        Me.Controls.Add(Me.lblSubType)
        Me.Controls.Add(Me.cmbDataType)
        Me.Controls.Add(Me.lblDataType)
        Me.Controls.Add(Me.cmbLocation)
        Me.Controls.Add(Me.lblLocation)
        Me.Controls.Add(Me.cmbInstrument)
        Me.Controls.Add(Me.lblInstrument)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectDataSets"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInstrument As Label
    Friend WithEvents cmbInstrument As ComboBox
    Friend WithEvents lblLocation As Label
    Friend WithEvents cmbLocation As ComboBox
    Friend WithEvents lblDataType As Label
    Friend WithEvents cmbDataType As ComboBox
    Friend WithEvents lblSubType As Label
    Friend WithEvents cmbSubType As ComboBox
    Friend WithEvents lstDataSets As ListBox
    Friend WithEvents lblSelected As Label
    Friend WithEvents lblMaxSelect As Label
    Friend WithEvents lstSelected As ListBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnAdd As Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents RoomComboBox As ComboBox
    Friend WithEvents RoomLabel As Label
    Friend WithEvents btnRemove As Button
End Class
End Namespace
