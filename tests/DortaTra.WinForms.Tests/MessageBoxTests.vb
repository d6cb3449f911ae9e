Imports System.Reflection
Imports DortaTra.WinForms

''' <summary>
''' The buttons, icon and title each MessageBoxType gives, read through the private mapping
''' functions Show uses, so no dialog is shown.
''' </summary>
Public Class MessageBoxTests

    ''' <summary>
    ''' Map looks up a private shared function of the WinForms MessageBox by name and calls it with
    ''' the given type. If the function is renamed or made non-shared, GetMethod returns Nothing and
    ''' the test fails.
    ''' </summary>
    Private Shared Function Map(Of T)(ByVal sFunction As String, ByVal iType As MessageBoxType) As T
        Dim method As MethodInfo = GetType(DortaTra.WinForms.MessageBox).GetMethod(sFunction, BindingFlags.NonPublic Or BindingFlags.Static)
        ' The target is Nothing because the function is shared, and its Object result is cast to
        ' the type the caller asks for.
        Return DirectCast(method.Invoke(Nothing, New Object() {iType}), T)
    End Function

    ''' <summary>
    ''' Stop maps exactly like Error. ExclaimQuestion pairs YesNo buttons with the warning title
    ''' rather than the question title.
    ''' </summary>
    <Theory>
    <InlineData(MessageBoxType.Confirm, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, "MessageTitleConfirm")>
    <InlineData(MessageBoxType.Error, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "MessageTitleError")>
    <InlineData(MessageBoxType.Stop, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "MessageTitleError")>
    <InlineData(MessageBoxType.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Warning, "MessageTitleWarning")>
    <InlineData(MessageBoxType.Critical, MessageBoxButtons.OK, MessageBoxIcon.Error, "MessageTitleCriticalError")>
    <InlineData(MessageBoxType.Exception, MessageBoxButtons.OK, MessageBoxIcon.Error, "MessageTitleInternalError")>
    <InlineData(MessageBoxType.Information, MessageBoxButtons.OK, MessageBoxIcon.Information, "MessageTitleInfo")>
    <InlineData(MessageBoxType.YesNo, MessageBoxButtons.YesNo, MessageBoxIcon.Question, "MessageTitleQuestion")>
    <InlineData(MessageBoxType.ExclaimQuestion, MessageBoxButtons.YesNo, MessageBoxIcon.Question, "MessageTitleWarning")>
    Public Sub TypeGivesButtonsIconAndTitle(ByVal iType As MessageBoxType, ByVal iButtons As MessageBoxButtons, ByVal iIcon As MessageBoxIcon, ByVal sTitleKey As String)
        Assert.Equal(iButtons, Map(Of MessageBoxButtons)("GetButtons", iType))
        Assert.Equal(iIcon, Map(Of MessageBoxIcon)("GetIcon", iType))
        ' The expected title is read from the same resource table by key, so the test still holds
        ' when the text is translated.
        Dim sTitle As String = DortaTra.Core.Strings.ResourceManager.GetString(sTitleKey)
        ' If the key were missing, both sides could be Nothing and the comparison below would pass
        ' without checking anything.
        Assert.False(String.IsNullOrEmpty(sTitle))
        Assert.Equal(sTitle, Map(Of String)("GetTitle", iType))
    End Sub

    <Fact>
    Public Sub OkCancelAsksYesOrNoAsItsCallersExpect()
        ' "OK to delete?" callers go on only when the answer is Yes.
        Assert.Equal(MessageBoxButtons.YesNo, Map(Of MessageBoxButtons)("GetButtons", MessageBoxType.OKCancel))
    End Sub
End Class
