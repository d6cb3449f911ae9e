Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports Bribelio.DotNet.Core.Assertion

''' ----------------------------------------------------------------------------
''' <summary>
''' This class manages the application splash screen at startup.
''' </summary>
''' ----------------------------------------------------------------------------
Public Class SplashScreenController
   ' Private static variables
   Private Shared m_frmSplash As Form = Nothing

   ''' <summary>
   ''' All members are Shared; the private constructor keeps the class from being instantiated.
   ''' </summary>
   Private Sub New()
      MyBase.New()
   End Sub

   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' Form that gets displayed at startup.
   ''' </summary>
   Public Shared Property Form() As Form
      Set(ByVal Value As Form)
         ' Every member below does nothing, or returns False, while no form is assigned.
         m_frmSplash = Value
      End Set
      Get
         Return m_frmSplash
      End Get
   End Property

   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' Shows the splash form.
   ''' </summary>
   Public Shared Sub Show()
      If Not m_frmSplash Is Nothing Then
         m_frmSplash.Show()
         ' DoEvents lets the splash paint before startup continues to block the UI thread.
         Application.DoEvents()
      End If
   End Sub

   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' Closes the splash form.
   ''' </summary>
   Public Shared Sub Close()
      ' Close is skipped for a hidden splash, so calling it twice is harmless.
      If Not m_frmSplash Is Nothing AndAlso m_frmSplash.Visible Then
         m_frmSplash.Close()
      End If
   End Sub

   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' Returns whether the splash form is the top most window.
   ''' </summary>
   Public Shared Property TopMost() As Boolean
      Set(ByVal Value As Boolean)
         ' The setter only acts when the value changes. It then pumps messages so the new
         ' z-order shows at once.
         If Not m_frmSplash Is Nothing AndAlso Value <> m_frmSplash.TopMost Then
            m_frmSplash.TopMost = Value
            Application.DoEvents()
         End If
      End Set
      Get
         If m_frmSplash Is Nothing Then
            Return False
         Else
            Return m_frmSplash.TopMost
         End If
      End Get
   End Property

   ''' ----------------------------------------------------------------------------
   ''' <summary>
   ''' Brings the splash form to the front.
   ''' </summary>
   Public Shared Sub BringToFront()
      If Not m_frmSplash Is Nothing AndAlso m_frmSplash.Visible Then
         ' Activate only runs for a visible splash. DoEvents repaints it before startup work
         ' resumes.
         m_frmSplash.Activate()
         Application.DoEvents()
      End If
   End Sub

End Class
