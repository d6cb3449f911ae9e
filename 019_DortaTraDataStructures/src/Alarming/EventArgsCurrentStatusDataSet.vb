' Event argument carrying one data set's current status object, so handlers can read its alarm
' status and delay history; it is set once at construction.
Imports System


Namespace Alarming


    Public Class EventArgsCurrentStatusDataSet
        Inherits System.EventArgs


        Private m_statusDataSet As CurrentStatusDataSet

        Public Sub New(ByVal status As CurrentStatusDataSet)
            m_statusDataSet = status
        End Sub

        Public ReadOnly Property CurrentStatus As CurrentStatusDataSet
            Get
                Return m_statusDataSet
            End Get
        End Property

    End Class


End Namespace
