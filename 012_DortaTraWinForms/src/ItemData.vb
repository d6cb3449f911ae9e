''' <summary>
''' Pairs a display name with an arbitrary payload for list controls, and provides shared helpers
''' that find or remove list box, combo box, list view and tree view entries. Each helper compares a
''' given object with an entry's Data or Tag, and matching always calls the searched-for object's
''' Equals, so a Nothing key gives "not found" or False straight away. Index-based removals walk
''' backwards, and tree removals search again from the top after each deletion. The list, combo and
''' list view helpers log exceptions and return what they had reached so far.
''' </summary>
Public Class ItemData
    Protected m_sName As String
    Protected m_objData As Object

    Public Sub New(ByVal sName As String, ByVal objData As Object)
        m_sName = sName
        m_objData = objData
    End Sub

    ''' <summary>
    ''' List and combo boxes display an item's ToString when no DisplayMember is set, so Name is the
    ''' visible text and Data stays hidden.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_sName
    End Function

    Public Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal sNewValue As String)
            m_sName = sNewValue
        End Set
    End Property

    Public Property Data() As Object
        Get
            Return m_objData
        End Get
        Set(ByVal objNewValue As Object)
            m_objData = objNewValue
        End Set
    End Property
End Class

Public Class ListBoxItem
    Inherits ItemData

    Public Sub New(ByVal sName As String, ByVal objData As Object)
        MyBase.New(sName, objData)
    End Sub

    ''' <summary>
    ''' Returns the index of the first item whose Data equals objData, or -1. Each item is cast to
    ''' ItemData, so an item of another type throws. The exception is logged and ends the search
    ''' with -1, even if a later item would have matched.
    ''' </summary>
    Public Shared Function FindItem(ByVal objData As Object, ByVal ctrl As ListBox) As Integer
        Dim iIndex As Integer
        Dim litm As ItemData

        If (objData Is Nothing) OrElse (ctrl Is Nothing) Then
            Return -1
        End If

        Try
            For iIndex = 0 To (ctrl.Items.Count - 1)
                litm = CType(ctrl.Items(iIndex), ItemData)
                If objData.Equals(litm.Data) Then
                    Return iIndex
                End If
            Next iIndex
        Catch e As Exception
            Logging.DiagnosticServices.Log(e)
        End Try

        Return -1
    End Function

    Public Shared Function RemoveAllItems(ByVal objData As Object, ByVal ctrl As ListBox) As Boolean
        Dim litm As ItemData
        Dim iIndex As Integer
        Dim bChangesMade As Boolean = False

        If (objData Is Nothing) OrElse (ctrl Is Nothing) Then
            Return False
        End If

        Try
            ' Walking from the end keeps the unvisited indices valid after RemoveAt shifts later
            ' items down. Example: for items A, B, A and key A, index 2 is removed, index 1 is
            ' kept and index 0 is removed, leaving B.
            For iIndex = (ctrl.Items.Count - 1) To 0 Step -1
                litm = CType(ctrl.Items(iIndex), ItemData)
                If objData.Equals(litm.Data) Then
                    ctrl.Items.RemoveAt(iIndex)
                    bChangesMade = True
                End If
            Next iIndex
        Catch e As Exception
            ' An exception part way through keeps any removals already made, and the result still
            ' reports them as True.
            Logging.DiagnosticServices.Log(e)
        End Try

        Return bChangesMade
    End Function
End Class

''' <summary>
''' A combo box entry: Name is shown, Data is what FindItem compares.
''' </summary>
Public Class ComboBoxItem
    Inherits ItemData

    Public Sub New(ByVal sName As String, ByVal objData As Object)
        MyBase.New(sName, objData)
    End Sub

    ''' <summary>
    ''' Returns the index of the first item whose Data equals objData, using objData's own
    ''' Equals, ready for SelectedIndex. Returns -1 when either argument is Nothing or nothing
    ''' matches.
    ''' </summary>
    Public Shared Function FindItem(ByVal objData As Object, ByVal ctrl As ComboBox) As Integer
        Dim iIndex As Integer
        Dim citm As ItemData

        If (objData Is Nothing) OrElse (ctrl Is Nothing) Then
            Return -1
        End If

        Try
            For iIndex = 0 To (ctrl.Items.Count - 1)
                citm = CType(ctrl.Items(iIndex), ItemData)
                If objData.Equals(citm.Data) Then
                    Return iIndex
                End If
            Next iIndex
        Catch e As Exception
            Logging.DiagnosticServices.Log(e)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Same backward walk and error handling as the list box version, applied to the combo box's
    ''' items.
    ''' </summary>
    Public Shared Function RemoveAllItems(ByVal objData As Object, ByVal ctrl As ComboBox) As Boolean
        Dim citm As ItemData
        Dim iIndex As Integer
        Dim bChangesMade As Boolean = False

        If (objData Is Nothing) OrElse (ctrl Is Nothing) Then
            Return False
        End If

        Try
            For iIndex = (ctrl.Items.Count - 1) To 0 Step -1
                citm = CType(ctrl.Items(iIndex), ItemData)
                If objData.Equals(citm.Data) Then
                    ctrl.Items.RemoveAt(iIndex)
                    bChangesMade = True
                End If
            Next iIndex
        Catch e As Exception
            Logging.DiagnosticServices.Log(e)
        End Try

        Return bChangesMade
    End Function
End Class

