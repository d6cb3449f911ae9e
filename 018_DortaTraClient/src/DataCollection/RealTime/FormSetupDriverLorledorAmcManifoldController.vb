' Edits which location each of up to 32 manifold positions points to, stored in the driver's
' parameters as "position_NN_location". Load reads each parameter into a list view row, with the
' two-digit position as the row text and the location ID in Tag. Set Location, or activating a
' row, opens a location picker and updates that row. OK writes every listed row back under the
' same parameter name. Config must be set before the form loads, or the form aborts.
Imports DortaTra.Client.Locations
Imports DortaTra.DataStructures.Locations
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.Instrumentation

Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorAmcManifoldController
    Implements IFormSetupDriver
    ''' <summary>
    ''' Shared by Load and OK; a null value makes Load abort and OK do nothing.
    ''' </summary>
    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    Private Sub FormSetupDriverLorledorAmcManifoldController_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_cfgDriver Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If

        lstPositions.BeginUpdate()

        Dim lvwItem As ListViewItem = Nothing
        Dim cfgLocation As ConfigLocation = Nothing
        Dim paramName As String
        Dim id As String

        ' Each position defaults to the location with its own number. For example, position 7 with
        ' an empty or unparsable parameter maps to location 7.
        For n As Integer = 1 To 32
            paramName = String.Format("position_{0:00}_location", n)
            id = m_cfgDriver.Parameters.Param(paramName)

            Dim locationID As Integer = n

            If id.Length > 0 Then
                Try
                    ' A parse failure is swallowed, so locationID keeps the default n.
                    locationID = Integer.Parse(id)
                Catch
                End Try
            End If

            ' Positions whose location ID is not found get no row, so OK never rewrites their
            ' parameter.
            cfgLocation = LocationServices.Items(locationID)

            If cfgLocation IsNot Nothing Then
                lvwItem = New ListViewItem(n.ToString("00"))

                If lvwItem IsNot Nothing Then
                    lvwItem.SubItems.Add(cfgLocation.NameLong)
                    lvwItem.Tag = cfgLocation.ID

                    Call lstPositions.Items.Add(lvwItem)
                End If
            End If
        Next

        ' Selecting the first row lets Set Location work right away without a click.
        If lstPositions.Items.Count > 0 Then
            lvwItem = lstPositions.Items(0)

            lvwItem.Selected = True
            lvwItem.EnsureVisible()
        End If

        ' A width of -2 sizes each column to fit its heading.
        clmPosition.Width = -2
        clmLocation.Width = -2

        lstPositions.EndUpdate()
    End Sub

    Private Sub lstPositions_ItemActivate(sender As Object, e As EventArgs) Handles lstPositions.ItemActivate
        btnSetLocation_Click(sender, e)
    End Sub

    Private Sub btnSetLocation_Click(sender As Object, e As EventArgs) Handles btnSetLocation.Click
        If lstPositions.SelectedItems.Count <= 0 Then
            Return
        End If

        Dim lvwItem As ListViewItem = lstPositions.SelectedItems(0)

        If lvwItem IsNot Nothing Then
            ' Tag holds the ID put there by Load or by an earlier change, never a ListViewItem.
            Dim locationID As Integer = CInt(lvwItem.Tag)

            ' An out-of-range ID falls back to 1, used only as the picker's starting choice.
            If locationID < DortaTra.DataStructures.Locations.Constants.MinLocationID OrElse locationID > DortaTra.DataStructures.Locations.Constants.MaxLocationID Then
                locationID = 1
            End If

            Using frm As New FormSelectLocation

            If frm IsNot Nothing Then
                frm.LocationID = locationID

                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' The row is updated only when the chosen ID differs and resolves to a known
                    ' location. Otherwise the row keeps its old name and ID.
                    If frm.LocationID <> locationID Then
                        locationID = frm.LocationID

                        Dim cfgLocation As ConfigLocation = LocationServices.Items(locationID)

                        If cfgLocation IsNot Nothing Then
                            lvwItem.SubItems.Item(1).Text = cfgLocation.NameLong
                            lvwItem.Tag = locationID
                            lstPositions.Update()
                        End If
                    End If
                End If
            End If
            End Using
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open on an early return (btnOK carries no DialogResult: Mono
        ' would close on it).
        Me.DialogResult = Windows.Forms.DialogResult.None

        If m_cfgDriver Is Nothing Then
            Return
        End If

        Dim lvwItem As ListViewItem
        Dim paramName As String
        Dim locationID As Integer

        For n As Integer = 0 To lstPositions.Items.Count - 1
            lvwItem = lstPositions.Items(n)

            If lvwItem IsNot Nothing Then
                ' The position number comes back from the row text, so "07" becomes 7 and then
                ' "position_07_location", matching the name Load read.
                paramName = String.Format("position_{0:00}_location", Integer.Parse(lvwItem.Text))
                locationID = CInt(lvwItem.Tag)

                m_cfgDriver.Parameters.Param(paramName) = locationID.ToString
            End If
        Next

        ' Set only after every row has been written back.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Property Config As ConfigDriver Implements IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    Public Property InstrumentContact As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the form itself, so a caller holding only the interface can show it as a dialog.
    ''' </summary>
    Public ReadOnly Property Form As Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property
End Class
End Namespace
