''' <summary>
''' Exposes the dialog's two text boxes as string properties, so callers can prefill the watch ID
''' and description and read back what the user typed.
''' </summary>
Public Class DialogAddNewToWatchlist

    Public Property WatchID() As String
        Get
            Return txtWatchID.Text
        End Get
        Set(ByVal Value As String)
            txtWatchID.Text = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return txtDescription.Text
        End Get
        Set(ByVal Value As String)
            txtDescription.Text = Value
        End Set
    End Property


End Class
