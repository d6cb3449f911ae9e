' Defines a map item as a base class with an ID, a map reference and a position and size in
' doubles, plus one concrete item that shows an alarm group. Each setter sets WasModified only
' when the value changes. Equality compares ID only, so a copy edited elsewhere still matches its
' original. Each subclass supplies its own type tag, two text parameters and log messages. The
' alarm group item looks up its display name from the alarm services each time Name is read. Its
' log methods write to the database log service whenever they are given a non-empty map name.
Option Explicit On
Option Strict On
Option Infer Off

Imports DortaTra.Core

Namespace Maps
''' <summary>
''' Configuration for an Item to be displayed on a MAP
''' </summary>
Public MustInherit Class ConfigMapItem
    Inherits Config

#Region "Constants"

    ''' <summary>
    ''' A ReadOnly instance field rather than a Const, because a Guid value cannot be a constant.
    ''' </summary>
    Public ReadOnly InvalidID As Guid = Guid.Empty
    Public Const MaxParamLength As Integer = 255

#End Region


#Region "Member Variables"

    ''' <summary>
    ''' Each new instance gets a fresh random ID, so two items are equal only when an ID has been
    ''' copied or set explicitly.
    ''' </summary>
    Protected m_guidMapItemID As Guid = Guid.NewGuid()
    Protected m_iMapID As Integer = ConfigMap.InvalidID '... to which map does this item belong?
    Protected m_dPositionX As Double = 0.0 '... X position on the map (meters)
    Protected m_dPositionY As Double = 0.0 '... Y position on the map (meters)
    Protected m_dWidth As Double = 0.0 '... Width of item on the map (if applicable - not used with all icons)
    Protected m_dHeight As Double = 0.0 '... Height of item on the map (if applicable - not used with all icons)


#End Region


#Region "Properties"

    Public MustOverride ReadOnly Property Name As String
    Public MustOverride ReadOnly Property ItemType As String

    Public MustOverride Function GetParam1() As String
    Public MustOverride Function GetParam2() As String

    Public Property ID As Guid
        Get
            Return m_guidMapItemID
        End Get
        Set(value As Guid)
            If Not m_guidMapItemID.Equals(value) Then
                m_guidMapItemID = value
                WasModified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' MAP to which this item belongs
    ''' </summary>
    Public Property MapID As Integer
        Get
            Return m_iMapID
        End Get
        Set(value As Integer)
            If m_iMapID <> value Then
                m_iMapID = value
                WasModified = True
            End If
        End Set
    End Property

    Public Property Point As System.Drawing.PointF
        Get
            ' The doubles are narrowed to Single, so Point can lose precision that PositionX and
            ' PositionY keep.
            Return New System.Drawing.PointF(CSng(m_dPositionX), CSng(m_dPositionY))
        End Get
        Set(value As System.Drawing.PointF)
            ' The Single is widened back to Double before the comparison. Example: with PositionX
            ' 1.23456789, assigning the Point just read writes the rounded Single value and sets
            ' WasModified even though nothing was moved.
            If m_dPositionX <> value.X Then
                m_dPositionX = value.X
                WasModified = True
            End If

            If m_dPositionY <> value.Y Then
                m_dPositionY = value.Y
                WasModified = True
            End If
        End Set
    End Property

    Public Property PositionX As Double
        Get
            Return m_dPositionX
        End Get
        Set(value As Double)
            If m_dPositionX <> value Then
                m_dPositionX = value
                WasModified = True
            End If
        End Set
    End Property

    Public Property PositionY As Double
        Get
            Return m_dPositionY
        End Get
        Set(value As Double)
            If m_dPositionY <> value Then
                m_dPositionY = value
                WasModified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Width of item on the map (if applicable - not used with all icons). Value in meters.
    ''' </summary>
    Public Property Width As Double
        Get
            Return m_dWidth
        End Get
        Set(value As Double)
            If m_dWidth <> value Then
                m_dWidth = value
                WasModified = True
            End If
        End Set
    End Property

    Public Property Height As Double
        Get
            Return m_dHeight
        End Get
        Set(value As Double)
            If m_dHeight <> value Then
                m_dHeight = value
                WasModified = True
            End If
        End Set
    End Property

    Public Overridable Function IsValid() As Boolean
        Return True
    End Function

#End Region


#Region "Operator Overrides"

    ''' <summary>
    ''' Items are equal when their IDs match, whatever their position, size or type.
    ''' </summary>
    Public Overloads Function Equals(ByVal cfg As ConfigMapItem) As Boolean
        If cfg Is Nothing Then
            Return False
        End If

        Return ID.Equals(cfg.ID)
    End Function

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf TypeOf (obj) Is ConfigMapItem Then
            ' Hands on to the typed overload above, so both routes give the same result.
            Return Equals(CType(obj, ConfigMapItem))
        Else
            Return False
        End If
    End Function

#End Region


    Public MustOverride Sub LogAdd(ByVal sMapName As String)
    Public MustOverride Sub LogRemove(ByVal sMapName As String)
    Public MustOverride Sub LogChanges(ByVal sMapName As String, ByVal cfgMapItemOld As ConfigMapItem)

End Class

#Region "Specific Map Items"

''' <summary>
''' Configuration for an Item "Alarm Group" to be displayed on a MAP
''' </summary>
Public Class ConfigMapItemAlarmGroup
    Inherits ConfigMapItem

