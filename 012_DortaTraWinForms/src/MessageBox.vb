' Wraps the Windows Forms message box so callers pass one MessageBoxType and get a matching title,
' button set and icon. Many enum members are aliases that share the numeric value of one of eleven
' base members. The three lookup functions therefore only need cases for the base members, and
' every alias lands in the same branch. Overloads that take a title, buttons or an icon override
' the derived choice for that part only.
Imports DortaTra.Core

Public Enum MessageBoxType
    Confirm
    Question
    YesNoCancel
    Info
    Success
    Warning
    WarningYesNo
    Err
    ErrConfig
    ErrCritical
    ErrInternal

    ' Names the callers use, joined to the member of the same meaning
    [Error] = Err
    ErrorMessage = Err
    ERROR_OK = Err
    MessageBoxError = Err
    ExclaimError = Err
    Failed = Err
    [Stop] = Err
    Exclamation = Warning
    MessageBoxExclamation = Warning
    ExclaimWarning = Warning
    WarningMessage = Warning
    WarningOKCancel = Warning
    Critical = ErrCritical
    CriticalMessage = ErrCritical
    Exception = ErrInternal
    Exceptional = ErrInternal
    Information = Info
    INFORMATION_OK = Info
    YesNo = Question
    YesNo_DefaultNo = Question
    OKCancel = Question ' its callers ask "OK to delete?" and test for Yes
    ExclaimQuestion = WarningYesNo
    MessageBoxYesNoExclamation = WarningYesNo
End Enum

''' <summary>
''' This class has the same name as the framework class, so calls to the framework box below use its
''' full name to avoid resolving to these overloads.
''' </summary>
Public Class MessageBox
    Private Sub New()
        ' Do not allow this class to be constructed.
    End Sub

    ''' <summary>
    ''' Derives buttons and icon here, and the title in the four-argument overload. Example: Failed
    ''' equals Err, so it shows the error title, an OK button and the exclamation icon.
    ''' </summary>
    Public Shared Function Show(ByVal sText As String, ByVal iType As MessageBoxType) As DialogResult
        Return Show(sText, iType, GetButtons(iType), GetIcon(iType))
    End Function

    ''' <summary>
    ''' The caller's title replaces GetTitle; buttons and icon still follow iType.
    ''' </summary>
    Public Shared Function Show(ByVal sText As String, ByVal sTitle As String, ByVal iType As MessageBoxType) As DialogResult
        Return System.Windows.Forms.MessageBox.Show(sText, sTitle, GetButtons(iType), GetIcon(iType))
    End Function

    Public Shared Function Show(ByVal sText As String, ByVal iType As MessageBoxType, ByVal iButtons As MessageBoxButtons) As DialogResult
        Return Show(sText, iType, iButtons, GetIcon(iType))
    End Function

    Public Shared Function Show(ByVal sText As String, ByVal iType As MessageBoxType, ByVal iButtons As MessageBoxButtons, ByVal iIcon As MessageBoxIcon) As DialogResult
        Return System.Windows.Forms.MessageBox.Show(sText, GetTitle(iType), iButtons, iIcon)
    End Function

    Public Shared Function Show(ByVal sText As String, ByVal sTitle As String, ByVal iButtons As MessageBoxButtons, ByVal iIcon As MessageBoxIcon) As DialogResult
        Return System.Windows.Forms.MessageBox.Show(sText, sTitle, iButtons, iIcon)
    End Function

    Private Shared Function GetTitle(ByVal iType As MessageBoxType) As String
        Select Case iType
            Case MessageBoxType.Confirm : Return Core.Strings.MessageTitleConfirm
            Case MessageBoxType.Question, MessageBoxType.YesNoCancel : Return Core.Strings.MessageTitleQuestion
            Case MessageBoxType.Info : Return Core.Strings.MessageTitleInfo
            Case MessageBoxType.Success : Return Core.Strings.MessageTitleSuccess
            Case MessageBoxType.Warning, MessageBoxType.WarningYesNo : Return Core.Strings.MessageTitleWarning
            Case MessageBoxType.Err : Return Core.Strings.MessageTitleError
            Case MessageBoxType.ErrConfig : Return Core.Strings.MessageTitleConfigError
            Case MessageBoxType.ErrCritical : Return Core.Strings.MessageTitleCriticalError
            Case MessageBoxType.ErrInternal : Return Core.Strings.MessageTitleInternalError
            ' Every base member has a case, so this branch is reached only by a value cast from an
            ' integer outside the enum, which falls back to the product name.
            Case Else : Return Application.ProductName
        End Select
    End Function

    Private Shared Function GetButtons(ByVal iType As MessageBoxType) As MessageBoxButtons
        Select Case iType
            Case MessageBoxType.Confirm : Return MessageBoxButtons.OKCancel
            Case MessageBoxType.Question, MessageBoxType.WarningYesNo : Return MessageBoxButtons.YesNo
            Case MessageBoxType.YesNoCancel : Return MessageBoxButtons.YesNoCancel
            ' Info, Success, Warning and the four error types show only an OK button.
            Case Else : Return MessageBoxButtons.OK
        End Select
    End Function

    Private Shared Function GetIcon(ByVal iType As MessageBoxType) As MessageBoxIcon
        Select Case iType
            Case MessageBoxType.Confirm, MessageBoxType.Question, MessageBoxType.YesNoCancel, MessageBoxType.WarningYesNo : Return MessageBoxIcon.Question
            Case MessageBoxType.Info, MessageBoxType.Success : Return MessageBoxIcon.Information
            Case MessageBoxType.Warning : Return MessageBoxIcon.Warning
            ' Ordinary and configuration errors use the exclamation icon; critical and internal
            ' errors use the error icon.
            Case MessageBoxType.Err, MessageBoxType.ErrConfig : Return MessageBoxIcon.Exclamation
            Case MessageBoxType.ErrCritical, MessageBoxType.ErrInternal : Return MessageBoxIcon.Error
            Case Else : Return MessageBoxIcon.None
        End Select
    End Function
End Class
