Namespace Viewing
''' <summary>
''' A panel that may be displayed within a MDI window.
''' </summary>
Public Interface IFormPanel
    ''' <summary>
    ''' Reports the panel form.
    ''' </summary>
    ReadOnly Property Form() As Form
End Interface
End Namespace
