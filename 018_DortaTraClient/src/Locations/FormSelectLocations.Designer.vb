Option Explicit On
Option Strict On

Namespace Locations
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectLocations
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
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectLocations))
      Me.btnCancel = New System.Windows.Forms.Button()
      Me.btnOK = New System.Windows.Forms.Button()
      Me.lblInfo = New System.Windows.Forms.Label()
      Me.lblMax = New System.Windows.Forms.Label()
      Me.lstLocations = New System.Windows.Forms.ListView()
      Me.clmNumber = New System.Windows.Forms.ColumnHeader()
      Me.clmNameShort = New System.Windows.Forms.ColumnHeader()
      Me.clmNameLong = New System.Windows.Forms.ColumnHeader()
      Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
      Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
      Me.SuspendLayout()
      '
      'btnCancel
      '
      resources.ApplyResources(Me.btnCancel, "btnCancel")
      Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnCancel.Name = "btnCancel"
      '
      'btnOK
      '
      resources.ApplyResources(Me.btnOK, "btnOK")
      Me.btnOK.Name = "btnOK"
      '
      'lblInfo
      '
      resources.ApplyResources(Me.lblInfo, "lblInfo")
      Me.lblInfo.Name = "lblInfo"
      '
      'lblMax
      '
      resources.ApplyResources(Me.lblMax, "lblMax")
      Me.lblMax.Name = "lblMax"
      '
      'lstLocations
      '
      resources.ApplyResources(Me.lstLocations, "lstLocations")
      Me.lstLocations.CheckBoxes = True
      Me.lstLocations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmNumber, Me.clmNameShort, Me.clmNameLong})
      Me.lstLocations.FullRowSelect = True
      Me.lstLocations.Name = "lstLocations"
      Me.lstLocations.UseCompatibleStateImageBehavior = False
      Me.lstLocations.View = System.Windows.Forms.View.Details
      '
      'clmNumber
      '
      resources.ApplyResources(Me.clmNumber, "clmNumber")
      '
      'clmNameShort
      '
      resources.ApplyResources(Me.clmNameShort, "clmNameShort")
      '
      'clmNameLong
      '
      resources.ApplyResources(Me.clmNameLong, "clmNameLong")
      '
      'm_listViewExtender
      '
      Me.m_listViewExtender.ListView = Me.lstLocations
      Me.m_listViewExtender.SortOrder = System.Windows.Forms.SortOrder.None
      '
      'm_fontController
      '
      Me.m_fontController.Target = Me
      '
      'FormSelectLocations
      '
      Me.AcceptButton = Me.btnOK
      resources.ApplyResources(Me, "$this")
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
      Me.CancelButton = Me.btnCancel
      Me.Controls.Add(Me.lstLocations)
      Me.Controls.Add(Me.lblMax)
      Me.Controls.Add(Me.lblInfo)
      Me.Controls.Add(Me.btnCancel)
      Me.Controls.Add(Me.btnOK)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "FormSelectLocations"
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub

   Friend WithEvents btnCancel As System.Windows.Forms.Button
   Friend WithEvents btnOK As System.Windows.Forms.Button
   Friend WithEvents lblInfo As System.Windows.Forms.Label
   Friend WithEvents lblMax As System.Windows.Forms.Label
   Friend WithEvents lstLocations As System.Windows.Forms.ListView
   Friend WithEvents clmNumber As System.Windows.Forms.ColumnHeader
   Friend WithEvents clmNameShort As System.Windows.Forms.ColumnHeader
   Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
   Friend WithEvents m_fontController As Bribelio.WinForms.FontController
   Friend WithEvents clmNameLong As System.Windows.Forms.ColumnHeader
End Class
End Namespace
