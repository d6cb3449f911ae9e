Imports DortaTra.Database.Locations

Namespace Locations
    Public Class LocationWindowServices
        Private Sub New()
            ' nop
        End Sub

        ''' <summary>
        ''' Opens FormSetupLocation for the location and saves and logs the new names on OK.
        ''' </summary>
        Public Shared Function SetupLocation(iLocationID As Integer) As DialogResult
            ' init
            Dim cfgLoc As DataStructures.Locations.ConfigLocation = LocationServices.Items(iLocationID)
            If cfgLoc Is Nothing Then
                Return DialogResult.Abort
            End If

            ' cache config
            Dim cfgOld As DataStructures.Locations.ConfigLocation = CType(cfgLoc.Clone(), DataStructures.Locations.ConfigLocation)

            ' create and initialize dialog; it changes the names of the object it is given
            Using frmSetup As New FormSetupLocation
            frmSetup.Config = cfgLoc

            ' show dialog
            Dim enmReturn As DialogResult = frmSetup.ShowDialog()

            ' check for cancel
            If enmReturn <> DialogResult.OK Then
                Return enmReturn
            End If

            ' update the location
            If Not LocationServices.Update(iLocationID) Then
                Return DialogResult.Abort
            End If

            ' update log
            LocationServices.LogChanges(cfgLoc, cfgOld)

            Return enmReturn
            End Using
        End Function

    End Class
End Namespace
