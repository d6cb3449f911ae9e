Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPanelRealTime
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Name = "FormPanelRealTime"
    End Sub

    Friend WithEvents btnAddSerialConn As System.Windows.Forms.Button
    Friend WithEvents textHeader1 As Bribelio.WinForms.TextBoxExt
    Friend WithEvents btnAddEthernetConn As System.Windows.Forms.Button
    Friend WithEvents btnDiscoverApexs As System.Windows.Forms.Button
    Friend WithEvents textHeader2 As Bribelio.WinForms.TextBoxExt
    Friend WithEvents btnSetupConnection As System.Windows.Forms.Button
    Friend WithEvents btnDeleteConnection As System.Windows.Forms.Button
    Friend WithEvents btnEnableConnection As System.Windows.Forms.Button
    Friend WithEvents btnDisableConnection As System.Windows.Forms.Button
    Friend WithEvents btnStartSampling As System.Windows.Forms.Button
    Friend WithEvents btnStopSampling As System.Windows.Forms.Button
    Friend WithEvents btnPauseSampling As System.Windows.Forms.Button
    Friend WithEvents btnResumeSampling As System.Windows.Forms.Button
    Friend WithEvents btnEnableInstrument As System.Windows.Forms.Button
    Friend WithEvents btnDisableInstrument As System.Windows.Forms.Button
    Friend WithEvents btnValidateMapping As System.Windows.Forms.Button
    Friend WithEvents btnStopValidate As System.Windows.Forms.Button
    Friend WithEvents btnSetupInstrument As System.Windows.Forms.Button
    Friend WithEvents btnDeleteInstrument As System.Windows.Forms.Button
    Friend WithEvents textHeader3 As Bribelio.WinForms.TextBoxExt
    Friend WithEvents tblConnections As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddInstrument As System.Windows.Forms.Button
    Friend WithEvents tblInstrumentContacts As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblAddConnectionButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblSetupConnectionButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblSetupInstrumentButtons As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
