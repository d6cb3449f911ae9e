' Keyed store of view forms, indexed by the ViewID of each form's controller. Add rejects null
' forms, forms without a controller and duplicate IDs by returning False instead of throwing.
' Remove and the indexer look up by ID and return False or Nothing when the ID is absent.
' Enumeration yields the stored forms, and GetShownFormView scans them for the first visible one.
Namespace Viewing
Public Class FormViewCollection
    Implements System.Collections.ICollection, IEnumerable

#Region "Private Variables"
    ''' <summary>
    ''' Maps ViewID strings to IFormView values; created in the constructor with an initial capacity
    ''' of 32.
    ''' </summary>
    Private m_colItems As Hashtable
#End Region

#Region "Constructors & Destructor"
    Public Sub New()
        MyBase.New()

        m_colItems = New Hashtable(32)
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The key is read from the controller at insert time, so if the controller's ViewID changes
    ''' later, the entry stays under the old key.
    ''' </summary>
    Public Function Add(ByVal frmView As IFormView) As Boolean
        If Not m_colItems Is Nothing Then
            If Not frmView Is Nothing Then
                If Not (frmView.Controller Is Nothing) Then
                    If Not Me.Contains(frmView.Controller.ViewID) Then
                        m_colItems.Add(frmView.Controller.ViewID, frmView)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks the ID up first so that a missing ID returns False; Hashtable.Remove itself gives no
    ''' sign of whether anything was removed.
    ''' </summary>
    Public Function Remove(ByVal sViewID As String) As Boolean
        Dim frmView As IFormView = Me.Item(sViewID)

        If Not frmView Is Nothing Then
            m_colItems.Remove(sViewID)
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Returns Nothing for an unknown ID, while a Nothing ID makes the Hashtable lookup throw
    ''' ArgumentNullException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sViewID As String) As IFormView
        Get
            If Not m_colItems Is Nothing Then
                Return DirectCast(m_colItems.Item(sViewID), IFormView)
            End If
            Return Nothing
        End Get
    End Property

    Public Function GetByLink(ByVal lnkView As ViewLink) As IFormView
        If Not lnkView Is Nothing Then
            Return Item(lnkView.ViewID)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first visible form in hash order, which is not insertion order, so when several
    ''' forms are visible, which one comes back is not defined.
    ''' </summary>
    Public Function GetShownFormView() As IFormView
        For Each view As IFormView In Me
            If Not view Is Nothing Then
                If view.Form.Visible Then
                    Return view
                End If
            End If
        Next

        Return Nothing
    End Function

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            If Not m_colItems Is Nothing Then
                Return m_colItems.Count
            End If

            Return 0
        End Get
    End Property

    Public Function Contains(ByVal sViewID As String) As Boolean
        If Not m_colItems Is Nothing Then
            Return m_colItems.Contains(sViewID)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Scans every value for equality, unlike the ID overload, which is a single hash lookup.
    ''' </summary>
    Public Function Contains(ByVal frmView As IFormView) As Boolean
        If Not m_colItems Is Nothing Then
            If Not frmView Is Nothing Then
                Return m_colItems.ContainsValue(frmView)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Enumerates the values only, so For Each over this collection yields IFormView items rather
    ''' than DictionaryEntry pairs.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        If Not m_colItems Is Nothing Then
            Return m_colItems.Values.GetEnumerator
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Hashtable.CopyTo writes DictionaryEntry pairs, not the forms the enumerator yields, so the
    ''' target array must accept DictionaryEntry.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
        If Not m_colItems Is Nothing Then
            m_colItems.CopyTo(array, iArrayIndex)
        End If
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            If Not m_colItems Is Nothing Then
                Return m_colItems.IsSynchronized
            End If

            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            If Not m_colItems Is Nothing Then
                Return m_colItems.SyncRoot
            End If

            Return Nothing
        End Get
    End Property


#End Region

End Class
End Namespace
