' Places a web camera on a map as a configuration item that stores its own name and address rather
' than referring to another record. Both values pass through setters that turn Nothing into an
' empty string, cut anything longer than 255 characters and flag the item as modified only on a
' real change. The constructor goes through these setters too. GetParam1 and GetParam2 carry the
' name and the address. LogChanges reports name, address and position changes as separate entries,
' and the shared GetFromCollection finds a camera in a ConfigMapItemCollection by exact name.
Imports DortaTra.Core
Imports DortaTra.Database

Namespace Maps
Public Class ConfigMapItemWebCam
    Inherits ConfigMapItem

#Region "Constants"
    Public Const ItemTypeShared As String = "WebCam"
#End Region

#Region "Member Variables"
    Private m_sWebCamUrl As String
    ''' <summary>
    ''' Starts as an empty string because the WebCamName setter calls Equals on this field before
    ''' anything else assigns it.
    ''' </summary>
    Private m_sName As String = String.Empty
#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(String.Empty, String.Empty)
    End Sub

    Public Sub New(sName As String, sWebCamUrl As String)
        MyBase.new()

        ' A non-empty name passed here already sets WasModified, because the setter sees a change
        ' from the empty starting value. New() passes two empty strings and leaves the flag alone.
        WebCamName = sName

        ' Must be filled before the setter runs, because the setter calls Equals on the current
        ' value and a Nothing field would throw.
        m_sWebCamUrl = String.Empty
        WebCamUrl = sWebCamUrl
    End Sub
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property Name As String
        Get
            Return m_sName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Property WebCamName As String
        Get
            Return m_sName
        End Get

        Set(value As String)
            If value Is Nothing Then
                value = String.Empty
            ElseIf value.Length > 255 Then
                ' Example: a 300-character value keeps only its first 255 characters.
                value = value.Substring(0, 255)
            End If

            ' String.Equals is ordinal and case-sensitive, so a change in letter case alone counts
            ' as a modification.
            If m_sName.Equals(value) = False Then
                m_sName = value
                WasModified = True
            End If
        End Set
    End Property

    Public Property WebCamUrl As String
        Get
            Return m_sWebCamUrl
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = String.Empty
            ElseIf value.Length > 255 Then
                value = value.Substring(0, 255)
            End If

            ' The same rule as for the name applies: only a different value, after truncation,
            ' flags the item.
            If m_sWebCamUrl.Equals(value) = False Then
                m_sWebCamUrl = value
                WasModified = True
            End If
        End Set
    End Property
#End Region

#Region "IConfigMapItem Implementation"
    Public Overrides ReadOnly Property ItemType As String
        Get
            Return ItemTypeShared
        End Get
    End Property

    Public Overrides Function GetParam1() As String
        ' The name and the address are this item's two parameters; no other record number
        ' identifies the camera.
        Return m_sName
    End Function

    Public Overrides Function GetParam2() As String
        Return m_sWebCamUrl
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
        sText = Strings.LogMapItemWebcamAdded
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
        sText = Strings.LogMapItemWebcamRemoved
        sText = String.Format(sText, Name, sMapName)

        ' (1) Log our messages
        Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
    End Sub

    Public Overrides Sub LogChanges(sMapName As String, cfgMapItemOld As ConfigMapItem)
        Dim sText As String
        Dim cfgMapItemWebCam As ConfigMapItemWebCam

        If sMapName Is Nothing = True Then
            Return
        ElseIf cfgMapItemOld Is Nothing = True Then
            Return
        ElseIf sMapName.Length <= 0 Then
            Return
        End If

        ' (1) Ensure the map item's are the same type
        If cfgMapItemOld.ID.Equals(ID) = False Then
            Return
        Else
            ' The cast comes after the ID check and expects an item with the same ID to be a web
            ' camera; any other type throws InvalidCastException here.
            cfgMapItemWebCam = CType(cfgMapItemOld, ConfigMapItemWebCam)
        End If

        ' (2) Check for name changes
        If Name.Equals(cfgMapItemOld.Name) = False Then
            ' (3) Format our message
            sText = Strings.LogMapItemWebcamNameChanged
            ' The old name comes first, then the new name, then the map name.
            sText = String.Format(sText, cfgMapItemOld.Name, Name, sMapName)

            ' (4) Log our messages
            Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
        End If

        ' (5) Check for url changes
        If WebCamUrl.Equals(cfgMapItemWebCam.WebCamUrl) = False Then
            ' (6) Format our message
            sText = Strings.LogMapItemWebcamUrlChanged
            ' Each changed aspect gets its own log entry, so a rename combined with a move yields
            ' two entries.
            sText = String.Format(sText, Name, cfgMapItemWebCam.WebCamUrl, WebCamUrl, sMapName)

            ' (7) Log our messages
            Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
        End If

        ' (8) Check for location changes
        If Point.Equals(cfgMapItemOld.Point) = False Then
            ' (9) Format our message
            sText = Strings.LogMapItemWebcamPositionChanged
            ' Coordinates are scaled by 100 with two decimals, so an X of 0.25 prints as 25.00.
            ' The old coordinates come before the new ones.
            sText = String.Format(sText, Name, (cfgMapItemOld.Point.X * 100.0F).ToString("0.00"), (cfgMapItemOld.Point.Y * 100.0F).ToString("0.00"), (Point.X * 100.0F).ToString("0.00"), (Point.Y * 100.0F).ToString("0.00"), sMapName)

            ' (10) Log our messages
            Database.LogServices.Write(Logging.LogEntryType.Modify, sText, False)
        End If
    End Sub
#End Region

#Region "Shared Methods"
    Public Shared Function GetFromCollection(colItems As ConfigMapItemCollection, sName As String) As ConfigMapItemWebCam
        ' (0) Validate our parameter
        If colItems Is Nothing = True Then
            Return Nothing
        End If

        ' (1) Loop through our items
        For Each cfgItem As ConfigMapItem In colItems
            Dim cfgThis As ConfigMapItemWebCam

            ' (2) Cast our item
            If cfgItem Is Nothing = True Then
                Continue For
            ElseIf cfgItem.ItemType.Equals(ItemTypeShared) = False Then
                Continue For
            Else
                ' The ItemType check guards this cast.
                cfgThis = CType(cfgItem, ConfigMapItemWebCam)
            End If

            ' (3) Check for our WebCam
            If cfgThis.Name.Equals(sName) = True Then
                ' The name match is exact and case-sensitive, and a Nothing sName never matches,
                ' so that search returns Nothing. The first match in enumeration order wins.
                Return cfgThis
            End If
        Next

        ' (#) Return failure
        Return Nothing
    End Function
#End Region
End Class
End Namespace
