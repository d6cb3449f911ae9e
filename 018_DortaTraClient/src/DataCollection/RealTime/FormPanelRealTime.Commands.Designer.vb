Namespace DataCollection.RealTime
Partial Class FormPanelRealTime
    Inherits System.Windows.Forms.Form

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
