Namespace Statuses
    Public MustInherit Class CurrentCompositeStateStatus : Inherits CurrentStatus

#Region "Private Data ------------------------ ---------------------------------------"
        Protected WithEvents m_allStateStatuses As CurrentStateStatusSet
        ''' <summary>
        ''' While True, update events are held back and recorded in m_wereStatesUpdated.
        ''' </summary>
        Private m_isBeingUpdated As Boolean
        Private m_wereStatesUpdated As Boolean
#End Region

#Region "Constructors  ----------------------- ---------------------------------------"
        Public Sub New(ByVal cfgStatus as ConfigStatus)
            MyBase.New(cfgStatus)

            m_allStateStatuses = New CurrentStateStatusSet()
            m_isBeingUpdated = false
            m_wereStatesUpdated = false
        End Sub
#End Region

#Region "Access to Data  --------------------- ---------------------------------------"
        ''' <summary>Gets set of sub state statuses under this top status.</summary>
        Public ReadOnly Property AllStates() As CurrentStateStatusSet
            Get
                Return(m_allStateStatuses)
            End Get
        End Property
#End Region

#Region "Update Control  --------------------- ---------------------------------------"
        ''' <summary>Begin update of all states (do not raise events until completed update).</summary>
        Protected Sub BeginUpdate()
            ' Calls are not counted and do not nest: a single EndUpdate ends the batch.
            m_isBeingUpdated = true
        End Sub

        ''' <summary>End update of all states (raise events now).</summary>
        Protected Sub EndUpdate()
            ' Cleared before raising, so the call below reaches the base class. Any number of
            ' updates during a batch yields one event; no updates yields none.
            m_isBeingUpdated = false
            If(m_wereStatesUpdated) Then
                m_wereStatesUpdated = false
                OnUpdatedStatus()
            End If
        End Sub

        ''' <summary>Determines if we are updating all states.</summary>
        Public Function IsBeingUpdated() As Boolean
            Return(m_isBeingUpdated)
        End Function

        ''' <summary>Raises the update status event when status is updated.</summary>
        Protected Overrides Sub OnUpdatedStatus()
            If(m_isBeingUpdated) Then
                m_wereStatesUpdated = true
            Else
                MyBase.OnUpdatedStatus()
            End If
        End Sub
#End Region

#Region "Event Handlers  --------------- ---------------------------------------"
        ''' <summary>
        ''' Child state changes go through OnUpdatedStatus, so they are held back during a batch
        ''' too.
        ''' </summary>
        Private Sub m_allStateStatuses_UpdatedStatus(ByVal sender As Object, ByVal e As EventArgsCurrentStatus) Handles m_allStateStatuses.UpdatedStatus
            OnUpdatedStatus()
        End Sub
#End Region

    End Class
End Namespace
