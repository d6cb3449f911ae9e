Imports System.IO
Imports System.Reflection
Imports DortaTra.Client
Imports DortaTra.Client.Viewing
Imports DortaTra.Database.Database

' The client's forms share one UI thread and one open main database at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start path of the client: its switches, the view history and the main window on a new
''' database (run under Xvfb).
''' </summary>
Public Class ShellTests

    ''' <summary>Runs Main with the arguments and returns the text of the message box it shows, which is closed.</summary>
    Private Shared Function MainMessage(ParamArray args() As String) As String
        Dim sText As String = Nothing
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm")
                If f Is Nothing Then Return
                RemoveHandler Application.Idle, h
                ' The message box form keeps its text in a private field.
                sText = String.Join("|", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f))))
                f.Close()
            End Sub
        AddHandler Application.Idle, h
        Main.Main(args)
        RemoveHandler Application.Idle, h
        Return sText
    End Function

    <Fact>
    Public Sub SwitchesShowHelpOrRejectAnUnknownOneBeforeLicensing()
        ' An empty argument is skipped and a leading dash reads as a slash.
        Assert.Contains(DortaTra.Core.Strings.DortaTraClientCommandLineHelp, MainMessage("", "-?"))
        ' Switches are case-insensitive, but the message names the argument as typed.
        Assert.Contains(String.Format(DortaTra.Core.Strings.ErrorInvalidCommandLineArgument, "/Bogus"), MainMessage("/MAXIMIZED", "/Bogus"))
    End Sub

    <Fact>
    Public Sub NavigatorKeepsTenLinksBackAndDropsForwardOnANewLink()
        Dim nav As New ViewLinkNavigator()
        For i As Integer = 0 To 11
            nav.CurrentLink = New ViewLink("view" & i)
        Next
        ' Eleven links were left behind; the oldest one fell out of the back history.
        Assert.Equal(10, nav.BackLinks.Count)

        Assert.True(nav.GoBack())
        Assert.True(nav.GoBack())
        Assert.Equal(New ViewLink("view9"), nav.CurrentLink)
        Assert.Equal(2, nav.ForwardLinks.Count)
        Assert.True(nav.GoForward())
        Assert.Equal(New ViewLink("view10"), nav.CurrentLink)

        ' Going somewhere new discards the forward history, as in a browser.
        nav.CurrentLink = New ViewLink("other")
        Assert.Equal(0, nav.ForwardLinks.Count)
        Assert.False(nav.GoForward())

        ' A link that may not be shown stops GoBack and stays current.
        Dim veto As EventHandler(Of EventArgsViewLinkCanShow) = Sub(s, e) e.CanShow = False
        AddHandler ViewLinkServices.QueryCanInvokeLink, veto
        Try
            Assert.False(nav.GoBack())
            Assert.Equal(New ViewLink("other"), nav.CurrentLink)
        Finally
            RemoveHandler ViewLinkServices.QueryCanInvokeLink, veto
        End Try
    End Sub

    <Fact>
    Public Sub MainWindowLoadsOnANewDatabaseWithItsViews()
        Using db As New NewDatabase()
            Dim frm As New FormMain()
            frm.Show()
            Application.DoEvents()
            Try
                Dim views = DirectCast(GetType(FormMain).GetField("m_colViews", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), FormViewCollection)
                Assert.Equal(24, views.Count)
                ' The home view is shown in the document container at start.
                Dim home = DirectCast(GetType(FormMain).GetField("m_frmViewMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), IFormView)
                Assert.True(home.Form.Visible)
                ' The admin view's links stand side by side under it in the navigation tree.
                Call New ViewLink(GetType(FormViewAdmin)).Invoke()
                Application.DoEvents()
                Assert.Equal(ViewLinkServices.GetViewID(GetType(FormViewAdmin)),
                             ViewLinkServices.Items.GetByViewID(ViewLinkServices.GetViewID(GetType(Security.FormViewUsers))).ParentViewLink.ViewID)
            Finally
                frm.Close()
                frm.Dispose()
            End Try
        End Using
    End Sub
End Class

''' <summary>A temporary copy of empty_main.db3 opened and initialised as Main does, with login off.</summary>
Public Class NewDatabase
    Inherits ClientDatabase

    Public Sub New()
        ' The version comes from the entry assembly, which here is the test runner.
        MyBase.New("shell", GetType(FormMain).Assembly.GetName().Version)
        DortaTra.Database.Statuses.StatusServices.Init()
        DortaTra.Database.Alarming.AlarmServices.Init()
        UserServices.CurrentUserID = UserServices.GodUserID
    End Sub
End Class
