Imports DortaTra.Core

Partial Class FormViewAdmin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LabelWithDivider As Bribelio.WinForms.DividerLabel
    Friend WithEvents lnkProperties As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkUsers As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkInstruments As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkEventLog As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkLocations As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkDatabase As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkAlarmTriggers As Bribelio.WinForms.ImageLinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewAdmin))
        Me.LabelWithDivider = New Bribelio.WinForms.DividerLabel()
        Me.lnkProperties = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkUsers = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkInstruments = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkEventLog = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkLocations = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkDatabase = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAlarmTriggers = New Bribelio.WinForms.ImageLinkLabel()
        Me.SuspendLayout()
        '
        'LabelWithDivider
        '
        resources.ApplyResources(Me.LabelWithDivider, "LabelWithDivider")
        Me.LabelWithDivider.Name = "LabelWithDivider"
        '
        'lnkProperties
        '
        Me.lnkProperties.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkProperties.Image = Images.ViewProperties_32x32
        resources.ApplyResources(Me.lnkProperties, "lnkProperties")
        Me.lnkProperties.Name = "lnkProperties"
        '
        'lnkUsers
        '
        Me.lnkUsers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkUsers.Image = Images.ViewUsers_32x32
        resources.ApplyResources(Me.lnkUsers, "lnkUsers")
        Me.lnkUsers.Name = "lnkUsers"
        '
        'lnkInstruments
        '
        Me.lnkInstruments.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkInstruments.Image = Images.ViewInstruments_32x32
        resources.ApplyResources(Me.lnkInstruments, "lnkInstruments")
        Me.lnkInstruments.Name = "lnkInstruments"
        '
        'lnkEventLog
        '
        Me.lnkEventLog.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkEventLog.Image = Images.ViewEventLog_32x32
        resources.ApplyResources(Me.lnkEventLog, "lnkEventLog")
        Me.lnkEventLog.Name = "lnkEventLog"
        '
        'lnkLocations
        '
        Me.lnkLocations.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkLocations.Image = Images.ViewLocations_32x32
        resources.ApplyResources(Me.lnkLocations, "lnkLocations")
        Me.lnkLocations.Name = "lnkLocations"
        '
        'lnkDatabase
        '
        Me.lnkDatabase.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkDatabase.Image = Images.ViewDatabase_32x32
        resources.ApplyResources(Me.lnkDatabase, "lnkDatabase")
        Me.lnkDatabase.Name = "lnkDatabase"
        '
        'lnkAlarmTriggers
        '
        Me.lnkAlarmTriggers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAlarmTriggers.Image = Images.ViewAlarmTriggers_32x32
        resources.ApplyResources(Me.lnkAlarmTriggers, "lnkAlarmTriggers")
        Me.lnkAlarmTriggers.Name = "lnkAlarmTriggers"
        '
        'FormViewAdmin
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelWithDivider)
        Me.Controls.Add(Me.lnkAlarmTriggers)
        Me.Controls.Add(Me.lnkDatabase)
        Me.Controls.Add(Me.lnkLocations)
        Me.Controls.Add(Me.lnkEventLog)
        Me.Controls.Add(Me.lnkInstruments)
        Me.Controls.Add(Me.lnkUsers)
        Me.Controls.Add(Me.lnkProperties)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewAdmin"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
