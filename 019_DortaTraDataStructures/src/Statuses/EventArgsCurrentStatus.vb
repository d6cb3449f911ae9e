Imports DortaTra.Core

Namespace Statuses
  ''' <summary>
  ''' A class that adds code to handle related event args.
  ''' </summary>
  Public Class EventArgsCurrentStatus : Inherits EventArgs

#Region " Fields "

    ''' <summary>
    ''' Set once in the constructor and never changed afterwards.
    ''' </summary>
    Private m_status As CurrentStatus

#End Region 'Fields

#Region " Constructor "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="status">Modified status.</param>
    Public Sub New(ByVal status As CurrentStatus)
      ' Rejecting Nothing here means handlers can read Status without a null check.
      If IsNothing(status) Then
        Throw New ArgumentNullException("status")
      End If

      m_status = status
    End Sub

#End Region 'Constructor

#Region " Properties "

    Public ReadOnly Property Status() As CurrentStatus
      Get
        Return m_status
      End Get
    End Property

#End Region 'Properties

  End Class 'EventArgsCurrentStatus
End Namespace
