Namespace DataCollection
Partial Class FormViewIoOptions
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

  Friend WithEvents lblOptionsHeader As Bribelio.WinForms.DividerLabel
  Friend WithEvents lnkManualDownload As Bribelio.WinForms.ImageLinkLabel
  Friend WithEvents lnkRealTime As Bribelio.WinForms.ImageLinkLabel
  
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewIoOptions))
    Me.lblOptionsHeader = New Bribelio.WinForms.DividerLabel()
    Me.lnkManualDownload = New Bribelio.WinForms.ImageLinkLabel()
    Me.lnkRealTime = New Bribelio.WinForms.ImageLinkLabel()
    Me.SuspendLayout()
    '
    'lblOptionsHeader
    '
    resources.ApplyResources(Me.lblOptionsHeader, "lblOptionsHeader")
    Me.lblOptionsHeader.Name = "lblOptionsHeader"
    '
    'lnkManualDownload
    '
    Me.lnkManualDownload.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkManualDownload.Image = Images.ViewDownload_32x32
    resources.ApplyResources(Me.lnkManualDownload, "lnkManualDownload")
    Me.lnkManualDownload.Name = "lnkManualDownload"
    '
    'lnkRealTime
    '
    Me.lnkRealTime.Cursor = System.Windows.Forms.Cursors.Hand
    Me.lnkRealTime.Image = Images.ViewRealTimeDataCollection_32x32
    resources.ApplyResources(Me.lnkRealTime, "lnkRealTime")
    Me.lnkRealTime.Name = "lnkRealTime"
    '
    'FormViewIoOptions
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ControlBox = False
    Me.Controls.Add(Me.lblOptionsHeader)
    Me.Controls.Add(Me.lnkRealTime)
    Me.Controls.Add(Me.lnkManualDownload)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FormViewIoOptions"
    Me.ShowInTaskbar = False
    Me.ResumeLayout(False)

  End Sub
End Class
End Namespace
