Imports DortaTra.Database.DataSets
Imports DortaTra.DataStructures.Alarming

Namespace RealTimeStatus
''' <summary>
''' Base for the views that show live data set rows. The Visible, Build, AddDataSet(s) and
''' UpdateDataSet members are declared MustOverride.
''' </summary>
Public MustInherit Class RtStatusDataSetsBaseController

    ''' <summary>
    ''' This event is raised when querying the current data set filter.
    ''' </summary>
    Public Event QueryDataSetFilter As EventHandler(Of EventArgsRtStatusDataSetFilter)

    ''' <summary>
    ''' Gets or sets whether view is visible.
    ''' </summary>
    Public MustOverride Property Visible As Boolean

    ''' <summary>
    ''' Builds this view.
    ''' </summary>
    ''' <param name="colData">current data collection</param>
    Public MustOverride Function Build(colData As CurrentDataCollection) As Boolean

    ''' <summary>
    ''' Adds a new dataset.
    ''' </summary>
    ''' <param name="dataCurrent">current data</param>
    Public MustOverride Function AddDataSet(dataCurrent As CurrentData) As Boolean

    ''' <summary>
    ''' Adds multiple datasets.
    ''' </summary>
    ''' <param name="colData">current data collection</param>
    Public MustOverride Function AddDataSets(colData As CurrentDataCollection) As Boolean

    ''' <summary>
    ''' Updates datasets data.
    ''' </summary>
    ''' <param name="dataCurrent">current data</param>
    ''' <exception cref="Exception">If there is no dataset.</exception>
    Public MustOverride Function UpdateDataSetData(dataCurrent As CurrentData) As Boolean

    ''' <summary>
    ''' Updates datasets status.
    ''' </summary>
    ''' <param name="statusCurrent">current status</param>
    ''' <exception cref="Exception">If there is no dataset.</exception>
    Public MustOverride Function UpdateDataSetStatus(statusCurrent As CurrentStatusDataSet) As Boolean

    ''' <summary>
    ''' Sorts the current rows based upon the updated alarm priorities.
    ''' </summary>
    Public Overridable Sub [Sort]()
    End Sub

    ''' <summary>
    ''' Gets the current data set filter.
    ''' </summary>
    Protected Function GetDataSetFilter() As RtStatusDataSetFilter
        ' Starts from a default filter and lets QueryDataSetFilter handlers fill it in place.
        ' Event handlers run before RaiseEvent returns, so the filter is complete when returned.
        ' With no subscriber it stays the default, which passes every continuous, selectable data
        ' set.
        Dim filter As RtStatusDataSetFilter = New RtStatusDataSetFilter
        RaiseEvent QueryDataSetFilter(Me, New EventArgsRtStatusDataSetFilter(filter))
        Return filter
    End Function
End Class
End Namespace
