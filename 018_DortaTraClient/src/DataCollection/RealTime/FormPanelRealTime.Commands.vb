Imports DortaTra.Core
Imports DortaTra.Core.Instrumentation
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Instrumentation.Drivers
Imports DortaTra.Database.Instrumentation.IO
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.WinForms
Imports DortaTra.Client.Security
Imports DortaTra.Client.Viewing
Imports DortaTra.WpfForms.ApexZ
Imports Security
Imports Instrumentation

Namespace DataCollection.RealTime
''' <summary>
''' Summary description for FormTaskPanel.
''' </summary>
Partial Public Class FormPanelRealTime
    Inherits Form
    Implements IFormPanel


    ''' <summary>
    ''' Event raised when user clicks button to add a serial connection.
    ''' </summary>
    Public Event CommandAddSerialConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to add a ethernet connection.
    ''' </summary>
    Public Event CommandAddEthernetConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to discover apexs.
    ''' </summary>
    Public Event CommandDiscoverApexs As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to setup the selected connection.
    ''' </summary>
    Public Event CommandSetupConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to remove the selected connection.
    ''' </summary>
    Public Event CommandRemoveConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to enable the selected connection.
    ''' </summary>
    Public Event CommandEnableConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to disable the selected connection.
    ''' </summary>
    Public Event CommandDisableConnection As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to add a new instrument to the selected connection.
    ''' </summary>
    Public Event CommandAddInstrument As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to setup the selected instrument/connection.
    ''' </summary>
    Public Event CommandSetupInstrument As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to remove the selected instrument.
    ''' </summary>
    Public Event CommandRemoveInstrument As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to enable the selected instrument.
    ''' </summary>
    Public Event CommandEnableInstrument As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to disable the selected instrument.
    ''' </summary>
    Public Event CommandDisableInstrument As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to start sampling the selected instrument.
    ''' </summary>
    Public Event CommandStartSampling As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to stop sampling the selected instrument.
    ''' </summary>
    Public Event CommandStopSampling As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to pause sampling the selected instrument.
    ''' </summary>
    Public Event CommandPauseSampling As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to resume sampling the selected instrument.
    ''' </summary>
    Public Event CommandResumeSampling As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to start validating the selected instrument.
    ''' </summary>
    Public Event CommandStartValidating As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Event raised when user clicks button to stop validating the selected instrument.
    ''' </summary>
    Public Event CommandStopValidating As EventHandler(Of EventArgs)


    Private Sub FormTaskPanel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Every button handler only raises its command event, with this panel as sender.
    ''' FormViewRealTime handles them through its WithEvents field. With no subscriber, RaiseEvent
    ''' does nothing.
    ''' </summary>
    Private Sub btnAddSerialConn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddSerialConn.Click
        RaiseEvent CommandAddSerialConnection(Me, New EventArgs)
    End Sub

    Private Sub btnAddEthernetConn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddEthernetConn.Click
        RaiseEvent CommandAddEthernetConnection(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Discovery is reachable only from this panel; the tree's context menu has no matching item.
    ''' </summary>
    Private Sub btnDiscoverApexs_Click(sender As Object, e As EventArgs) Handles btnDiscoverApexs.Click
        RaiseEvent CommandDiscoverApexs(Me, New EventArgs)
    End Sub

    Private Sub btnSetupConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetupConnection.Click
        RaiseEvent CommandSetupConnection(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The view checks Admin authority, asks for confirmation, then asks for the password before
    ''' anything is removed.
    ''' </summary>
    Private Sub btnDeleteConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteConnection.Click
        RaiseEvent CommandRemoveConnection(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The view drops a request that matches the current state before any authority or password
    ''' prompt.
    ''' </summary>
    Private Sub btnEnableConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnableConnection.Click
        RaiseEvent CommandEnableConnection(Me, New EventArgs)
    End Sub

    Private Sub btnDisableConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisableConnection.Click
        RaiseEvent CommandDisableConnection(Me, New EventArgs)
    End Sub

    Private Sub btnAddInstrument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddInstrument.Click
        RaiseEvent CommandAddInstrument(Me, New EventArgs)
    End Sub

    Private Sub btnSetupInstrument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetupInstrument.Click
        RaiseEvent CommandSetupInstrument(Me, New EventArgs)
    End Sub

    Private Sub btnDeleteInstrument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteInstrument.Click
        RaiseEvent CommandRemoveInstrument(Me, New EventArgs)
    End Sub

    Private Sub btnEnableInstrument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnableInstrument.Click
        RaiseEvent CommandEnableInstrument(Me, New EventArgs)
    End Sub

    Private Sub btnDisableInstrument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisableInstrument.Click
        RaiseEvent CommandDisableInstrument(Me, New EventArgs)
    End Sub

    Private Sub btnStartSampling_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStartSampling.Click
        RaiseEvent CommandStartSampling(Me, New EventArgs)
    End Sub

    Private Sub btnStopSampling_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStopSampling.Click
        RaiseEvent CommandStopSampling(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Pause and resume act only when the contact's Pause state differs. Stopping sampling in the
    ''' view also clears Pause.
    ''' </summary>
    Private Sub btnPauseSampling_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPauseSampling.Click
        RaiseEvent CommandPauseSampling(Me, New EventArgs)
    End Sub

    Private Sub btnResumeSampling_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnResumeSampling.Click
        RaiseEvent CommandResumeSampling(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The button name differs from the event: btnValidateMapping raises CommandStartValidating,
    ''' which the view handles as OnInstrumentValidate(True).
    ''' </summary>
    Private Sub btnValidateMapping_Click(sender As Object, e As EventArgs) Handles btnValidateMapping.Click
        RaiseEvent CommandStartValidating(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Stopping validation goes through the same support and enabled checks as starting, before the
    ''' no-change check.
    ''' </summary>
    Private Sub btnStopValidate_Click(sender As Object, e As EventArgs) Handles btnStopValidate.Click
        RaiseEvent CommandStopValidating(Me, New EventArgs)
    End Sub
End Class
End Namespace
