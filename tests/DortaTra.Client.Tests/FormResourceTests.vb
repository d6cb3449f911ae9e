Imports System.ComponentModel
Imports System.Reflection
Imports System.Resources

''' <summary>Every form and user control of the client with a designer finds its resources.</summary>
Public Class FormResourceTests

    <Fact>
    Public Sub EveryDesignedFormAndControlConstructs()
        Dim failed As New List(Of String)
        Dim iTried As Integer = 0
        Using db As New NewDatabase()
            For Each t As Type In GetType(DortaTra.Client.FormMain).Assembly.GetTypes()
                If t.IsAbstract OrElse Not (GetType(Form).IsAssignableFrom(t) OrElse GetType(UserControl).IsAssignableFrom(t)) Then Continue For
                If t.GetMethod("InitializeComponent", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly) Is Nothing OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                iTried += 1
                Try
                    DirectCast(Activator.CreateInstance(t), IDisposable).Dispose()
                Catch ex As Exception
                    ' Only a missing resource counts; what a form needs beyond its resources is not tested here.
                    Dim inner As Exception = ex
                    Do While inner IsNot Nothing AndAlso Not TypeOf inner Is MissingManifestResourceException
                        inner = inner.InnerException
                    Loop
                    If inner IsNot Nothing Then failed.Add(t.FullName & ": " & inner.Message)
                End Try
            Next
        End Using
        Assert.NotEqual(0, iTried)
        Assert.Empty(failed)
    End Sub
End Class
