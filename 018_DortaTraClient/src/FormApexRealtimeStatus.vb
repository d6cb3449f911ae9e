' Shows a form of health flags for a real-time driver, filled from a string-to-boolean status
' dictionary. The constructor keeps the driver only when it is a DriverRtApexZ. On load the form
' paints the current dictionary once and subscribes UpdateListbox to StatusesChanged, and on close
' it removes that handler. Each refresh maps thirteen named keys to labels through SetLabel and
' stamps the local time.
Imports System.Collections.Generic
Imports DortaTra.Database.Instrumentation.Drivers
Imports DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
Public Class FormApexRealtimeStatus

    ''' <summary>
    ''' Stays Nothing unless the constructor received a DriverRtApexZ, and every handler checks it
    ''' before use.
    ''' </summary>
    Private ReadOnly apexDriver As DriverRt

    Public Sub New(ByRef driver As DriverRt)
        MyBase.New
        InitializeComponent()
        ' Any other driver type leaves the field Nothing, so Load and FormClosed then do nothing.
        If TypeOf driver Is DriverRtApexZ Then
            apexDriver = driver
        End If
    End Sub

    Private Sub FormApexRealtimeStatus_Load(sender As Object, e As EventArgs) Handles Me.Load
        If apexDriver IsNot Nothing Then
            ' If the driver's dictionary is Nothing this stays Nothing, so no first paint happens
            ' and the labels keep their designer text until a change event arrives.
            Dim statuses As IReadOnlyDictionary(Of String, Boolean) = Nothing
            If TypeOf apexDriver Is DriverRtApexZ Then
                Dim apexDriver = DirectCast(Me.apexDriver, DriverRtApexZ)
                statuses = apexDriver.ReadOnlyStatusDictionary
                ' The handler stays attached until FormClosed removes it; without that removal the
                ' driver would keep calling into a closed form.
                AddHandler apexDriver.StatusesChanged, AddressOf UpdateListbox
            End If
            ' Paints the snapshot right away, so the labels are filled without waiting for the
            ' first change event.
            If statuses IsNot Nothing Then UpdateListbox(statuses)
        End If
    End Sub

    Private Sub FormApexRealtimeStatus_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If TypeOf apexDriver Is DriverRtApexZ Then
            Dim apexDriver = DirectCast(Me.apexDriver, DriverRtApexZ)
            RemoveHandler apexDriver.StatusesChanged, AddressOf UpdateListbox
        End If
    End Sub

    ''' <summary>
    ''' A missing key passes an empty string to SetLabel, which shows "Ok", so an absent key looks
    ''' the same as False. For example, a dictionary holding only "No Flow" = True shows Error on
    ''' NoFlowStatus and Ok on the other twelve labels.
    ''' </summary>
    Private Sub UpdateListbox(statusDictionary As IReadOnlyDictionary(Of String, Boolean))
        If statusDictionary.ContainsKey("Laser Current") Then
            SetLabel(statusDictionary("Laser Current").ToString.ToUpper, LaserCurrentStatus)
        Else
            SetLabel(String.Empty, LaserCurrentStatus)
        End If
        If statusDictionary.ContainsKey("Calibration Due Date") Then
            SetLabel(statusDictionary("Calibration Due Date").ToString.ToUpper, CalDueDateStatus)
        Else
            SetLabel(String.Empty, CalDueDateStatus)
        End If
        If statusDictionary.ContainsKey("No Flow") Then
            SetLabel(statusDictionary("No Flow").ToString.ToUpper, NoFlowStatus)
        Else
            SetLabel(String.Empty, NoFlowStatus)
        End If
        If statusDictionary.ContainsKey("Laser Supply") Then
            SetLabel(statusDictionary("Laser Supply").ToString.ToUpper, LaserSupplyStatus)
        Else
            SetLabel(String.Empty, LaserSupplyStatus)
        End If
        If statusDictionary.ContainsKey("Laser All") Then
            SetLabel(statusDictionary("Laser All").ToString.ToUpper, LaserAllStatus)
        Else
            SetLabel(String.Empty, LaserAllStatus)
        End If
        If statusDictionary.ContainsKey("All Flow") Then
            SetLabel(statusDictionary("All Flow").ToString.ToUpper, AllFlowStatus)
        Else
            SetLabel(String.Empty, AllFlowStatus)
        End If
        If statusDictionary.ContainsKey("Bad Flow") Then
            SetLabel(statusDictionary("Bad Flow").ToString.ToUpper, BadFlowStatus)
        Else
            SetLabel(String.Empty, BadFlowStatus)
        End If
        If statusDictionary.ContainsKey("Laser Power") Then
            SetLabel(statusDictionary("Laser Power").ToString.ToUpper, LaserPowerStatus)
        Else
            SetLabel(String.Empty, LaserPowerStatus)
        End If
        If statusDictionary.ContainsKey("Laser Life") Then
            SetLabel(statusDictionary("Laser Life").ToString.ToUpper, LaserLifeStatus)
        Else
            SetLabel(String.Empty, LaserLifeStatus)
        End If
        If statusDictionary.ContainsKey("Photoamp All") Then
            SetLabel(statusDictionary("Photoamp All").ToString.ToUpper, PhotoampAllStatus)
        Else
            SetLabel(String.Empty, PhotoampAllStatus)
        End If
        ' The "Flow Temp Sensor" key drives the InstrumentErrorStatus label.
        If statusDictionary.ContainsKey("Flow Temp Sensor") Then
            SetLabel(statusDictionary("Flow Temp Sensor").ToString.ToUpper, InstrumentErrorStatus)
        Else
            SetLabel(String.Empty, InstrumentErrorStatus)
        End If
        If statusDictionary.ContainsKey("Photoamp Background") Then
            SetLabel(statusDictionary("Photoamp Background").ToString.ToUpper, PhotoampBackgroundStatus)
        Else
            SetLabel(String.Empty, PhotoampBackgroundStatus)
        End If
        If statusDictionary.ContainsKey("Photoamp Supply") Then
            SetLabel(statusDictionary("Photoamp Supply").ToString.ToUpper, PhotoampSupplyStatus)
        Else
            SetLabel(String.Empty, PhotoampSupplyStatus)
        End If
        ' Records when this refresh ran on the local clock, not when the instrument produced the
        ' values.
        LastUpdateLabel.Text = $"Last updated at {DateTime.Now.ToLongTimeString()}"
    End Sub

    Private Sub SetLabel(toUpper As String, label As Label)
        ' Boolean.ToString gives "True" or "False", and the callers uppercase it, so only a True
        ' flag matches. Any other text, including the empty string, shows Ok. Errors are drawn in
        ' dark red and Ok in dark green.
        If toUpper = "TRUE" Then
            label.Text = "Error"
            label.ForeColor = Drawing.Color.FromArgb(&HC0, 0, 0)

        Else
            label.Text = "Ok"
            label.ForeColor = Drawing.Color.FromArgb(0, &HC0, 0)
        End If
    End Sub
End Class
