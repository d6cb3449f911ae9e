' Holds one map's settings and the items placed on it, and keeps the two consistent. Setters store
' a value and set WasModified only when it actually changes, and they normalise text first.
' Changing MapID rewrites the MapID of every item already held. The item collection is bound
' WithEvents, so its handlers stamp each item being added with this map's ID. The same handlers
' copy previously saved items that are removed or cleared into RemovedItems, which keeps a record
' of deletions alongside the live item list.
Option Explicit On
Option Strict On
Option Infer Off

Imports DortaTra.Core

Namespace Maps
''' <summary>
''' Configuration of a MAP
''' </summary>
Public Class ConfigMap
    Inherits Config


#Region "Constants"

    ''' <summary>
    ''' MapID sentinel for a map with no assigned ID; new items also start with it.
    ''' </summary>
    Public Const InvalidID As Integer = -1
    Public Const MaxNameLength As Integer = 32
    Public Const MinNameLength As Integer = 1
    ''' <summary>
    ''' Names longer than MaxNameLength are cut in the Name setter.
    ''' </summary>
    Public Const MaxMapItems As Integer = 50

#End Region


#Region "Private Properties"

    Private m_iID As Integer = InvalidID
    Private m_iOwnerID As Integer = InvalidID
    Private m_bIsPublic As Boolean = False
    Private m_sName As String = String.Empty
    Private m_typeMap As MapType = MapTypes.Type2D
    Private m_sBackgroundFile As String = String.Empty
    ''' <summary>
    ''' WithEvents wires the AddingItem, RemovedItem and Clearing handlers below to whichever
    ''' collection this field currently holds.
    ''' </summary>
    Private WithEvents m_colMapItems As ConfigMapItemCollection = New ConfigMapItemCollection()
    ''' <summary>
    ''' Receives saved items taken out of m_colMapItems; items flagged IsNew are never added here.
    ''' </summary>
    Private m_colMapItemsRemoved As ConfigMapItemCollection = New ConfigMapItemCollection()

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Replaces both collection references on the clone with each collection's own Clone result.
    ''' Assigning through the clone's WithEvents field also hooks the clone's handlers to its new
    ''' item collection.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim CfgClone As ConfigMap = CType(MyBase.Clone(), ConfigMap)

        If CfgClone Is Nothing Then
            Return Nothing
        End If

        If m_colMapItems IsNot Nothing Then
            CfgClone.m_colMapItems = CType(m_colMapItems.Clone(), ConfigMapItemCollection)
        End If
        If m_colMapItemsRemoved IsNot Nothing Then
            CfgClone.m_colMapItemsRemoved = CType(m_colMapItemsRemoved.Clone(), ConfigMapItemCollection)
        End If

        Return CfgClone
    End Function

    ''' <summary>
    ''' Copies through the public properties so each setter's normalisation and change check
    ''' applies. A Nothing source leaves this map untouched.
    ''' </summary>
    Public Sub CopyFrom(ByVal cfg As ConfigMap)
        If cfg Is Nothing Then
            Exit Sub
        End If

        Me.MapID = cfg.MapID
        Me.OwnerID = cfg.OwnerID
        Me.IsPublic = cfg.IsPublic
        Me.Name = cfg.Name
        Me.MapType = cfg.MapType
        Me.BackgroundFileName = cfg.BackgroundFileName

        ' The item list goes through the collection's CopyFrom, so this map keeps its own
        ' collection instance and its event wiring.
        If Me.Items IsNot Nothing Then
            Me.Items.CopyFrom(cfg.Items)
        End If
    End Sub

#End Region