''' <summary>
''' Lookups go by each item's Tag rather than by an ItemData wrapper, so any ListView item
''' qualifies.
''' </summary>
Public Class ListViewItemTag
    Private Sub New()
        'do not let anyone instantiate us
    End Sub

    ''' <summary>
    ''' Returns the first index whose Tag equals objTag. Returns -1 when either argument is Nothing,
    ''' nothing matches or the scan throws.
    ''' </summary>
    Public Shared Function IndexOf(ByVal objTag As Object, ByVal ctrl As ListView) As Integer
        Dim iIndex As Integer
        Dim litm As ListViewItem

        If (objTag Is Nothing) OrElse (ctrl Is Nothing) Then
            Return -1
        End If

        Try
            For iIndex = 0 To (ctrl.Items.Count - 1)
                litm = ctrl.Items(iIndex)
                If (litm IsNot Nothing) AndAlso objTag.Equals(litm.Tag) Then
                    Return iIndex
                End If
            Next iIndex
        Catch e As Exception
            Logging.DiagnosticServices.Log(e)
        End Try

        Return -1
    End Function

    Public Shared Function FindItem(ByVal objTag As Object, ByVal ctrl As ListView) As ListViewItem
        Dim iIndex As Integer

        ' IndexOf already returns -1 for a Nothing ctrl, so ctrl.Items is only read after a match.
        iIndex = IndexOf(objTag, ctrl)
        If iIndex < 0 Then
            Return Nothing
        Else
            Return ctrl.Items(iIndex)
        End If
    End Function

    Public Shared Function RemoveAllItems(ByVal objTag As Object, ByVal ctrl As ListView) As Boolean
        Dim litm As ListViewItem
        Dim iIndex As Integer
        Dim bChangesMade As Boolean = False

        If (objTag Is Nothing) OrElse (ctrl Is Nothing) Then
            Return False
        End If

        Try
            For iIndex = (ctrl.Items.Count - 1) To 0 Step -1
                litm = ctrl.Items(iIndex)
                If (litm IsNot Nothing) AndAlso objTag.Equals(litm.Tag) Then
                    ctrl.Items.RemoveAt(iIndex)
                    bChangesMade = True
                End If
            Next iIndex
        Catch e As Exception
            Logging.DiagnosticServices.Log(e)
        End Try

        Return bChangesMade
    End Function
End Class

Public Class TreeViewItemTag
    Private Sub New()
        'do not let anyone instantiate us
    End Sub

    ''' <summary>
    ''' Searches the whole tree depth first and returns the first match, or Nothing.
    ''' </summary>
    Public Shared Function FindNode(ByVal objTag As Object, ByVal ctrl As TreeView) As TreeNode
        If (objTag Is Nothing) OrElse (ctrl Is Nothing) Then
            Return Nothing
        End If

        Return FindNode(objTag, ctrl.Nodes)
    End Function

    Public Shared Function FindNode(ByVal objTag As Object, ByVal colNodes As TreeNodeCollection) As TreeNode
        Dim node As TreeNode
        Dim nodeBuf As TreeNode

        If (objTag Is Nothing) OrElse (colNodes Is Nothing) Then
            Return Nothing
        End If

        ' Each root is searched with its whole subtree before the next root is tried, so a deep
        ' match under an earlier root wins over a match at a later root.
        For Each node In colNodes
            nodeBuf = FindNode(objTag, node)
            If nodeBuf IsNot Nothing Then
                Return nodeBuf
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function FindNode(ByVal objTag As Object, ByVal node As TreeNode) As TreeNode
        Dim nodeBuf As TreeNode

        If (objTag Is Nothing) OrElse (node Is Nothing) Then
            Return Nothing
        End If

        ' A node is tested before its children (pre-order), so a matching parent is returned
        ' rather than a matching descendant. Nodes with no Tag never match.
        If (node.Tag IsNot Nothing) AndAlso objTag.Equals(node.Tag) Then
            Return node
        End If

        ' The loop variable reuses the node parameter. For Each evaluates node.Nodes once, before
        ' the first assignment, so the loop walks the original node's children.
        For Each node In node.Nodes
            nodeBuf = FindNode(objTag, node)
            If nodeBuf IsNot Nothing Then
                Return nodeBuf
            End If
        Next

        Return Nothing
    End Function

    Public Shared Function RemoveNodes(ByVal objTag As Object, ByVal ctrl As TreeView) As Boolean
        If ctrl Is Nothing Then
            Return False
        End If

        Return RemoveNodes(objTag, ctrl.Nodes)
    End Function

    ''' <summary>
    ''' Each Remove takes the whole subtree with it and changes the collections being searched. The
    ''' search therefore restarts from the top after every removal instead of continuing an
    ''' enumeration. Returns True if at least one node was removed.
    ''' </summary>
    Public Shared Function RemoveNodes(ByVal objTag As Object, ByVal colNodes As TreeNodeCollection) As Boolean
        Dim node As TreeNode
        Dim bChangesMade As Boolean = False

        node = FindNode(objTag, colNodes)
        Do While node IsNot Nothing
            bChangesMade = True
            node.Remove()
            node = FindNode(objTag, colNodes)
        Loop

        Return bChangesMade
    End Function

    Public Shared Function RemoveNodes(ByVal objTag As Object, ByVal node As TreeNode) As Boolean
        Dim nodeBuf As TreeNode
        Dim bChangesMade As Boolean = False

        nodeBuf = FindNode(objTag, node)
        Do While nodeBuf IsNot Nothing
            bChangesMade = True
            nodeBuf.Remove()
            ' In pre-order the starting node itself is the first candidate. Once it is removed,
            ' its subtree goes with it, so nothing is left to search.
            If nodeBuf Is node Then
                Exit Do
            End If
            nodeBuf = FindNode(objTag, node)
        Loop

        Return bChangesMade
    End Function
End Class
