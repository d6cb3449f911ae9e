'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class Icons

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DortaTra.Client.Icons", GetType(Icons).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property NavigationPanel() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("NavigationPanel", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property Pause_16x16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Pause_16x16", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property ResumeSampling_16x16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("ResumeSampling_16x16", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property StartSampling_16x16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("StartSampling_16x16", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property StopSampling_16x16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("StopSampling_16x16", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property

    Friend Shared ReadOnly Property SystemTrayStatusAlarm() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("SystemTrayStatusAlarm", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property SystemTrayStatusError() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("SystemTrayStatusError", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property SystemTrayStatusNormal() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("SystemTrayStatusNormal", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property

    Friend Shared ReadOnly Property TaskPanel() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("TaskPanel", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
End Class
