<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewMain))
        Me.lblDataVisualization = New Bribelio.WinForms.DividerLabel()
        Me.lblOtherOptions = New Bribelio.WinForms.DividerLabel()
        Me.lnkDataTables = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkGraphs = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkPartStdReports = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDataCollection = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAdmin = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkRealTimeStatus = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkMaps = New Bribelio.WinForms.ImageLinkLabel()
        Me.lblPrereleaseName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblDataVisualization
        '
        Me.lblDataVisualization.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.lblDataVisualization, "lblDataVisualization")
        Me.lblDataVisualization.Name = "lblDataVisualization"
        '
        'lblOtherOptions
        '
        Me.lblOtherOptions.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.lblOtherOptions, "lblOtherOptions")
        Me.lblOtherOptions.Name = "lblOtherOptions"
        '
        'lnkDataTables
        '
        Me.lnkDataTables.BackColor = System.Drawing.SystemColors.Control
        Me.lnkDataTables.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDataTables.Image = Images.ViewDataTables_32x32
        resources.ApplyResources(Me.lnkDataTables, "lnkDataTables")
        Me.lnkDataTables.Name = "lnkDataTables"
        '
        'lnkGraphs
        '
        Me.lnkGraphs.BackColor = System.Drawing.SystemColors.Control
        Me.lnkGraphs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkGraphs.Image = Images.ViewGraphs_32x32
        resources.ApplyResources(Me.lnkGraphs, "lnkGraphs")
        Me.lnkGraphs.Name = "lnkGraphs"
        '
        'lnkPartStdReports
        '
        Me.lnkPartStdReports.BackColor = System.Drawing.SystemColors.Control
        Me.lnkPartStdReports.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkPartStdReports.Image = Images.ViewParticlesStdReports_32x32
        resources.ApplyResources(Me.lnkPartStdReports, "lnkPartStdReports")
        Me.lnkPartStdReports.Name = "lnkPartStdReports"
        '
        'lnkDataCollection
        '
        Me.lnkDataCollection.BackColor = System.Drawing.SystemColors.Control
        Me.lnkDataCollection.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDataCollection.Image = Images.ViewDownload_32x32
        resources.ApplyResources(Me.lnkDataCollection, "lnkDataCollection")
        Me.lnkDataCollection.Name = "lnkDataCollection"
        '
        'lnkAdmin
        '
        Me.lnkAdmin.BackColor = System.Drawing.SystemColors.Control
        Me.lnkAdmin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAdmin.Image = Images.ViewAdminOptions_32x32
        resources.ApplyResources(Me.lnkAdmin, "lnkAdmin")
        Me.lnkAdmin.Name = "lnkAdmin"
        '
        'lnkRealTimeStatus
        '
        Me.lnkRealTimeStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lnkRealTimeStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkRealTimeStatus.Image = Images.ViewRealTimeStatusOptions_32x32
        resources.ApplyResources(Me.lnkRealTimeStatus, "lnkRealTimeStatus")
        Me.lnkRealTimeStatus.Name = "lnkRealTimeStatus"
        '
        'lnkMaps
        '
        Me.lnkMaps.BackColor = System.Drawing.SystemColors.Control
        Me.lnkMaps.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkMaps.Image = Images.ViewMaps_32x32
        resources.ApplyResources(Me.lnkMaps, "lnkMaps")
        Me.lnkMaps.Name = "lnkMaps"
        '
        'lblPrereleaseName
        '
        resources.ApplyResources(Me.lblPrereleaseName, "lblPrereleaseName")
        Me.lblPrereleaseName.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblPrereleaseName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPrereleaseName.ForeColor = System.Drawing.Color.Red
        Me.lblPrereleaseName.Name = "lblPrereleaseName"
        '
        'FormViewMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.lblPrereleaseName)
        Me.Controls.Add(Me.lblDataVisualization)
        Me.Controls.Add(Me.lblOtherOptions)
        Me.Controls.Add(Me.lnkMaps)
        Me.Controls.Add(Me.lnkRealTimeStatus)
        Me.Controls.Add(Me.lnkAdmin)
        Me.Controls.Add(Me.lnkDataCollection)
        Me.Controls.Add(Me.lnkPartStdReports)
        Me.Controls.Add(Me.lnkGraphs)
        Me.Controls.Add(Me.lnkDataTables)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewMain"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDataVisualization As Bribelio.WinForms.DividerLabel
    Friend WithEvents lblOtherOptions As Bribelio.WinForms.DividerLabel
    Friend WithEvents lnkDataTables As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkGraphs As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkPartStdReports As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkDataCollection As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkAdmin As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkRealTimeStatus As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lblPrereleaseName As System.Windows.Forms.Label
    Friend WithEvents lnkMaps As Bribelio.WinForms.ImageLinkLabel
End Class