#Region "Constants"

    Public Const ItemTypeShared As String = "AlarmGroup"

#End Region


#Region "Member Variables"

    Private m_iAlarmGroupId As Integer

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Starts with alarm group ID -1 until AlarmGroupID is set.
    ''' </summary>
    Public Sub New()
        Me.New(ConfigMap.InvalidID)
    End Sub

    Public Sub New(ByVal iAlarmGroupId As Integer)
        m_iAlarmGroupId = iAlarmGroupId
    End Sub

#End Region


#Region "Properties"

    Public Overrides ReadOnly Property Name As String
        Get
            ' Looked up on every read, so the name follows the current trigger. An ID with no
            ' matching trigger gives an empty string.
            Dim cfgAlarmGroup As Global.DortaTra.DataStructures.Alarming.ConfigAlarmTrigger = Global.DortaTra.Database.Alarming.AlarmServices.AlarmTriggers(m_iAlarmGroupId)
            If cfgAlarmGroup Is Nothing Then
                Return String.Empty
            End If

            Return cfgAlarmGroup.Name
        End Get
    End Property

    Public Overloads Overrides Function ToString() As String
        Return Name
    End Function

    Public Property AlarmGroupID As Integer
        Get
            Return m_iAlarmGroupId
        End Get
        Set(value As Integer)
            If m_iAlarmGroupId <> value Then
                m_iAlarmGroupId = value
                WasModified = True
            End If
        End Set
    End Property

    Public Overloads Overrides Function IsValid() As Boolean
        Return True
    End Function

    Public ReadOnly Overrides Property ItemType As String
        Get
            Return ItemTypeShared
        End Get
    End Property

    ''' <summary>
    ''' Example: alarm group 12 gives "12"; this item type has no second parameter.
    ''' </summary>
    Public Overrides Function GetParam1() As String
        Return m_iAlarmGroupId.ToString
    End Function

    Public Overrides Function GetParam2() As String
        Return String.Empty
    End Function

#End Region


    Public Overrides Sub LogAdd(ByVal sMapName As String)
        ' Nothing is logged without a map name, because the message needs one.
        If sMapName Is Nothing OrElse sMapName.Length <= 0 Then
            Exit Sub
        End If

        Dim sMessage As String = Global.DortaTra.Core.Strings.LogMapItemAlarmGroupAdded
        sMessage = String.Format(sMessage, Name, sMapName)
        Global.DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMessage, False)
    End Sub

    Public Overloads Overrides Sub LogRemove(ByVal sMapName As String)
        If sMapName Is Nothing OrElse sMapName.Length <= 0 Then
            Exit Sub
        End If

        Dim sMessage As String = Global.DortaTra.Core.Strings.LogMapItemAlarmGroupRemoved
        sMessage = String.Format(sMessage, Name, sMapName)
        Global.DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMessage, False)
    End Sub

    Public Overrides Sub LogChanges(ByVal sMapName As String, ByVal cfgMapItemOld As ConfigMapItem)
        If sMapName Is Nothing OrElse cfgMapItemOld Is Nothing OrElse sMapName.Length <= 0 Then
            Exit Sub
        End If

        ' Only compares two states of the same item; old settings with another ID are ignored.
        If Not cfgMapItemOld.ID.Equals(ID) Then
            Exit Sub
        End If

        ' Only a position change is logged; changes to width, height or alarm group write nothing.
        If Not Me.Point.Equals(cfgMapItemOld.Point) Then
            Dim sMessage As String = Global.DortaTra.Core.Strings.LogMapItemAlarmGroupPositionChanged
            ' Each coordinate is multiplied by 100 and shown with two decimals, e.g. X 1.5 becomes
            ' "150.00". The arguments fill placeholders {0} to {5}: name, old X, old Y, new X, new
            ' Y, map name.
            sMessage = String.Format(sMessage, Name,
                                     CSng(cfgMapItemOld.Point.X * 100).ToString("0.00"), CSng(cfgMapItemOld.Point.Y * 100).ToString("0.00"),
                                     CSng(Me.Point.X * 100).ToString("0.00"), CSng(Me.Point.Y * 100).ToString("0.00"), sMapName)
            Global.DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.Modify, sMessage, False)
        End If
    End Sub


    Public Shared Function GetFromCollection(ByVal colItems As ConfigMapItemCollection, ByVal iAlarmGroupID As Integer) As ConfigMapItemAlarmGroup
        If colItems Is Nothing Then
            Return Nothing
        End If

        Dim mapItemAlarmGroup As ConfigMapItemAlarmGroup
        For Each mapItem As ConfigMapItem In colItems
            ' Items are matched on their ItemType text before the cast, so other item types are
            ' never cast here.
            If mapItem IsNot Nothing AndAlso mapItem.ItemType.Equals(ItemTypeShared) Then
                mapItemAlarmGroup = CType(mapItem, ConfigMapItemAlarmGroup)
                ' Returns the first match; Nothing means the alarm group is not on this list.
                If mapItemAlarmGroup.AlarmGroupID = iAlarmGroupID Then
                    Return mapItemAlarmGroup
                End If
            End If
        Next

        Return Nothing
    End Function

End Class

#End Region

End Namespace