#Region "Properties"

    Public Property MapID As Integer
        Get
            Return m_iID
        End Get
        Set(value As Integer)
            ' Assigning the current ID does nothing, so neither WasModified nor the items are
            ' touched.
            If value <> m_iID Then
                m_iID = value
                WasModified = True

                If m_colMapItems IsNot Nothing Then
                    'Keep the MapItems and this map in sync
                    For Each MapItem As ConfigMapItem In m_colMapItems
                        If MapItem IsNot Nothing Then
                            ' Example: setting MapID to 7 gives every held item MapID 7, and each
                            ' of those items may then mark itself modified.
                            MapItem.MapID = m_iID
                        End If
                    Next
                End If
            End If
        End Set
    End Property

    Public Property OwnerID As Integer
        Get
            Return m_iOwnerID
        End Get
        Set(value As Integer)
            If value <> m_iOwnerID Then
                m_iOwnerID = value
                WasModified = True
            End If
        End Set
    End Property

    Public Property IsPublic As Boolean
        Get
            Return m_bIsPublic
        End Get
        Set(value As Boolean)
            If value <> m_bIsPublic Then
                m_bIsPublic = value
                WasModified = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Map name (use property - value may be adjusted internally to conform to data limitations)
    ''' </summary>
    Public Property Name As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so m_sName.Equals below can never be called on
            ' Nothing.
            If value Is Nothing Then
                value = String.Empty
            Else
                If value.Length > MaxNameLength Then
                    ' Example: a 40-character name keeps its first 32 characters.
                    value = value.Substring(0, MaxNameLength)
                End If
            End If

            If Not m_sName.Equals(value) Then
                m_sName = value
                WasModified = True
            End If
        End Set
    End Property

    Public Overloads Overrides Function ToString() As String
        Return Name
    End Function

    Public Property MapType As MapType
        Get
            Return m_typeMap
        End Get
        Set(value As MapType)
            If Not m_typeMap.Equals(value) Then
                m_typeMap = value
                Me.WasModified = True
            End If
        End Set
    End Property

    Public Property BackgroundFileName As String
        Get
            Return m_sBackgroundFile
        End Get
        Set(value As String)
            ' Nothing becomes an empty string so that the Equals check and callers always get a
            ' non-Nothing file name.
            If value Is Nothing Then
                value = String.Empty
            End If

            If Not m_sBackgroundFile.Equals(value) Then
                m_sBackgroundFile = value
                Me.WasModified = True
            End If
        End Set
    End Property

    Public ReadOnly Property Items As ConfigMapItemCollection
        Get
            Return m_colMapItems
        End Get
    End Property

    Public ReadOnly Property RemovedItems As ConfigMapItemCollection
        Get
            Return m_colMapItemsRemoved
        End Get
    End Property

#End Region


#Region "Events"

    ''' <summary>
    ''' Runs before the collection stores the item, so every item enters the list already carrying
    ''' this map's ID.
    ''' </summary>
    Private Sub m_colMapItems_AddingItem(ByVal sender As Object, ByVal e As EventArgsConfigMapItem) Handles m_colMapItems.AddingItem
        If e Is Nothing OrElse e.MapItem Is Nothing Then
            Exit Sub
        End If

        e.MapItem.MapID = m_iID
    End Sub

    Private Sub m_colMapItems_RemovedItem(ByVal sender As Object, ByVal e As EventArgsConfigMapItem) Handles m_colMapItems.RemovedItem
        ' Items flagged IsNew are skipped; only those that already existed are recorded as
        ' removed.
        If e Is Nothing OrElse m_colMapItemsRemoved Is Nothing OrElse e.MapItem Is Nothing OrElse e.MapItem.IsNew Then
            Exit Sub
        End If

        m_colMapItemsRemoved.Add(e.MapItem)
    End Sub

    ''' <summary>
    ''' Passes each item still held in the collection through the RemovedItem handler, so a clear
    ''' gets the same IsNew filtering as single removals.
    ''' </summary>
    Private Sub m_colMapItems_Clearing(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_colMapItems.Clearing
        If sender IsNot Nothing AndAlso TypeOf (sender) Is ConfigMapItemCollection Then
            Dim colItems As ConfigMapItemCollection = CType(sender, ConfigMapItemCollection)
            For Each cfgMapItem As ConfigMapItem In colItems
                m_colMapItems_RemovedItem(sender, New EventArgsConfigMapItem(cfgMapItem))
            Next
        End If
    End Sub

#End Region

End Class
End Namespace
