' Places a data set on a map as a configuration item identified by a data set number, and writes
' that item's additions, removals and moves to the service log. The displayed name is not stored:
' each read of Name or DataSetName looks the number up in DataSetServices.Items, and IsValid asks
' the same registry whether the number still exists. GetParam1 gives the number as text and
' GetParam2 an empty string. The shared GetFromCollection finds the data set item for a given
' number in a ConfigMapItemCollection.
Imports DortaTra.Core
Imports DortaTra.Database.DataSets
Imports DortaTra.Database
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.Extensions

Namespace Maps
Public Class ConfigMapItemDataSet
    Inherits ConfigMapItem

#Region "Constants"
    Public Const ItemTypeShared As String = "DataSet"
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Data set number this item refers to; the parameterless constructor stores -1.
    ''' </summary>
    Private m_iDataSetID As Integer
#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(-1)
    End Sub

    Public Sub New(iDataSetID As Integer)
        MyBase.New()

        m_iDataSetID = iDataSetID
    End Sub
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property Name As String
        Get
            ' (0) Get our data set name
            Return DataSetName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Property DataSetID As Integer
        Get
            Return m_iDataSetID
        End Get
        Set(value As Integer)
            ' (0) Validate our value
            If m_iDataSetID <> value Then
                m_iDataSetID = value
                ' Only a real change flags the item as modified, so assigning the same number
                ' again leaves WasModified untouched.
                WasModified = True
            End If
        End Set
    End Property

    Public ReadOnly Property DataSetName As String
        Get
            Dim cfgDataSet As ConfigDataSet

            ' (0) Get our dataset
            cfgDataSet = DataSetServices.Items.Item(m_iDataSetID)
            If cfgDataSet Is Nothing = True Then
                ' When the registry has no data set for the number, the name becomes an empty
                ' string instead of a null reference, and Name, ToString and the log messages get
                ' that empty text.
                Return String.Empty
            End If

            ' (2) Return the data set name
            Return cfgDataSet.Name()
        End Get
    End Property
#End Region

#Region "IConfigMapItem Implmentation"
    Public Overrides Function IsValid() As Boolean
        ' Validity is decided by the registry at call time, so an unchanged item turns invalid
        ' once its data set is gone from the registry.
        Return (DataSetServices.Items.ContainsDataSetID(m_iDataSetID) = True)
    End Function

    Public Overrides ReadOnly Property ItemType As String
        Get
            Return ItemTypeShared
        End Get
    End Property

    Public Overrides Function GetParam1() As String
        ' Example: a DataSetID of 42 gives "42", and the default -1 gives "-1".
        Return m_iDataSetID.ToString
    End Function

    Public Overrides Function GetParam2() As String
        Return String.Empty
    End Function
#End Region

#Region "Logging Support"
    Public Overrides Sub LogAdd(sMapName As String)
        Dim sText As String

        If sMapName Is Nothing = True Then
            ' A missing or empty map name skips logging entirely.
            Return
        ElseIf sMapName.Length <= 0 Then
            Return
        End If

        ' (0) Format our message
        sText = Strings.LogMapItemDataSetAdded
        ' The data set name and the map name fill placeholders 0 and 1 of the resource text, in
        ' that order.
        sText = String.Format(sText, DataSetName, sMapName)

        ' (1) Log our messages
        Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
    End Sub

    Public Overrides Sub LogRemove(sMapName As String)
        Dim sText As String

        If sMapName Is Nothing = True Then
            Return
        ElseIf sMapName.Length <= 0 Then
            Return
        End If

        ' (0) Format our message
        sText = Strings.LogMapItemDataSetRemoved
        sText = String.Format(sText, DataSetName, sMapName)

        ' (1) Log our messages
        Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
    End Sub

    Public Overrides Sub LogChanges(sMapName As String, cfgMapItemOld As ConfigMapItem)
        Dim sText As String

        If sMapName Is Nothing = True Then
            Return
        ElseIf cfgMapItemOld Is Nothing = True Then
            Return
        ElseIf sMapName.Length <= 0 Then
            Return
        End If

        ' (1) Ensure the map item's are the same type
        If cfgMapItemOld.ID.Equals(ID) = False Then
            ' Items with different IDs are not two versions of one item, so nothing is compared or
            ' logged.
            Return
        End If

        ' (2) Check for location changes
        If Point.Equals(cfgMapItemOld.Point) = False Then
            ' (3) Format our message
            sText = Strings.LogMapItemDataSetPositionChanged
            ' Coordinates are multiplied by 100 and printed with two decimals, so an X of 0.125
            ' prints as 12.50. The old X and Y come before the new ones, and the map name comes
            ' last.
            sText = String.Format(sText, DataSetName, (cfgMapItemOld.Point.X * 100.0F).ToString("0.00"), (cfgMapItemOld.Point.Y * 100.0F).ToString("0.00"), (Point.X * 100.0F).ToString("0.00"), (Point.Y * 100.0F).ToString("0.00"), sMapName)

            ' (4) Log our messages
            Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
        End If
    End Sub
#End Region

#Region "Shared Methods"
    Public Shared Function GetFromCollection(colItems As ConfigMapItemCollection, iDataSetID As Integer) As ConfigMapItemDataSet
        ' (0) Validate our parameter
        If colItems Is Nothing = True Then
            Return Nothing
        End If

        ' (1) Loop through our items
        For Each cfgItem As ConfigMapItem In colItems
            Dim cfgThis As ConfigMapItemDataSet

            ' (2) Cast our item
            If cfgItem Is Nothing = True Then
                Continue For
            ElseIf cfgItem.ItemType.Equals(ItemTypeShared) = False Then
                Continue For
            Else
                ' The ItemType check runs first, so the cast only touches items that report the
                ' DataSet type.
                cfgThis = CType(cfgItem, ConfigMapItemDataSet)
            End If

            ' (3) Check for our DataSet
            If cfgThis.DataSetID = iDataSetID Then
                ' The first match in enumeration order wins; a Hashtable does not define that
                ' order, so with duplicate numbers the item returned is not fixed.
                Return cfgThis
            End If
        Next

        ' (#) Return failure
        Return Nothing
    End Function
#End Region
End Class
End Namespace
