' Shows every registered view link as a node in a docked tree and keeps that tree in step with
' ViewLinkServices. The load handler builds the nodes from Items and subscribes to the shared add,
' remove, modify and invoke events, and the dispose handler unsubscribes them. A mouse or keyboard
' selection invokes the node's link later through BeginInvoke. An invoke raised elsewhere only
' moves the selection to the matching node. Each node carries its ViewLink in Tag, and nodes are
' found by ViewLink.Equals on that Tag.
Imports DortaTra.Client.Viewing

Imports Bribelio.WinForms

Imports WeifenLuo.WinFormsUI.Docking

Namespace Viewing

Partial Public Class FormPanelNavigate
  Inherits DockContent
  Implements IFormPanel

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

#Region "Methods/Properties - Implementation REQUIRED by the IFormPanel Interface "

  Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
    Get
      Return Me
    End Get
  End Property

#End Region

#Region "Overriden Methods for Form Behaviour"

  Private Sub FormPanelNavigate_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    Me.Icon = Icons.NavigationPanel

    '## Set the TreeView to fill the form!
    Me.treeLinks.Dock = System.Windows.Forms.DockStyle.Fill
    Me.treeLinks.ImageList = ImageLists.Views.ImageList_16x16

    ' Links are added in collection order, and a child is placed only if its parent's node already
    ' exists, so a child listed before its parent is left out of the tree.
    For Each lnkView As ViewLink In ViewLinkServices.Items
      Me.AddViewLink(lnkView)
    Next

    ' These events are shared, so they keep a reference to this form until the Disposed handler
    ' removes the same four handlers.
    AddHandler ViewLinkServices.AddedLink, AddressOf ViewLinkServices_AddedLink
    AddHandler ViewLinkServices.RemovedLink, AddressOf ViewLinkServices_RemovedLink
    AddHandler ViewLinkServices.ModifiedLink, AddressOf ViewLinkServices_ModifiedLink
    AddHandler ViewLinkServices.InvokedLink, AddressOf ViewLinkServices_InvokedLink
  End Sub

  Private Sub FormPanelNavigate_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
    RemoveHandler ViewLinkServices.AddedLink, AddressOf ViewLinkServices_AddedLink
    RemoveHandler ViewLinkServices.RemovedLink, AddressOf ViewLinkServices_RemovedLink
    RemoveHandler ViewLinkServices.ModifiedLink, AddressOf ViewLinkServices_ModifiedLink
    RemoveHandler ViewLinkServices.InvokedLink, AddressOf ViewLinkServices_InvokedLink
  End Sub

#End Region


