Option Strict On
Option Explicit On
Option Infer Off

Namespace Security
   Partial Class FormAuthenticateUser
      Inherits System.Windows.Forms.Form

      'Form overrides dispose to clean up the component list.
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing Then
            If Not (components Is Nothing) Then
               components.Dispose()
            End If
         End If
         MyBase.Dispose(disposing)
      End Sub

      'Required by the Windows Form Designer
      Private components As System.ComponentModel.IContainer

      'NOTE: The following procedure is required by the Windows Form Designer
      'It can be modified using the Windows Form Designer.  
      'Do not modify it using the code editor.
      <System.Diagnostics.DebuggerStepThrough()>
      Private Sub InitializeComponent()
         Me.components = New System.ComponentModel.Container()
         Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAuthenticateUser))
         Me.picUser = New System.Windows.Forms.PictureBox()
         Me.lblName = New System.Windows.Forms.Label()
         Me.txtPassword = New System.Windows.Forms.TextBox()
         Me.lblPassword = New System.Windows.Forms.Label()
         Me.btnOK = New System.Windows.Forms.Button()
         Me.btnCancel = New System.Windows.Forms.Button()
         Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
         CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
         Me.SuspendLayout()
         '
         'picUser
         '
         Me.picUser.BackColor = System.Drawing.Color.Transparent
         resources.ApplyResources(Me.picUser, "picUser")
         Me.picUser.Name = "picUser"
         Me.picUser.TabStop = False
         '
         'lblName
         '
         resources.ApplyResources(Me.lblName, "lblName")
         Me.lblName.Name = "lblName"
         '
         'txtPassword
         '
         resources.ApplyResources(Me.txtPassword, "txtPassword")
         Me.txtPassword.Name = "txtPassword"
         '
         'lblPassword
         '
         resources.ApplyResources(Me.lblPassword, "lblPassword")
         Me.lblPassword.Name = "lblPassword"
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
         'm_fontController
         '
         Me.m_fontController.Target = Me
         '
         'FormAuthenticateUser
         '
         Me.AcceptButton = Me.btnOK
         resources.ApplyResources(Me, "$this")
         Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
         Me.CancelButton = Me.btnCancel
         Me.Controls.Add(Me.btnCancel)
         Me.Controls.Add(Me.btnOK)
         Me.Controls.Add(Me.lblPassword)
         Me.Controls.Add(Me.txtPassword)
         Me.Controls.Add(Me.lblName)
         Me.Controls.Add(Me.picUser)
         Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
         Me.MaximizeBox = False
         Me.MinimizeBox = False
         Me.Name = "FormAuthenticateUser"
         Me.ShowInTaskbar = False
         CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
         Me.ResumeLayout(False)
         Me.PerformLayout()

      End Sub
      Friend WithEvents picUser As System.Windows.Forms.PictureBox
      Friend WithEvents lblName As System.Windows.Forms.Label
      Friend WithEvents txtPassword As System.Windows.Forms.TextBox
      Friend WithEvents lblPassword As System.Windows.Forms.Label
      Friend WithEvents btnOK As System.Windows.Forms.Button
      Friend WithEvents m_fontController As Bribelio.WinForms.FontController
      Friend WithEvents btnCancel As System.Windows.Forms.Button

   End Class

End Namespace
