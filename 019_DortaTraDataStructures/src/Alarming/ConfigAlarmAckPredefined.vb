' Defines a predefined alarm acknowledgement message identified by a GUID, and a collection that
' stores these messages in a Hashtable keyed by that GUID. Setters on the message record a change
' through the inherited WasModified flag, but only when the value actually changes. Equality is
' decided by the ID alone. The collection refuses duplicate IDs, raises events around adds and
' after removals, and supports lookup by ID or by case-insensitive message text.
Option Strict On
Option Explicit On

Namespace Alarming
    Public Class ConfigAlarmAckPredefined
        Inherits Core.Config
        Public Const MinMessageLength As Integer = 1
        Public Const MaxMessageLength As Integer = 255

        ''' <summary>
        ''' Each new instance gets a fresh random GUID, so two newly created configs are distinct
        ''' even when their messages match.
        ''' </summary>
        Private m_guidID As Guid = Guid.NewGuid()
        Private m_sMessage As String = String.Empty


        Public Shared ReadOnly InvalidID As New Guid      '  Represents an invalid ID, this is typically 0.
        Public Property ID As Guid
            Get
                Return m_guidID
            End Get
            Set(value As Guid)
                If Not (m_guidID.Equals(value)) Then
                    m_guidID = value
                    Me.WasModified = True
                End If
            End Set
        End Property  '  ID


        Public Property Message As String
            Get
                Return _
                    m_sMessage
            End Get

            Set(value As String)
                ' Nothing is stored as an empty string, and longer text is cut to MaxMessageLength
                ' characters: a 300-character message keeps its first 255. The comparison after
                ' this step is case-sensitive, so a change in case alone marks the config as
                ' modified.
                If (value Is Nothing) Then
                    value = String.Empty
                ElseIf (value.Length > MaxMessageLength) Then
                    value = value.Substring(0, MaxMessageLength)
                End If

                If Not (m_sMessage.Equals(value)) Then
                    m_sMessage = value
                    MyBase.WasModified = True
                End If
            End Set
        End Property  '  Message


        ''' <summary>
        ''' Writes the target's fields directly instead of going through the setters. As a result,
        ''' the target's IsNew and WasModified are copied from this instance rather than set by
        ''' change detection. A Nothing target is ignored.
        ''' </summary>
        Public Sub CopyTo(cfg As ConfigAlarmAckPredefined)
            If (cfg IsNot Nothing) Then
                cfg.m_guidID = m_guidID
                cfg.m_sMessage = m_sMessage

                cfg.IsNew = Me.IsNew
                cfg.WasModified = Me.WasModified
            End If
        End Sub  '  CopyTo

        Public Overloads Function Equals(cfg As ConfigAlarmAckPredefined) _
            As Boolean

            ' Only the ID is compared, so two configs with the same ID but different messages are
            ' equal.
            If (cfg Is Nothing) Then
                Return False
            Else
                Return _
                    (m_guidID.Equals(cfg.ID))
            End If
        End Function  '  Equals


        Public Overrides Function Equals(obj As Object) _
            As Boolean

            If (obj IsNot Nothing) AndAlso
                (TypeOf obj Is ConfigAlarmAckPredefined) Then

                Return Equals(CType(obj, ConfigAlarmAckPredefined))
            Else
                Return False
            End If
        End Function  '  Equals
    End Class  '  ConfigAlarmAckPredefined


    Public Class ConfigAlarmAckPredefinedCollection
        Implements ICollection

        ''' <summary>
        ''' Keys are each config's ID at the moment it was added, and Add and Contains rely on them
        ''' to detect duplicates. Changing a stored config's ID later does not rekey its entry.
        ''' </summary>
        Private m_hashConfigs As New Hashtable(16)


        '
        '   Events...
        '
        Public Event AddingItem As EventHandler(Of EventArgsConfigAlarmAckPredefined)
        Public Event AddedItem As EventHandler(Of EventArgsConfigAlarmAckPredefined)
        Public Event RemovedItem As EventHandler(Of EventArgsConfigAlarmAckPredefined)


        '
        '   Collection modification routines...
        '
        Public Function Add(cfg As ConfigAlarmAckPredefined) _
            As Boolean

            If (m_hashConfigs Is Nothing) OrElse
                (cfg Is Nothing) Then

                Return False
            End If

            ' If this config item is already present exit.
            If Me.Contains(cfg.ID) Then
                Return False
            End If

            ' Add the item...
            Dim e As New EventArgsConfigAlarmAckPredefined(cfg)
            ' AddingItem handlers run before the item is in the table and AddedItem handlers run
            ' after it, and both receive the same event args object.
            RaiseEvent AddingItem(Me, e)
            m_hashConfigs.Add(cfg.ID, cfg)
            RaiseEvent AddedItem(Me, e)

            ' Return success...
            Return True
        End Function  '  Add


        ''' <summary>
        ''' Looks the item up through the default Item property so the removed config can be passed
        ''' to RemovedItem. An unknown ID returns False without raising the event.
        ''' </summary>
        Public Function Remove(guidConfigID As Guid) _
            As Boolean

            Dim cfg As ConfigAlarmAckPredefined

            ' Get this config item...
            cfg = Me(guidConfigID)

            If (cfg Is Nothing) Then
                Return False
            End If


            ' This config item is present in the collection, remove it...
            m_hashConfigs.Remove(guidConfigID)
            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmAckPredefined(cfg))

            ' Return success...
            Return True
        End Function  '  Remove


        '
        '   Collection access properties...
        '
        Default Public ReadOnly Property Item(guidConfigID As Guid) As ConfigAlarmAckPredefined
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return Nothing
                Else
                    ' Hashtable returns Nothing for a missing key, so an absent ID yields Nothing
                    ' instead of an exception.
                    Return CType(m_hashConfigs.Item(guidConfigID), ConfigAlarmAckPredefined)
                End If
            End Get
        End Property  '  Item


        Public Function GetByMessage(sMessage As String) _
            As ConfigAlarmAckPredefined

            Dim cfgCurrent As ConfigAlarmAckPredefined
            If (sMessage Is Nothing) OrElse
                (m_hashConfigs Is Nothing) Then

                Return Nothing
            ElseIf (sMessage.Length <= 0) Then
                Return Nothing
            End If

            ' Loop over every config to find a match...
            sMessage = sMessage.ToLower()
            ' Both sides are lower-cased, so the match ignores case. If several configs match, the
            ' first one met in Hashtable enumeration order is returned, and that order is
            ' unspecified.
            For Each cfgCurrent In Me
                If (cfgCurrent IsNot Nothing) AndAlso
                    (cfgCurrent.Message.ToLower().Equals(sMessage)) Then

                    Return cfgCurrent
                End If
            Next

            ' We did not find a matching config.
            Return Nothing
        End Function  '  GetByMessage


        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return 0
                Else
                    Return m_hashConfigs.Count
                End If
            End Get
        End Property  '  Count


        Public Function Contains(guidConfigID As Guid) _
            As Boolean

            If (m_hashConfigs Is Nothing) Then
                Return False
            Else
                Return m_hashConfigs.Contains(guidConfigID)
            End If
        End Function  '  Contains


        Public Function GetEnumerator() _
            As System.Collections.IEnumerator Implements ICollection.GetEnumerator

            If (m_hashConfigs Is Nothing) Then
                Return Nothing
            Else
                ' Enumerates the stored configs themselves, not key/value pairs, which the For
                ' Each in GetByMessage depends on.
                Return m_hashConfigs.Values.GetEnumerator()
            End If
        End Function  '  GetEnumerator


        '
        '   ICollection Methods
        '
        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
            If (m_hashConfigs IsNot Nothing) Then
                ' Copies only the configs into the target array, starting at iArrayIndex, matching
                ' what GetEnumerator yields.
                m_hashConfigs.Values.CopyTo(array, iArrayIndex)
            End If
        End Sub


        '
        '   ICollection Properties
        '
        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return False
                Else
                    Return m_hashConfigs.IsSynchronized
                End If
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return Nothing
                Else
                    Return m_hashConfigs.SyncRoot
                End If
            End Get
        End Property
    End Class  '  ConfigAlarmAckPredefinedCollection
End Namespace  '  DortaTra.DataStructures.Alarming
