' Shows a view link's name and its 32x32 icon as a view title. The setter ignores Nothing and
' keeps the previous link. If the icon lookup throws, the exception is logged, the text stays set,
' and the title still shows without an icon.
Imports Bribelio.DortaTra.Windows

Namespace Viewing
Public Class ControlViewTitle

#Region "Private Variables"
    Private m_lnkView As ViewLink = Nothing
#End Region

#Region "Constructor & Destructor"

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


#End Region

#Region "Public Properties"
    Public Property ViewLink() As ViewLink
        Get
            Return m_lnkView
        End Get
        Set(ByVal Value As ViewLink)
            If Not Value Is Nothing Then
                m_lnkView = Value

                Me.lblViewTitle.Text = m_lnkView.Name
                Try
                    Dim imgList As ImageList = ImageLists.Views.ImageList_32x32
                    Me.picViewIcon.Image = imgList.Images(m_lnkView.ImageIndex)
                Catch ex As Exception
                    Logging.DiagnosticServices.Log(ex)
                End Try
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
