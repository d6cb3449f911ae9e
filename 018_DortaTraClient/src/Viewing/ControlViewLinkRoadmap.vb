' Shows a breadcrumb trail for a view link. Setting ViewLink walks up the ParentViewLink chain,
' writes the names root first into one link label separated by " > ", and attaches each ancestor's
' ViewLink as the data of its clickable range. A click on an ancestor calls Invoke on that link,
' except in design mode. The control has a transparent background and pins its minimum height to
' its current height when it grows or its font changes.
Namespace Viewing
Public Class ControlViewLinkRoadmap

#Region "Private Variables"
    ''' <summary>
    ''' The link shown last in the trail; passing Nothing to the setter leaves it and the label
    ''' unchanged.
    ''' </summary>
    Private m_lnkView As ViewLink = Nothing
#End Region

#Region "Constructor & Destructor"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent
    End Sub
#End Region

#Region "Event Handlers"

    Private Sub ControlViewLinkRoadmap_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Each nested check guards one step from the event args to the link data, which the ViewLink
    ''' setter always fills with a ViewLink, so the cast matches what was stored.
    ''' </summary>
    Private Sub lnkText_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkText.LinkClicked
        If e IsNot Nothing Then
            If e.Link IsNot Nothing Then
                If Not e.Link.LinkData Is Nothing Then
                    If Not Me.DesignMode Then
                        Dim lnkView As ViewLink = CType(e.Link.LinkData, ViewLink)
                        lnkView.Invoke()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only raises the minimum height, so later resizes cannot shrink the control below the tallest
    ''' height reached; the minimum width stays 0.
    ''' </summary>
    Private Sub ControlViewLinkRoadmap_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Me.Height > Me.MinimumSize.Height Then
            Me.MinimumSize = New Size(0, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the SizeChanged handler, this pins the minimum height to the current height without
    ''' comparing it first.
    ''' </summary>
    Private Sub ControlViewLinkRoadmap_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        Me.MinimumSize = New Size(0, Me.Height)
    End Sub

#End Region

#Region "Public Properties"
    Public Property ViewLink() As ViewLink
        Get
            Return m_lnkView
        End Get
        Set(ByVal Value As ViewLink)
            Dim al As New ArrayList

            If Not Value Is Nothing Then
                If Not lnkText.Links Is Nothing Then
                    m_lnkView = Value

                    ' Collects the chain from the given link up to its root, so al holds the
                    ' current link at index 0 and the root last.
                    Dim lnkIterate As ViewLink = m_lnkView
                    While Not lnkIterate Is Nothing
                        al.Add(lnkIterate)
                        lnkIterate = lnkIterate.ParentViewLink
                    End While
                    Dim i As Integer
                    Dim iStart As Integer = 0

                    ' Clear the existing Roadmap set
                    lnkText.Text = String.Empty
                    lnkText.Links.Clear()
                    ' Mono keeps the index of the link last clicked over the rebuild, and the next
                    ' click reads it from the new, maybe shorter, links: reset it to none.
                    GetType(LinkLabel).GetField("focused_index", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.SetValue(lnkText, -1)
                    ' Walks al backwards so the root is written first. For root "Home" and child
                    ' "Orders", the text becomes " > Home > Orders"; the first link starts at 2
                    ' with length 5, covering " Home"; iStart becomes 7, so the second link starts
                    ' at 9 with length 7, covering " Orders".
                    For i = al.Count - 1 To 0 Step -1
                        lnkIterate = CType(al(i), ViewLink)
                        If Not lnkIterate Is Nothing Then
                            lnkText.Text &= " > " & lnkIterate.Name
                            lnkText.Links.Add(iStart + 2, lnkIterate.Name.Length + 1, lnkIterate)
                            iStart = lnkText.Text.Length
                        End If
                    Next
                    If lnkText.Links.Count > 0 Then lnkText.Links.RemoveAt(lnkText.Links.Count - 1) ' Last link is not hyperlinked
                    ' With AutoSize on, the control width follows the rebuilt label's width.
                    If Me.AutoSize Then
                        Me.Width = lnkText.Width
                    End If
                End If
            End If
        End Set
    End Property


#End Region

End Class
End Namespace