#Region "Methods/Properties - Control/Form Specific Technique that CANNOT be changed!"

  ''' <summary>
  ''' Cleared while ViewLinkServices_InvokedLink moves the selection, so selecting the node there
  ''' does not invoke the link a second time.
  ''' </summary>
  Private m_bInvokesEnabled As Boolean = True

  Private Sub treeLinks_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles treeLinks.AfterSelect

    If (e Is Nothing) Then
      Return
    End If

    If (e.Node Is Nothing) Then
      Return
    End If

    ' A selection set in code reports TreeViewAction.Unknown and is ignored here, so only user
    ' selections open a view.
    If (e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard) Then

      If m_bInvokesEnabled Then
        '## Display this guy on the screen.
        Dim scb As New ShowFormViewHandler(AddressOf ShowFormView)
        ' BeginInvoke queues ShowFormView to run after this handler returns rather than inside
        ' AfterSelect; a node whose Tag is Nothing reaches ShowFormView and is ignored there.
        Me.treeLinks.BeginInvoke(scb, CType(e.Node.Tag, ViewLink))
      End If

    End If

  End Sub

  Private Sub ViewLinkServices_AddedLink(sender As Object, e As EventArgsViewLink)

    If (e Is Nothing) Then
      Return
    End If

    Me.AddViewLink(e.ViewLink)

  End Sub

  Private Sub ViewLinkServices_RemovedLink(sender As Object, e As EventArgsViewLink)

    If (e Is Nothing) Then
      Return
    End If

    Dim nNode As TreeNode = Me.GetNode(e.ViewLink, Me.treeLinks.Nodes)
    If (nNode Is Nothing) Then
      Return
    End If

    ' The selection state and the parent are read before removal; a removed top-level node has no
    ' parent, so selecting it clears the selection.
    Dim bIsSelected As Boolean = nNode.IsSelected
    Dim nParent As TreeNode = nNode.Parent
    Me.treeLinks.Nodes.Remove(nNode)
    If (bIsSelected) Then
      Me.treeLinks.SelectedNode = nParent
    End If

  End Sub

  Private Sub ViewLinkServices_ModifiedLink(sender As Object, e As EventArgsViewLink)

    If (e Is Nothing) Then
      Return
    End If

    If (e.ViewLink Is Nothing) Then
      Return
    End If

    Dim nNode As TreeNode = Me.GetNode(e.ViewLink, Me.treeLinks.Nodes)
    ' A modified link with no node yet is added as new, and it still stays out of the tree if its
    ' parent has no node.
    If (nNode Is Nothing) Then
      Me.AddViewLink(e.ViewLink)
      Return
    End If

    nNode.Text = e.ViewLink.Name
    nNode.ImageIndex = e.ViewLink.ImageIndex
    nNode.SelectedImageIndex = e.ViewLink.ImageIndex
    nNode.Tag = e.ViewLink


  End Sub

  Private Sub ViewLinkServices_InvokedLink(sender As Object, e As EventArgsViewLink)

    If (e Is Nothing) Then
      Return
    End If

    If (e.ViewLink Is Nothing) Then
      Return
    End If

    Dim nNode As TreeNode = Me.GetNode(e.ViewLink, Me.treeLinks.Nodes)
    If (nNode Is Nothing) Then
      ' If the invoked instance matches no Tag, the search is repeated with a fresh ViewLink built
      ' from its ViewID alone.
      nNode = Me.GetNode(New ViewLink(e.ViewLink.ViewID), Me.treeLinks.Nodes)
      If (nNode Is Nothing) Then
        Return
      End If
    End If

    m_bInvokesEnabled = False
    Me.treeLinks.SelectedNode = nNode
    m_bInvokesEnabled = True

    Return

  End Sub

  Private Delegate Sub ShowFormViewHandler(lnkView As ViewLink)

  ''' <summary>
  ''' Returns False without adding anything when the link is Nothing or its parent has no node;
  ''' top-level links go into the root collection.
  ''' </summary>
  Private Function AddViewLink(lnkView As ViewLink) As Boolean

    If (lnkView Is Nothing) Then
      Return False
    End If

    Dim nodes As System.Windows.Forms.TreeNodeCollection

    If (lnkView.ParentViewLink Is Nothing) Then
      nodes = Me.treeLinks.Nodes
    Else
      Dim nNode As TreeNode = Me.GetNode(lnkView.ParentViewLink, Me.treeLinks.Nodes)
      If (nNode Is Nothing) Then
        Return False
      End If
      nodes = nNode.Nodes
    End If

    If (nodes Is Nothing) Then
      Return False
    End If

    Dim nodeNew As New TreeNode(lnkView.Name, lnkView.ImageIndex, lnkView.ImageIndex)
    If (nodeNew Is Nothing) Then
      Return False
    End If

    nodeNew.Tag = lnkView

    nodes.Add(nodeNew)

    Return True

  End Function

  ''' <summary>
  ''' Depth-first search that tests each node before its children and returns the first match in
  ''' tree order, or Nothing when none matches.
  ''' </summary>
  Private Function GetNode(lnkView As ViewLink, lstNodes As System.Windows.Forms.TreeNodeCollection) As TreeNode

    If (lnkView Is Nothing) Then
      Return Nothing
    End If

    If (lstNodes Is Nothing) Then
      Return Nothing
    End If

    For Each nNode As TreeNode In lstNodes
      If (nNode Is Nothing) Then
        Continue For
      End If


      If (lnkView.Equals(nNode.Tag)) Then
        Return nNode
      End If

      Dim result As TreeNode = Me.GetNode(lnkView, nNode.Nodes)

      If (result Is Nothing = False) Then
        Return result
      End If

    Next

    Return Nothing

  End Function

  Private Sub ShowFormView(lnkView As ViewLink)

    If (lnkView Is Nothing) Then
      Return
    End If

    lnkView.Invoke()

  End Sub

#End Region

End Class

End Namespace
