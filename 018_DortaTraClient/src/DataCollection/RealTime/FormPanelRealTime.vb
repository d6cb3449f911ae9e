Imports Bribelio.Core
Imports DortaTra.Core
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.IO
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database.Locations

Namespace DataCollection.RealTime
Partial Public Class FormPanelRealTime
    Implements DortaTra.Client.Viewing.IFormPanel

    ' serial tasks

    ' instrument tasks


    ' sample tasks

    ''' <summary> The configuration of the selected connection. </summary>
    Private m_cfgConn As ConfigConn = Nothing

    ''' <summary> The configuration of the selected instrument contact. </summary>
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    '/// <summary> Constructor. </summary>
    Public Sub New()

        '// This call is required by the Windows Form Designer.
        Me.InitializeComponent()


        '// Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary> Occurs when the form has finished loading.</summary>
    Private Sub FormPanelRealTime_Load(
        ByVal sender As Object,
        ByVal e As System.EventArgs) _
            Handles Me.Load

        '// update all
        UpdateAll()

        '// subscribe to database events
        AddHandler LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        ' These events are reached through the service type names, so each handler keeps this form
        ' reachable until the matching RemoveHandler in the Disposed handler runs; keep this list
        ' and that one in step.
        AddHandler ConnectionServices.UpdatedDriverStatus, AddressOf RealTimeServices_UpdatedDriverStatus
        AddHandler ConnectionServices.ModifiedConnection, AddressOf RealTimeServices_ModifiedConnection
        AddHandler ConnectionServices.RemovedConnection, AddressOf RealTimeServices_RemovedConnection
        AddHandler InstrumentContactServices.ModifiedInstrumentContact, AddressOf RealTimeServices_ModifiedInstrumentContact
        AddHandler InstrumentContactServices.RemovedInstrumentContact, AddressOf RealTimeServices_RemovedInstrumentContact

    End Sub

    ''' <summary> Occurs when the form is disposed.</summary>
    Private Sub FormPanelRealTime_Disposed(
        ByVal sender As Object,
        ByVal e As System.EventArgs) _
            Handles Me.Disposed

        '// unsubscribe from database events
        RemoveHandler LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation
        ' Must mirror the AddHandler list in the Load handler, or a disposed panel keeps receiving
        ' database events.
        RemoveHandler ConnectionServices.UpdatedDriverStatus, AddressOf RealTimeServices_UpdatedDriverStatus
        RemoveHandler ConnectionServices.ModifiedConnection, AddressOf RealTimeServices_ModifiedConnection
        RemoveHandler ConnectionServices.RemovedConnection, AddressOf RealTimeServices_RemovedConnection
        RemoveHandler InstrumentContactServices.ModifiedInstrumentContact, AddressOf RealTimeServices_ModifiedInstrumentContact
        RemoveHandler InstrumentContactServices.RemovedInstrumentContact, AddressOf RealTimeServices_RemovedInstrumentContact

    End Sub


#Region " Click Events "


    '// serial tasks -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkAddConnSerial_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkAddConnSerial.LinkClicked

        '// raise the event
        RaiseEvent CommandAddSerialConnection(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkAddConnEthernet_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkAddConnEthernet.LinkClicked

        '// raise the event
        RaiseEvent CommandAddEthernetConnection(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkDiscoverApexs_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkDiscoverApexs.LinkClicked

        '// raise the event
        RaiseEvent CommandDiscoverApexs(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkSetupConn_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkSetupConn.LinkClicked

        '// raise the event
        RaiseEvent CommandSetupConnection(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkEnableConn_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkEnableConn.LinkClicked

        '// raise the event
        RaiseEvent CommandEnableConnection(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkDisableConn_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkDisableConn.LinkClicked

        '// raise the event
        RaiseEvent CommandDisableConnection(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkRemoveConn_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkRemoveConn.LinkClicked

        '// raise the event
        RaiseEvent CommandRemoveConnection(CObj(Me), EventArgs.Empty)

    End Sub


    '// instrument tasks -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkAddInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkAddInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandAddInstrument(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkSetupInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkSetupInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandSetupInstrument(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkEnableInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkEnableInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandEnableInstrument(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkDisableInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkDisableInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandDisableInstrument(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkRemoveInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkRemoveInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandRemoveInstrument(CObj(Me), EventArgs.Empty)

    End Sub

    '// sample tasks -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkStartSamplingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkStartSamplingInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandStartSampling(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkStopSamplingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkStopSamplingInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandStopSampling(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkPauseSamplingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkPauseSamplingInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandPauseSampling(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkResumeSamplingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkResumeSamplingInstrument.LinkClicked

        '// raise the event
        RaiseEvent CommandResumeSampling(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkStartValidatingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkStartValidationMode.LinkClicked

        '// raise the event
        RaiseEvent CommandStartValidating(CObj(Me), EventArgs.Empty)

    End Sub

    '/// <summary> Occurs when the control is clicked. </summary>
    Private Sub lnkStopValidatingInstrument_LinkClicked(
            ByVal sender As Object,
            ByVal e As EventArgs) _
        Handles lnkStopValidationMode.LinkClicked

        '// raise the event
        RaiseEvent CommandStopValidating(CObj(Me), EventArgs.Empty)

    End Sub

#End Region

#Region " Public Methods "

    '/// <summary> Gets the form. </summary>
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements DortaTra.Client.Viewing.IFormPanel.Form
        Get
            '// form the form
            Return Me
        End Get
    End Property

    '/// <summary> Gets or sets the selected connection. </summary>
    Public Property SelectedConnection As ConfigConn
        Set(ByVal value As ConfigConn)

            '// assign field
            m_cfgConn = value

            '// update all
            UpdateAll()

        End Set
        Get
            ' This can become Nothing without the setter running, when the RemovedConnection or
            ' RemovedInstrumentContact handler clears it.
            Return m_cfgConn
        End Get

    End Property

    '/// <summary> Gets or sets the selected instrument contact. </summary>
    Public Property SelectedInstrumentContact As ConfigInstrumentContact
        Set(ByVal value As ConfigInstrumentContact)

            '// assign field
            m_cfgContact = value

            '// update all
            UpdateAll()

        End Set
        Get
            ' This can become Nothing without the setter running, when either the connection or
            ' the contact is removed from the database.
            Return m_cfgContact
        End Get
    End Property

#End Region

#Region " Private Methods "

    '/// <summary> Updates this control. </summary>
    Private Sub UpdateAll()

        '// update connection tasks, instrument tasks, and details panel
        UpdateConnectionTasks()
        ' Each part reads only m_cfgConn and m_cfgContact, so every part reflects the same
        ' selection.
        UpdateInstrumentTasks()
        UpdateDetails()

    End Sub

    '// connection tasks -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Updates the connection tasks section. </summary>
    Private Sub UpdateConnectionTasks()

        ' Several heights change below, and suspending layout applies them in a single pass at the
        ' ResumeLayout call.
        Me.boxConnection.SuspendLayout()

        ' With no connection selected, only the per-connection links collapse; the add and
        ' discover links keep their designer size.
        If (m_cfgConn Is Nothing) Then

            '// hide options
            lnkSetupConn.Height = 0
            lnkRemoveConn.Height = 0
            lnkEnableConn.Height = 0
            lnkDisableConn.Height = 0

        Else

            '// show options
            lnkSetupConn.Height = Me.lnkAddConnSerial.Height
            ' lnkAddConnSerial serves as the reference height because this code never collapses
            ' it.
            lnkRemoveConn.Height = Me.lnkAddConnSerial.Height

            ' Enable and Disable exclude each other, so exactly one of them is shown for a
            ' selected connection.
            lnkEnableConn.Height = Eval.IIf(m_cfgConn.Enabled, 0, Me.lnkAddConnSerial.Height)
            lnkDisableConn.Height = Eval.IIf(m_cfgConn.Enabled, Me.lnkAddConnSerial.Height, 0)


        End If

        ' TabStop follows height so that a link collapsed to zero height cannot be reached with
        ' the Tab key.
        lnkSetupConn.TabStop = (lnkSetupConn.Height > 0)
        lnkRemoveConn.TabStop = (lnkRemoveConn.Height > 0)
        lnkEnableConn.TabStop = (lnkEnableConn.Height > 0)
        lnkDisableConn.TabStop = (lnkDisableConn.Height > 0)

        Me.boxConnection.ResumeLayout()

    End Sub

    '// instrument tasks -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Updates the instrument tasks section. </summary>
    Private Sub UpdateInstrumentTasks()

        '// hide when connection is nothing
        Me.boxInstrument.Visible = (Not m_cfgConn Is Nothing)

        ' The instrument box is hidden when no connection is selected, but its links are still
        ' recomputed, so they are correct when it shows again.
        Me.boxInstrument.SuspendLayout()

        ' hide when instrument contact is nothing
        If (m_cfgContact Is Nothing) Then

            '// hide options
            lnkSetupInstrument.Height = 0
            lnkRemoveInstrument.Height = 0
            lnkEnableInstrument.Height = 0
            lnkDisableInstrument.Height = 0
            lnkStartSamplingInstrument.Height = 0
            lnkStopSamplingInstrument.Height = 0
            lnkPauseSamplingInstrument.Height = 0
            lnkResumeSamplingInstrument.Height = 0
            lnkStartValidationMode.Height = 0
            lnkStopValidationMode.Height = 0

        Else

            ' Stays False for any driver that is not RAC, for a RAC contact without
            ' NewRACInstrumentWithPause, and when no driver is found, so all four sampling links
            ' stay hidden in those cases.
            Dim useSampleStatesForArray As Boolean = False

            ' The lookup result is checked for Nothing before use, so a contact whose DriverID
            ' matches no driver still gets its other links.
            Dim driver As ConfigDriver = DriverServices.Drivers(m_cfgContact.DriverID)
            If (Not driver Is Nothing) Then
                ' Only RAC drivers can expose sampling states; other driver types never show the
                ' sampling links.
                If (driver.DriverType.ID = DriverTypeID.RtLorledorActiveCountSampler) Then
                    ' expose the sample states in the GUI if ...
                    If (m_cfgContact.NewRACInstrumentWithPause) Then ' If the Pause/Resume option is enabled or if connected PPU with new Pause option
                        useSampleStatesForArray = True
                    End If
                End If
            End If

            '// show options
            Me.lnkSetupInstrument.Height = Me.lnkAddInstrument.Height
            ' lnkAddInstrument serves as the reference height because this code never collapses
            ' it.
            Me.lnkRemoveInstrument.Height = Me.lnkAddInstrument.Height

            ' Enable and Disable exclude each other. Every sampling and validation link below also
            ' needs Enabled, so a disabled contact shows only Setup, Remove and Enable.
            Me.lnkEnableInstrument.Height = Eval.IIf(m_cfgContact.Enabled, 0, Me.lnkAddInstrument.Height)
            Me.lnkDisableInstrument.Height = Eval.IIf(m_cfgContact.Enabled, Me.lnkAddInstrument.Height, 0)

            ' Sampling links appear only for an enabled contact whose driver qualified above.
            ' Start and Stop exclude each other by Sampling, and Pause and Resume appear only
            ' while sampling, split by Pause. For example, with Enabled, a qualifying driver,
            ' Sampling True and Pause False, Stop and Pause are shown while Start and Resume get
            ' height 0.
            Me.lnkStartSamplingInstrument.Height = Eval.IIf(m_cfgContact.Enabled And useSampleStatesForArray And Not m_cfgContact.Sampling, Me.lnkAddInstrument.Height, 0)
            Me.lnkStopSamplingInstrument.Height = Eval.IIf(m_cfgContact.Enabled And useSampleStatesForArray And m_cfgContact.Sampling, Me.lnkAddInstrument.Height, 0)
            Me.lnkPauseSamplingInstrument.Height = Eval.IIf(m_cfgContact.Enabled And useSampleStatesForArray And m_cfgContact.Sampling And Not m_cfgContact.Pause, Me.lnkAddInstrument.Height, 0)
            Me.lnkResumeSamplingInstrument.Height = Eval.IIf(m_cfgContact.Enabled And useSampleStatesForArray And m_cfgContact.Sampling And m_cfgContact.Pause, Me.lnkAddInstrument.Height, 0)

            '// show options
            Me.lnkStartValidationMode.Height = Eval.IIf(m_cfgContact.Enabled And m_cfgContact.SupportsValidationMode And Not m_cfgContact.Validating, Me.lnkAddInstrument.Height, 0)
            ' Validation links depend on SupportsValidationMode and Validating, not on the driver
            ' type, so they can show when the sampling links do not.
            Me.lnkStopValidationMode.Height = Eval.IIf(m_cfgContact.Enabled And m_cfgContact.SupportsValidationMode And m_cfgContact.Validating, Me.lnkAddInstrument.Height, 0)

        End If

        ' Same rule as the connection links: a link takes a tab stop only while its height is
        ' above zero.
        lnkSetupInstrument.TabStop = (lnkSetupInstrument.Height > 0)
        lnkRemoveInstrument.TabStop = (lnkRemoveInstrument.Height > 0)
        lnkEnableInstrument.TabStop = (lnkEnableInstrument.Height > 0)
        lnkDisableInstrument.TabStop = (lnkDisableInstrument.Height > 0)
        lnkStartSamplingInstrument.TabStop = (lnkStartSamplingInstrument.Height > 0)
        lnkStopSamplingInstrument.TabStop = (lnkStopSamplingInstrument.Height > 0)
        lnkPauseSamplingInstrument.TabStop = (lnkPauseSamplingInstrument.Height > 0)
        lnkResumeSamplingInstrument.TabStop = (lnkResumeSamplingInstrument.Height > 0)
        lnkStartValidationMode.TabStop = (lnkStartValidationMode.Height > 0)
        lnkStopValidationMode.TabStop = (lnkStopValidationMode.Height > 0)

        Me.boxInstrument.ResumeLayout()

    End Sub

    '// info section -------------------------------------------------------------------------------------------------------------------

    '/// <summary> Updates the details panel. </summary>
    Private Sub UpdateDetails()

        ' The text is rebuilt from scratch on every call, so the label never keeps lines from an
        ' earlier selection.
        Dim sb As New System.Text.StringBuilder(String.Empty)

        ' safety
        If (m_cfgConn Is Nothing) Then
            sb.Append(DortaTra.Core.Strings.RTPanelDetailsNone)

        Else

            sb.Append(m_cfgConn.Name)

            sb.Append(Environment.NewLine)

            ' The format string receives 1 for an enabled connection and -1 for a disabled one,
            ' not a Boolean.
            sb.AppendFormat(DortaTra.Core.Strings.RTPanelDetailsConnectionEnabled, Eval.IIf(m_cfgConn.Enabled, 1, -1))

            If (Not m_cfgContact Is Nothing) Then

                ' Instrument lines are added only when both the status and the location are found;
                ' otherwise the details stop after the connection lines.
                Dim status As InstrumentContactStatus = InstrumentContactServices.GetInstrumentContactStatus(m_cfgContact.ContactID)
                ' Looked up by the contact's LocationID; the ModifiedLocation handler refreshes
                ' the details when that location changes.
                Dim location As ConfigLocation = LocationServices.Items(m_cfgContact.LocationID)
                If ((Not status Is Nothing) AndAlso (Not location Is Nothing)) Then

                    sb.Append(Environment.NewLine)

                    sb.AppendFormat(DortaTra.Core.Strings.RTPanelDetailsInstrumentAddress, m_cfgContact.InstrumentAddress)

                    sb.Append(Environment.NewLine)

                    sb.Append(location.NameLong)

                    sb.Append(Environment.NewLine)

                    sb.Append(status.StatusMessages.ToString(Environment.NewLine))

                End If

            End If

        End If

        Me.lblDetails.Text = sb.ToString

    End Sub

    '// database service events -------------------------------------------------------------------------------------------------------------------

    '// Occurs after a location is modified in the database.
    Private Sub LocationServices_ModifiedLocation(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Locations.EventArgsLocation)

        '// safety
        If (e Is Nothing OrElse e.Location Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgContact Is Nothing) OrElse (m_cfgContact.LocationID <> e.Location.ID)) Then Exit Sub

        '// reload details
        UpdateDetails()

    End Sub

    '// Occurs after a driver status is updated in the database.
    Private Sub RealTimeServices_UpdatedDriverStatus(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Instrumentation.Drivers.EventArgsInstrumentContactStatus)

        '// safety
        If (e Is Nothing OrElse e.Status Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgContact Is Nothing) OrElse (e.Status.ContactID <> m_cfgContact.ContactID)) Then Exit Sub

        ' Task links are rebuilt here only when the contact supports validation mode and both
        ' validation links are hidden; any other status update changes only the details text.
        If (m_cfgContact.SupportsValidationMode AndAlso Me.lnkStartValidationMode.Height = 0 AndAlso Me.lnkStopValidationMode.Height = 0) Then
            UpdateInstrumentTasks()
        End If

        '// reload details
        UpdateDetails()

    End Sub

    '//Occurs after a connection is modified in the database.
    Private Sub RealTimeServices_ModifiedConnection(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Instrumentation.IO.EventArgsConfigConn)

        '// safety
        If (e Is Nothing OrElse e.Config Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgConn Is Nothing) OrElse (e.Config.ConnectionType <> m_cfgConn.ConnectionType) OrElse (e.Config.ConnectionID <> m_cfgConn.ConnectionID)) Then Exit Sub

        '// reload everything
        UpdateAll()

    End Sub

    ' Occurs after a connection is removed from the database.
    Private Sub RealTimeServices_RemovedConnection(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Instrumentation.IO.EventArgsConfigConn)

        '// safety
        If (e Is Nothing OrElse e.Config Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgConn Is Nothing) OrElse (e.Config.ConnectionType <> m_cfgConn.ConnectionType) OrElse (e.Config.ConnectionID <> m_cfgConn.ConnectionID)) Then Exit Sub

        '// safety
        m_cfgConn = Nothing
        ' The contact is cleared together with its connection. With m_cfgConn Nothing, the
        ' instrument box is hidden and the details show only RTPanelDetailsNone.
        m_cfgContact = Nothing

        '// reload everything
        UpdateAll()

    End Sub


    ' Occurs after an instrument contact is modified in the database.
    Private Sub RealTimeServices_ModifiedInstrumentContact(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Instrumentation.Drivers.EventArgsConfigInstrumentContact)

        '// safety
        If (e Is Nothing OrElse e.Config Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgContact Is Nothing) OrElse (e.Config.ContactID <> m_cfgContact.ContactID)) Then Exit Sub

        '// reload everything
        UpdateAll()

    End Sub

    ' Occurs after an instrument contact is removed from the database.
    Private Sub RealTimeServices_RemovedInstrumentContact(ByVal sender As Object, ByVal e As DortaTra.DataStructures.Instrumentation.Drivers.EventArgsConfigInstrumentContact)

        '// safety
        If (e Is Nothing OrElse e.Config Is Nothing) Then Exit Sub

        '// skip event if not appropriate
        If ((m_cfgContact Is Nothing) OrElse (e.Config.ContactID <> m_cfgContact.ContactID)) Then Exit Sub

        '// safety
        m_cfgConn = Nothing
        ' Removing the contact also clears the connection, so the panel falls back to its empty
        ' state, not just to the connection view.
        m_cfgContact = Nothing

        '// reload everything
        UpdateAll()

    End Sub

#End Region

End Class
End Namespace
