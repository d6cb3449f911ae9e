' Builds two shared image lists of view icons, one 16x16 and one 32x32, once in the shared
' constructor, and names each icon's position with an ImageIndex constant. The images are added to
' both lists in the same order, so a single constant selects the matching icon in either list.
' GetImageIndexFor turns a configuration object's runtime type into one of those constants. The
' constants stay correct only while the Add order matches them one for one.
Imports System.Drawing
Imports DortaTra.Client.Images
Imports DortaTra.Core

Namespace ImageLists
    ''' <summary>
    ''' Cannot be instantiated because its constructor is private, so all use goes through the
    ''' shared lists, the constants and GetImageIndexFor.
    ''' </summary>
    Public Class Views
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Each constant is the zero-based position of the image added in that turn: Home is the
        ''' first Add (0), and Maps is the twenty-fourth Add (23).
        ''' </summary>
        Public Class ImageIndex
            Private Sub New()
            End Sub
            Public Const Home As Integer = 0
            Public Const DataDownload As Integer = 1
            Public Const RealTime As Integer = 2
            Public Const Graph As Integer = 3
            Public Const Graphs As Integer = 4
            Public Const DataTable As Integer = 5
            Public Const DataTables As Integer = 6
            Public Const ParticleStdReport As Integer = 7
            Public Const ParticleStdReports As Integer = 8
            Public Const Properties As Integer = 9
            Public Const Users As Integer = 10
            Public Const Instruments As Integer = 11
            Public Const Locations As Integer = 12
            Public Const EventLog As Integer = 13
            Public Const Database As Integer = 14
            Public Const AdminOptions As Integer = 15
            Public Const AlarmTriggers As Integer = 16
            Public Const AlarmLog As Integer = 17
            Public Const AlarmsUnacked As Integer = 18
            Public Const RealTimeStatusOptions As Integer = 19
            Public Const RealTimeStatusDataSets As Integer = 20
            Public Const RealTimeStatusAlarmGroups As Integer = 21
            Public Const Map As Integer = 22
            Public Const Maps As Integer = 23
        End Class
        ''' <summary>
        ''' Both lists hold the same icons at the same positions and differ only in size, so callers
        ''' can switch size without changing indices.
        ''' </summary>
        Public Shared ReadOnly ImageList_16x16 As New ImageList
        Public Shared ReadOnly ImageList_32x32 As New ImageList
        ''' <summary>
        ''' Runs once, before the first use of any shared member, so the lists are filled before
        ''' anyone reads them.
        ''' </summary>
        Shared Sub New()
            Try
                ' Depth and size are set before any Add so that every image is stored at this
                ' depth and size.
                ImageList_16x16.ColorDepth = ColorDepth.Depth32Bit
                ImageList_16x16.ImageSize = New Size(16, 16)
                ' The Add order here must match ImageIndex: inserting or removing a line shifts
                ' every later icon to a different constant.
                ImageList_16x16.Images.Add(Home_16x16)
                ImageList_16x16.Images.Add(ViewDownload_16x16)
                ImageList_16x16.Images.Add(ViewRealTimeDataCollection_16x16)
                ImageList_16x16.Images.Add(ViewGraph_16x16)
                ImageList_16x16.Images.Add(ViewGraphs_16x16)
                ImageList_16x16.Images.Add(ViewDataTable_16x16)
                ImageList_16x16.Images.Add(ViewDataTables_16x16)
                ImageList_16x16.Images.Add(ViewParticlesStdReport_16x16)
                ImageList_16x16.Images.Add(ViewParticlesStdReports_16x16)
                ImageList_16x16.Images.Add(ViewProperties_16x16)
                ImageList_16x16.Images.Add(ViewUsers_16x16)
                ImageList_16x16.Images.Add(ViewInstruments_16x16)
                ImageList_16x16.Images.Add(ViewLocations_16x16)
                ImageList_16x16.Images.Add(ViewEventLog_16x16)
                ImageList_16x16.Images.Add(ViewDatabase_16x16)
                ImageList_16x16.Images.Add(ViewAdminOptions_16x16)
                ImageList_16x16.Images.Add(ViewAlarmTriggers_16x16)
                ImageList_16x16.Images.Add(ViewAlarmLog_16x16)
                ImageList_16x16.Images.Add(ViewAlarmsUnacked_16x16)
                ImageList_16x16.Images.Add(ViewRealTimeStatusOptions_16x16)
                ImageList_16x16.Images.Add(ViewRealTimeStatusDataSets_16x16)
                ImageList_16x16.Images.Add(ViewRealTimeStatusAlarmGroups_16x16)
                ImageList_16x16.Images.Add(ViewMap_16x16)
                ImageList_16x16.Images.Add(ViewMaps_16x16)

                ' Same depth setting and same order as the 16x16 list, only at 32x32.
                ImageList_32x32.ColorDepth = ColorDepth.Depth32Bit
                ImageList_32x32.ImageSize = New Size(32, 32)
                ImageList_32x32.Images.Add(Home_32x32)
                ImageList_32x32.Images.Add(ViewDownload_32x32)
                ImageList_32x32.Images.Add(ViewRealTimeDataCollection_32x32)
                ImageList_32x32.Images.Add(ViewGraph_32x32)
                ImageList_32x32.Images.Add(ViewGraphs_32x32)
                ImageList_32x32.Images.Add(ViewDataTable_32x32)
                ImageList_32x32.Images.Add(ViewDataTables_32x32)
                ImageList_32x32.Images.Add(ViewParticlesStdReport_32x32)
                ImageList_32x32.Images.Add(ViewParticlesStdReports_32x32)
                ImageList_32x32.Images.Add(ViewProperties_32x32)
                ImageList_32x32.Images.Add(ViewUsers_32x32)
                ImageList_32x32.Images.Add(ViewInstruments_32x32)
                ImageList_32x32.Images.Add(ViewLocations_32x32)
                ImageList_32x32.Images.Add(ViewEventLog_32x32)
                ImageList_32x32.Images.Add(ViewDatabase_32x32)
                ImageList_32x32.Images.Add(ViewAdminOptions_32x32)
                ImageList_32x32.Images.Add(ViewAlarmTriggers_32x32)
                ImageList_32x32.Images.Add(ViewAlarmLog_32x32)
                ImageList_32x32.Images.Add(ViewAlarmsUnacked_32x32)
                ImageList_32x32.Images.Add(ViewRealTimeStatusOptions_32x32)
                ImageList_32x32.Images.Add(ViewRealTimeStatusDataSets_32x32)
                ImageList_32x32.Images.Add(ViewRealTimeStatusAlarmGroups_32x32)
                ImageList_32x32.Images.Add(ViewMap_32x32)
                ImageList_32x32.Images.Add(ViewMaps_32x32)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Checks the types in turn and returns at the first match. TypeOf also matches subclasses,
        ''' so a type derived from ConfigGraph gets ImageIndex.Graph. A null argument throws
        ''' ArgumentNullException, and a type not listed here throws InvalidOperationException.
        ''' </summary>
        Public Shared Function GetImageIndexFor(config As Core.Config) As Integer
            If config Is Nothing Then Throw New ArgumentNullException(NameOf(config))
            If TypeOf config Is Bribelio.DortaTra.Service.Graphs.ConfigGraph Then
                Return ImageIndex.Graph
            ElseIf TypeOf config Is Bribelio.DortaTra.Service.DataTables.ConfigDataTable Then
                Return ImageIndex.DataTable
            ElseIf TypeOf config Is Bribelio.DortaTra.Service.ParticleStandards.ConfigStdReport Then
                Return ImageIndex.ParticleStdReport
            ElseIf TypeOf config Is Bribelio.DortaTra.Service.Maps.ConfigMap Then
                Return ImageIndex.Map
            Else
                ' Only the singular constants Graph, DataTable, ParticleStdReport and Map can come
                ' from this method.
                Throw New InvalidOperationException("Image index for given configuration not found.")
            End If
        End Function
    End Class
End Namespace
