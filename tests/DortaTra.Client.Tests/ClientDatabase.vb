Imports System.IO
Imports System.Reflection
Imports DortaTra.Database.Database
Imports DortaTra.Database.DataSets
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.Database.Locations

''' <summary>
''' A temporary copy of the new main database opened as the client opens it (free-trial licence,
''' then the services in start order up to the data set lists); each fixture inits the rest.
''' </summary>
Public MustInherit Class ClientDatabase
    Implements IDisposable

    Public ReadOnly Folder As String

    Protected Sub New(sName As String, Optional appVersion As Version = Nothing)
        GetType(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, If(appVersion, New Version(8, 5, 0)))
        Folder = Path.Combine(Path.GetTempPath(), "client-" & sName & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim main As String = Path.Combine(Folder, "main.db3")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), main)
        DortaTra.Database.Licensing.LicenseMonitor.Validate()
        DatabaseServices.ResetLocationTableRows(main)
        If Not DatabaseServices.OpenMain(main) Then Throw New InvalidOperationException("OpenMain failed on " & main)
        DortaTra.Database.Properties.PropertyManager.Init()
        UserServices.Init()
        InstrumentServices.Init()
        LocationServices.Init()
        DataSetServices.Init()
        DataSetListServices.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DatabaseServices.CloseMain()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

Public Module ClientForms
    ''' <summary>Runs act on the first shown form of the type named once the dialog loop idles; the result withdraws it.</summary>
    Public Function WhenShown(typeName As String, act As Action(Of Form)) As Action
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = typeName)
                If f Is Nothing Then Return
                RemoveHandler Application.Idle, h
                act(f)
            End Sub
        AddHandler Application.Idle, h
        Return Sub() RemoveHandler Application.Idle, h
    End Function

    Public Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function
End Module
