' Sets up a manifold controller driver by mapping 32 positions to locations, stored as driver
' parameters named position_NN_location. On load each parameter is read and resolved, and a list
' row is added for each position whose location exists, with the location ID kept in the row's
' Tag. Activating a row or pressing Set Location opens a location picker and rewrites that row. OK
' copies every row's Tag back into the parameters. Config must be set before the form loads, or
' loading aborts.
Imports DortaTra.Client.Locations
Imports DortaTra.Database.Locations
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports DortaTra.DataStructures.Locations
Imports DortaTra.Instrumentation.Drivers.Api

Imports System.Environment
Imports System.Windows.Forms


Namespace DataCollection.RealTime
Public Class FormSetupDriverLorledorManifoldController
    Implements IFormSetupDriver

    Private m_cfgDriver As ConfigDriver = Nothing
    Private m_cfgContact As ConfigInstrumentContact = Nothing

    Private Sub FormSetupDriverLorledorManifoldController_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_cfgDriver Is Nothing Then ' paranoia
            DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If

        ' populate positions listview
        Const c_numPositions As Integer = 32
        With lstPositions
            .BeginUpdate()

            Dim iPosition As Integer
            Dim paramName As String
            Dim paramValue As String
            Dim itmPosition As ListViewItem
            Dim location As ConfigLocation
            For iPosition = 1 To c_numPositions
                paramName = String.Format("position_{0:00}_location", iPosition)
                paramValue = m_cfgDriver.Parameters.Param(paramName)

                ' The position number is the default location ID, kept when the parameter is empty
                ' or fails to parse. For example, position 05 with no value looks up location 5.
                Dim idLocation As Integer = iPosition
                If paramValue.Length > 0 Then
                    Try
                        idLocation = Integer.Parse(paramValue)
                    Catch
                    End Try
                End If
                location = LocationServices.Items(idLocation)

                ' A position whose ID resolves to no location gets no row, so OK leaves its
                ' parameter as it was.
                If location IsNot Nothing Then
                    itmPosition = New ListViewItem(iPosition.ToString("00"))
                    If itmPosition IsNot Nothing Then
                        itmPosition.SubItems.Add(location.NameLong)
                        itmPosition.Tag = location.ID
                        .Items.Add(itmPosition)
                    End If
                End If
            Next

            ' Selecting the first row lets Set Location work at once without a click.
            If .Items.Count > 0 Then
                itmPosition = .Items.Item(0)
                itmPosition.Selected = True
                itmPosition.EnsureVisible()
            End If

            ' A width of -2 asks the list view to size the column automatically once the rows are
            ' in.
            clmPosition.Width = -2
            clmLocation.Width = -2

            .EndUpdate()
        End With
    End Sub

    Private Sub lstPositions_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPositions.ItemActivate
        ' Activating a row (double-click or Enter) does the same as the Set Location button.
        btnSetLocation_Click(sender, e)
    End Sub

    Private Sub btnSetLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetLocation.Click
        With lstPositions
            If .SelectedItems.Count <= 0 Then Return

            Dim itmPosition As ListViewItem = .SelectedItems.Item(0)
            If itmPosition Is Nothing Then Return

            ' open location form
            Dim idLocation As Integer = CInt(itmPosition.Tag)
            ' An ID outside the allowed range falls back to 1 so the picker opens on a valid
            ' location.
            If (idLocation < DortaTra.DataStructures.Locations.Constants.MinLocationID) OrElse (idLocation > DortaTra.DataStructures.Locations.Constants.MaxLocationID) Then idLocation = 1

            Using frmLoc As New FormSelectLocation
            If frmLoc Is Nothing Then Return

            frmLoc.LocationID = idLocation
            If frmLoc.ShowDialog <> Windows.Forms.DialogResult.OK Then Return

            ' Picking the same location again changes nothing.
            If frmLoc.LocationID = idLocation Then Return
            idLocation = frmLoc.LocationID

            Dim location As ConfigLocation = LocationServices.Items(idLocation)
            If location Is Nothing Then Return

            ' SubItems(1) is the location column that the load handler added after the position
            ' text.
            itmPosition.SubItems(1).Text = location.NameLong
            itmPosition.Tag = idLocation
            .Update()
            End Using
        End With
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' None keeps the dialog open if the early return below is taken (btnOK carries no
        ' DialogResult: Mono would close on it).
        DialogResult = Windows.Forms.DialogResult.None

        If m_cfgDriver Is Nothing Then Return

        ' save user parameters
        With lstPositions
            Dim itmPosition As ListViewItem
            Dim paramName As String
            ' Only listed rows are written, so positions skipped at load keep their stored values.
            For iPosition As Integer = 0 To .Items.Count - 1
                itmPosition = .Items.Item(iPosition)
                If itmPosition Is Nothing Then Continue For

                ' The position number comes from the row's text: row "01" is written as
                ' position_01_location.
                paramName = String.Format("position_{0:00}_location", Integer.Parse(itmPosition.Text))
                ' The Tag holds the location ID as an Integer, and it is stored as its decimal
                ' text.
                m_cfgDriver.Parameters.Param(paramName) = CInt(itmPosition.Tag).ToString
            Next
        End With

        ' Setting OK here closes the modal dialog with success once every row is saved.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

#Region "IFormSetupDriver interface"

    ''' <summary>
    ''' The load handler and OK read this field, so it has to be assigned before the dialog is
    ''' shown.
    ''' </summary>
    Public Property Config() As ConfigDriver Implements IFormSetupDriver.Config
        Get
            Return m_cfgDriver
        End Get
        Set(ByVal value As ConfigDriver)
            m_cfgDriver = value
        End Set
    End Property

    Public Property InstrumentContact() As ConfigInstrumentContact Implements IFormSetupDriver.InstrumentContact
        Get
            Return m_cfgContact
        End Get
        Set(ByVal value As ConfigInstrumentContact)
            m_cfgContact = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the dialog itself so code holding only the interface can show it.
    ''' </summary>
    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormSetupDriver.Form
        Get
            Return Me
        End Get
    End Property

#End Region

End Class
End Namespace
