' Panel that shows whether automatic database maintenance is enabled, with a button that opens its
' setup dialog. On load it fills the status labels and subscribes to the shared PropertyManager
' change event, refreshing only when the db_auto_expire_enable key changes. The handler is removed
' on Disposed, so the shared event stops updating this panel's labels once it is gone.
Imports DortaTra.Client.Viewing
Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.Database.Properties
Imports DortaTra.WinForms

Namespace Database
    Public Class FormPanelDatabase : Implements IFormPanel


#Region "Con/Destructors"
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
        End Sub
#End Region

#Region "Methods"
        Private Sub FormPanelDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            UpdateAutoMaintenanceBox()

            ' Subscribed after the first fill, so the labels already show the stored value before
            ' any change arrives.
            AddHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
        End Sub

        Private Sub FormPanelDatabase_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
            RemoveHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
        End Sub

        Private Sub btnSetupMaintenance_Click(sender As Object, e As EventArgs) Handles btnSetupMaintenance.Click
            Using f As New FormSetupAutoMaintenance()
            ' Modal; the labels here are refreshed through the property change event rather than
            ' after the dialog closes.
            f?.ShowDialog()
            End Using
        End Sub

        Private Sub PropertyMngr_ModifiedProperty(sender As Object, e As EventArgsProperty)
            ' Exact, case-sensitive key match; every other property change is ignored.
            If e Is Nothing OrElse e.Key Is Nothing OrElse Not e.Key.Equals("db_auto_expire_enable") Then Return
            UpdateAutoMaintenanceBox()
        End Sub
#End Region

#Region "IFormPanel"
        ''' <summary>
        ''' Get the form object
        ''' </summary>
        Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
            Get
                Return Me
            End Get
        End Property

        Private Sub UpdateAutoMaintenanceBox()
            ' A missing property reads as False, showing maintenance as disabled.
            If PropertyManager.Get("db_auto_expire_enable", False) Then
                ' Colour depends on Has2GBLimit as well. With the limit, enabled shows green and
                ' disabled red; without it, the colours are swapped.
                Me.lblMaintenanceEnabled.ForeColor = If(DatabaseServices.DB.Main.Has2GBLimit, Color.Green, Color.Red)
                Me.lblMaintenanceEnabled.Text = Strings.UserLoginsEnabled
                Me.lblMaintenanceInfo.Text = Strings.DatabasePanelAutoMaintenanceEnabledInfo
            Else
                Me.lblMaintenanceEnabled.ForeColor = If(DatabaseServices.DB.Main.Has2GBLimit, Color.Red, Color.Green)
                Me.lblMaintenanceEnabled.Text = Strings.UserLoginsDisabled
                Me.lblMaintenanceInfo.Text = Strings.DatabasePanelAutoMaintenanceDisabledInfo
            End If
        End Sub
#End Region

    End Class


End Namespace
