' Routes the database layer's error and information events to message boxes and exposes the
' auto-maintenance controller instance. The shared constructor attaches both handlers once, on
' first use of any shared member such as Initialize or AutoMaintenance, so events raised before
' that are not shown.
Imports DortaTra.Core
Imports DortaTra.Database.Database
Imports DortaTra.WinForms

Namespace Database
    Public Class DatabaseWindowServices
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The private instance constructor means no instance can trigger this, so only shared
        ''' member access runs it.
        ''' </summary>
        Shared Sub New()
            AddHandler DatabaseServices.ErrorOccurred, AddressOf DatabaseServices_ErrorOccurred
            AddHandler DatabaseServices.SendingMessage, AddressOf DatabaseServices_SendingMessage
        End Sub

        Public Shared Sub Initialize()
            AutoMaintenance.Reset()
        End Sub

        Public Shared ReadOnly Property AutoMaintenance() As AutoMaintenanceController
            Get
                Return AutoMaintenanceController.Instance
            End Get
        End Property

#Region "Handlers"
        Private Shared Sub DatabaseServices_ErrorOccurred(sender As Object, e As EventArgsDatabaseError)
            If e Is Nothing Then Return
            ' Clears the event's throw flag before showing the error, so the raiser is told not to
            ' throw for this error.
            e.ThrowExceptionEnabled = False
            MessageBox.Show(e.Message, MessageBoxType.ERROR)
        End Sub

        Private Shared Sub DatabaseServices_SendingMessage(sender As Object, e As EventArgsDatabaseMessage)
            If e Is Nothing Then Return
            MessageBox.Show(e.Message, MessageBoxType.INFORMATION)
        End Sub
#End Region
    End Class
End Namespace
