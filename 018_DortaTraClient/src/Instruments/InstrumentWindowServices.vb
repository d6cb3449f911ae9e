Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation.Devices

Namespace Instruments
  Public Class InstrumentWindowServices
    ''' <summary>
    ''' Private, so callers use only the shared members.
    ''' </summary>
    Private Sub New()
      ' nop
    End Sub

    ''' <summary>
    ''' Opens the setup dialog on the stored config, keeps a clone taken beforehand, and after OK
    ''' calls Update, then LogChanges with the edited config and the clone.
    ''' </summary>
    Public Shared Function SetupInstrument(iInstrumentID As Integer) As DialogResult
      ' init
      Dim cfgDevice = InstrumentServices.Items(iInstrumentID)
      ' An unknown ID gives Abort before any dialog is shown.
      If cfgDevice Is Nothing Then
        Return DialogResult.Abort
      End If

      ' cache config
      Dim cfgTemp As DataStructures.Instrumentation.Devices.ConfigInstrument = CType(cfgDevice.Clone(), DataStructures.Instrumentation.Devices.ConfigInstrument)

      If cfgTemp Is Nothing Then
        Return DialogResult.Abort
      End If

      ' create dialog
      Using frmSetup As New FormSetupInstrument
      If frmSetup Is Nothing Then
        Return DialogResult.Abort
      End If

      ' initialize dialog
      frmSetup.Config = cfgDevice

      ' show dialog
      Dim enmReturn As DialogResult = frmSetup.ShowDialog()

      ' check for cancel
      If enmReturn <> DialogResult.OK Then
        ' Any result other than OK is returned as is, skipping Update and logging.
        Return enmReturn
      End If

      ' update the instrument
      If Not InstrumentServices.Update(iInstrumentID) Then
        ' When Update fails, Abort is returned and nothing is logged.
        Return DialogResult.Abort
      End If

      ' update log
      InstrumentServices.LogChanges(cfgDevice, cfgTemp)

      Return enmReturn
      End Using
    End Function

  End Class
End Namespace
