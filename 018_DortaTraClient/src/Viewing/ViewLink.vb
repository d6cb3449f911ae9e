' Describes a navigable reference to a view: an identifier, optional argument values, a display
' name, an image index and an optional parent link. All constructors funnel into the five-argument
' one, which turns a missing name or ID into an empty string, while the arguments array may stay
' Nothing. Equality is defined by ID and arguments only, and ViewLinkCollection relies on it
' through its ArrayList lookups; invoking is handed to ViewLinkServices.
Namespace Viewing

    Public Class ViewLink

        Private m_sViewID As String
        ''' <summary>
        ''' Kept as passed in; may be Nothing or empty, which Equals treats alike.
        ''' </summary>
        Private m_lstViewArgs As Object()

        Private m_sLinkName As String
        Private m_iImageIndex As Int32
        Private m_lnkViewParent As ViewLink

        Public Sub New(typeOfFormView As Type)
            ' Type overloads derive the ID from the form view type through ViewLinkServices.
            Me.New(ViewLinkServices.GetViewID(typeOfFormView))
        End Sub

        Public Sub New(sViewID As String)
            ' Short overloads reuse the view ID as the display name, use image index 0 and set no
            ' parent.
            Me.New(sViewID, 0, sViewID, Nothing, Nothing)
        End Sub

        Public Sub New(typeOfFormView As Type, lstViewArgs As Object())
            Me.New(ViewLinkServices.GetViewID(typeOfFormView), lstViewArgs)
        End Sub

        Public Sub New(sViewID As String, lstViewArgs As Object())
            Me.New(sViewID, 0, sViewID, lstViewArgs, Nothing)
        End Sub

        Public Sub New(sName As String, iImageIndex As Int32, sViewID As String, lstViewArgs As Object(), lnkParent As ViewLink)
            m_sLinkName = sName
            m_iImageIndex = iImageIndex
            m_sViewID = sViewID
            m_lstViewArgs = lstViewArgs
            m_lnkViewParent = lnkParent

            If (m_sLinkName Is Nothing) Then
                m_sLinkName = String.Empty
            End If
            If (m_sViewID Is Nothing) Then
                m_sViewID = String.Empty
            End If
        End Sub

        Public Property Name() As String
            Get
                Return m_sLinkName
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    m_sLinkName = String.Empty
                Else
                    m_sLinkName = value
                End If
            End Set
        End Property

        Public Property ImageIndex() As Int32
            Get
                Return m_iImageIndex
            End Get
            Set(ByVal value As Int32)
                m_iImageIndex = value
            End Set
        End Property

        Public ReadOnly Property ViewID() As String
            Get
                Return m_sViewID
            End Get
        End Property

        Public ReadOnly Property ViewArguments() As Object()
            Get
                Return m_lstViewArgs
            End Get
        End Property

        Public ReadOnly Property ParentViewLink() As ViewLink
            Get
                Return m_lnkViewParent
            End Get
        End Property

        Public Sub Invoke()
            ViewLinkServices.InvokeLink(Me)
        End Sub

        Public Function CanInvoke() As Boolean
            Return ViewLinkServices.CanInvokeLink(Me)
        End Function

        ''' <summary>
        ''' Name, image index and parent are ignored, so two links with different captions to the
        ''' same view and arguments are equal.
        ''' </summary>
        Public Overloads Function Equals(link As ViewLink) As Boolean
            If (link Is Nothing) Then
                Return False
            End If

            ' Compare view ID
            If (m_sViewID.Equals(link.m_sViewID) = False) Then
                Return False
            End If

            ' Compare view arguments
            If (m_lstViewArgs Is Nothing OrElse m_lstViewArgs.Length <= 0) Then
                If (link.m_lstViewArgs IsNot Nothing AndAlso link.m_lstViewArgs.Length > 0) Then
                    Return False
                End If
            Else
                If (link.m_lstViewArgs Is Nothing) Then
                    Return False
                End If

                ' Compare item count ...
                If (link.m_lstViewArgs.Length <> m_lstViewArgs.Length) Then
                    Return False
                End If

                ' Compare items ...
                Dim iUpperBound As Int32 = m_lstViewArgs.GetUpperBound(0)
                Dim iLowerBound As Int32 = m_lstViewArgs.GetLowerBound(0)
                For iIndex As Int32 = iLowerBound To iUpperBound
                    ' Items are compared with Object.Equals, so boxed values must match in type as
                    ' well: 1 and 1L differ, while two separate "x" strings match.
                    If (Object.Equals(m_lstViewArgs(iIndex), link.m_lstViewArgs(iIndex)) = False) Then
                        Return False
                    End If
                Next
            End If

            Return True
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            If (obj IsNot Nothing AndAlso TypeOf (obj) Is ViewLink) Then
                ' Routing through the typed overload makes ArrayList.Contains and IndexOf in
                ' ViewLinkCollection use ID-and-arguments equality rather than reference identity.
                Return Me.Equals(DirectCast(obj, ViewLink))
            End If

            Return False
        End Function

    End Class

End Namespace
