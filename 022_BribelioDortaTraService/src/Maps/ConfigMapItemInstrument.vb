' Places an instrument contact on a map as a configuration item keyed by its contact number, and
' writes its additions, removals and moves to the service log. Its display name is fetched from
' InstrumentContactServices on every read, so it follows whatever that service currently returns
' for the number. Unlike the data set item, it reports itself valid unconditionally. GetParam1
' carries the contact number as text and GetParam2 is empty. The shared GetFromCollection looks
' the item up in a ConfigMapItemCollection by contact number.
Imports DortaTra.Core
Imports DortaTra.Database.Instrumentation
Imports DortaTra.Database

Namespace Maps
Public Class ConfigMapItemInstrument
    Inherits ConfigMapItem

#Region "Constants"
    Public Const ItemTypeShared As String = "Instrument"
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Contact number this item refers to; the parameterless constructor stores -1.
    ''' </summary>
    Private m_iInstrumentContactID As Integer
#End Region

#Region "Constructor"
    Public Sub New()
        Me.New(-1)
    End Sub

    Public Sub New(iInstrumentContactID As Integer)
        MyBase.New()

        m_iInstrumentContactID = iInstrumentContactID
    End Sub
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property Name As String
        Get
            ' Nothing is cached, so each read, including every log message and ToString, calls the
            ' service again.
            Return InstrumentContactServices.GetInstrumentContactName(m_iInstrumentContactID)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Property InstrumentContactID As Integer
        Get
            Return m_iInstrumentContactID
        End Get
        Set(value As Integer)
            ' (0) Validate our value
            If m_iInstrumentContactID <> value Then
                m_iInstrumentContactID = value
                ' Set only when the number actually changes.
                WasModified = True
            End If
        End Set
    End Property
#End Region

#Region "IConfigMapItem Implementation"
    Public Overrides Function IsValid() As Boolean
        ' Reports valid whether or not the contact number still exists.
        Return True
    End Function

    Public Overrides ReadOnly Property ItemType As String
        Get
            Return ItemTypeShared
        End Get
    End Property

    Public Overrides Function GetParam1() As String
        Return m_iInstrumentContactID.ToString
    End Function

    Public Overrides Function GetParam2() As String
        Return String.Empty
    End Function
#End Region

#Region "Logging Support"
    Public Overrides Sub LogAdd(sMapName As String)
        Dim sText As String

        If sMapName Is Nothing = True Then
            Return
        ElseIf sMapName.Length <= 0 Then
            Return
        End If

        ' (0) Format our message
        sText = Strings.LogMapItemInstrumentAdded
        ' The contact name and the map name fill placeholders 0 and 1 of the resource text.
        sText = String.Format(sText, Name, sMapName)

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
        sText = Strings.LogMapItemInstrumentRemoved
        sText = String.Format(sText, Name, sMapName)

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
            ' Different IDs mean different items, so no change is logged.
            Return
        End If

        ' (2) Check for location changes
        If Point.Equals(cfgMapItemOld.Point) = False Then
            ' (3) Format our message
            sText = Strings.LogMapItemInstrumentPositionChanged
            ' Positions are multiplied by 100 and printed with two decimals, with the old X and Y
            ' before the new ones. A Y of 0.5 prints as 50.00.
            sText = String.Format(sText, Name, (cfgMapItemOld.Point.X * 100.0F).ToString("0.00"), (cfgMapItemOld.Point.Y * 100.0F).ToString("0.00"), (Point.X * 100.0F).ToString("0.00"), (Point.Y * 100.0F).ToString("0.00"), sMapName)

            ' (4) Log our messages
            Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
        End If
    End Sub
#End Region

#Region "Shared Methods"
    Public Shared Function GetFromCollection(colItems As ConfigMapItemCollection, iInstrumentContactID As Integer) As ConfigMapItemInstrument
        ' (0) Validate our parameter
        If colItems Is Nothing = True Then
            Return Nothing
        End If

        ' (1) Loop through our items
        For Each cfgItem As ConfigMapItem In colItems
            Dim cfgThis As ConfigMapItemInstrument

            ' (2) Cast our item
            If cfgItem Is Nothing = True Then
                Continue For
            ElseIf cfgItem.ItemType.Equals(ItemTypeShared) = False Then
                Continue For
            Else
                ' Only items whose ItemType reads Instrument reach this cast.
                cfgThis = CType(cfgItem, ConfigMapItemInstrument)
            End If

            ' (3) Check for our Instrument
            If cfgThis.InstrumentContactID = iInstrumentContactID Then
                ' Returns the first match found while enumerating the Hashtable-backed collection,
                ' whose order is not defined.
                Return cfgThis
            End If
        Next

        ' (#) Return failure
        Return Nothing
    End Function
#End Region
End Class
End Namespace
