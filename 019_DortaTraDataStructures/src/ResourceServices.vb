' Gives shared access to proxies over the DortaTra.Core Strings, Images and Icons resource
' classes. Each proxy is built the first time its property is read and then reused from a shared
' field. The private constructor means the class is used only through these properties.
Imports DortaTra.Core
Imports Bribelio.Core.Resources
Imports System.Drawing

Public Class ResourceServices
#Region "Private Data ----------------- ---------------------------------------"
    Private Shared s_stringResources As ResourceClassProxy(Of String)
    Private Shared s_imageResources As ResourceClassProxy(Of Image)
    Private Shared s_iconResources As ResourceClassProxy(Of Icon)
#End Region

#Region "Initialization --------------------------------------- ---------------------------------------"
    Private Sub New()
        MyBase.new()
    End Sub
#End Region

    Public Shared ReadOnly Property Strings() As ResourceClassProxy(Of String)
        Get
            ' Builds the proxy from the resource class's Type only when the field is still
            ' Nothing. Later reads return the same instance.
            If (s_stringResources Is Nothing) Then
                Dim typeSource As Type = GetType(Global.DortaTra.Core.Strings)
                s_stringResources = New ResourceClassProxy(Of String)(typeSource)
            End If

            Return (s_stringResources)
        End Get
    End Property

    Public Shared ReadOnly Property Images() As ResourceClassProxy(Of Image)
        Get
            If (s_imageResources Is Nothing) Then
                Dim typeSource As Type = GetType(Global.DortaTra.Core.Images)
                s_imageResources = New ResourceClassProxy(Of Image)(typeSource)
            End If

            Return (s_imageResources)
        End Get
    End Property

    Public Shared ReadOnly Property Icons() As ResourceClassProxy(Of Icon)
        Get
            If (s_iconResources Is Nothing) Then
                Dim typeSource As Type = GetType(Global.DortaTra.Core.Icons)
                s_iconResources = New ResourceClassProxy(Of Icon)(typeSource)
            End If

            Return (s_iconResources)
        End Get
    End Property
End Class
