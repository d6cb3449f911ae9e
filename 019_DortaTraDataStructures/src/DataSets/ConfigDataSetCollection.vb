Imports System.Runtime.CompilerServices

Namespace DataSets
''' <summary>
''' A collection of of configuration data set information
''' </summary>
Public Class ConfigDataSetCollection : Inherits BaseConfigDataSetCollection

    ''' <summary>An add item to collection event</summary>
    Public Event AddingItem As EventHandler(Of EventArgsDataSet)

    ''' <summary>An item has been added event</summary>
    Public Event AddedItem As EventHandler(Of EventArgsDataSet)

    ''' <summary>Creates a new empty data set collection</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Adds config data set if it is not already in collection Not Thread Safe</summary>
    ''' <param name="cfgDataSet">the data type</param>
    Public Function Add(ByVal cfgDataSet As ConfigDataSet) As Boolean

        'don't let null or duplicates in
        If cfgDataSet Is Nothing Then Return False
        ' Contains is checked before any event fires, so a null or already present item raises
        ' neither event.
        If Contains(cfgDataSet) = True Then Return False

        Dim eventArgsDataSet As New EventArgsDataSet(cfgDataSet)

        ' Handlers run before the ID check below, so an AddingItem event can be followed by a
        ' False return and no AddedItem.
        RaiseEvent AddingItem(Me, eventArgsDataSet)

        If ContainsDataSetID(cfgDataSet.DataSetID) = True Then
            Return False
        End If
        If ContainsDataSetKey(cfgDataSet.DataSetKey) = True Then
            Return False
        End If

        ' An item only gets here with an ID and a key not yet in the lookups, and it goes into the
        ' list and both lookups together.
        m_listItems.Add(cfgDataSet)
        m_dictionaryItemsByID.Add(cfgDataSet.DataSetID, cfgDataSet)
        m_dictionaryItemsByKey.Add(cfgDataSet.DataSetKey, cfgDataSet)

        ' The same event args object that AddingItem handlers received is passed again here.
        RaiseEvent AddedItem(Me, eventArgsDataSet)
        Return True
    End Function

End Class
End Namespace
