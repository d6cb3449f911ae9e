' Dialog that makes the user either map an unknown location to a known one or skip the sync. While
' it is open, a timer calls AutoLogout.Reset on each tick. Closing is refused until a valid choice
' is made. The caller reads the outcome from SynchLocations and SynchLocationID.
Imports System.ComponentModel
Imports System.Timers
Imports DortaTra.Client.Locations
Imports DortaTra.Client.Security.SecurityWindowServices
Imports DortaTra.Core
Imports DortaTra.WinForms

Namespace DataCollection.Downloads
Public Class FormSyncLocation

    Private m_iLocationID As Integer

    Private Sub FormSyncLocation_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' -1 means no location was chosen, and it stays -1 when the user skips.
        m_iLocationID = -1
        radSync.Checked = True
        timHeartBeat.Enabled = True

    End Sub

    Private Sub FormSyncLocation_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        timHeartBeat.Enabled = False
    End Sub

    Private Sub timHeartBeat_Elapsed(sender As Object, e As ElapsedEventArgs) Handles timHeartBeat.Elapsed
        AutoLogout.Reset()
    End Sub

    Private Sub FormSyncLocation_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        If e IsNot Nothing Then

            ' Cancel is set first so every early Return keeps the dialog open; only reaching the
            ' end allows the close.
            e.Cancel = True

            If radSync.Checked Then

                Using f = New FormSelectLocation(True, True)

                If f Is Nothing Then Return

                ' Location 1 is preselected in the picker.
                f.LocationID = 1

                ' Cancelling the picker leaves this dialog open.
                If f.ShowDialog() <> DialogResult.OK Then Return

                m_iLocationID = f.LocationID
                End Using

            ElseIf radSkip.Checked Then

                If MessageBox.Show(DortaTra.Core.Strings.MessageDataDownloadSyncLocationOkToSkip, MessageBoxType.Question) <> DialogResult.Yes Then Return

            Else

                MessageBox.Show(DortaTra.Core.Strings.ErrorDataDownloadSyncLocationMustSelectOption, MessageBoxType.Error)

                Return

            End If

            e.Cancel = False

        End If

    End Sub

    Public Sub SetUnknownLocation(iLocationNumber As Integer, sLocationName As String)

        If sLocationName IsNot Nothing Then

            ' For example, 7 and "Depot" give " 007:  Depot". A null name leaves the label
            ' unchanged.
            lblUnknownName.Text = " " & iLocationNumber.ToString("000") & ":  " & sLocationName

        End If

    End Sub

    Public Property SynchLocations As Boolean
        Get
            Return radSync.Checked
        End Get
        Set(value As Boolean)
            radSync.Checked = value
        End Set
    End Property

    Public Property SynchLocationID As Integer
        Get
            Return m_iLocationID
        End Get
        Set(value As Integer)
            m_iLocationID = value
        End Set
    End Property

End Class
End Namespace
