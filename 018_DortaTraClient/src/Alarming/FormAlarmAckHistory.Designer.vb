Namespace Alarming
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAlarmAckHistory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lstHistory As ListView
    Friend WithEvents clmTimeStamp As ColumnHeader
    Friend WithEvents clmUser As ColumnHeader
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents clmMessage As ColumnHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAlarmAckHistory))
        Me.lstHistory = New System.Windows.Forms.ListView()
        Me.clmTimeStamp = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmUser = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmMessage = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'lstHistory
        '
        resources.ApplyResources(Me.lstHistory, "lstHistory")
        Me.lstHistory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmTimeStamp, Me.clmUser, Me.clmMessage})
        Me.lstHistory.FullRowSelect = True
        Me.lstHistory.GridLines = True
        Me.lstHistory.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstHistory.HideSelection = False
        Me.lstHistory.MultiSelect = False
        Me.lstHistory.Name = "lstHistory"
        Me.lstHistory.UseCompatibleStateImageBehavior = False
        Me.lstHistory.View = System.Windows.Forms.View.Details
        '
        'clmTimeStamp
        '
        resources.ApplyResources(Me.clmTimeStamp, "clmTimeStamp")
        '
        'clmUser
        '
        resources.ApplyResources(Me.clmUser, "clmUser")
        '
        'clmMessage
        '
        resources.ApplyResources(Me.clmMessage, "clmMessage")
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormAlarmAckHistory
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.lstHistory)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAlarmAckHistory"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
