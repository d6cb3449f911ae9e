Namespace Viewing
''' <summary>
''' A view within a MDI environment.
''' </summary>
Public Interface IFormView
    ''' <summary>
    ''' Command update notification.
    ''' </summary>
    Event UpdateCommand As EventHandler(Of EventArgsViewCommand)

    ''' <summary>
    ''' Reports the view form.
    ''' </summary>
    ReadOnly Property Form() As Form

    ''' <summary>
    ''' Reports the view task panel.
    ''' </summary>
    ReadOnly Property TaskPanel() As IFormPanel

    ''' <summary>
    ''' Reports the view controller.
    ''' </summary>
    ReadOnly Property Controller() As ViewController
End Interface

''' <summary>
''' Parameters associated with view command updates.
''' </summary>
Public Enum ViewCommandType
    ''' <summary>
    ''' New is bracketed because it is a Visual Basic keyword; explicit values keep each number
    ''' fixed if members are reordered.
    ''' </summary>
    [New] = 0
    Setup = 1
    Delete = 2
    SaveAs = 3
    Print = 4
    PrintPreview = 5
End Enum
End Namespace
