Imports RALVONO.Common.Base
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' Tree view with touch-height rows, a hand-painted multi-selection list, sibling
''' auto-collapse, click-to-toggle and change flagging. SelectedNodes holds the multi-selection,
''' and the base SelectedNode stays the single current node.
''' </summary>
Public Class RALVONOTreeView
    Inherits TreeView
    Implements IControlChanged


    Private m_HasChanged As Boolean = False


    'Added property to allow control not to be included in changed control checking
    Private m_IncludeInChangedChecking As Boolean = True

    <DefaultValue(True)> _
    Public Property IncludeInChangedChecking() As Boolean Implements RALVONO.Common.Base.IControlChanged.IncludeInChangedChecking
        Get
            Return m_IncludeInChangedChecking
        End Get
        Set(ByVal value As Boolean)
            m_IncludeInChangedChecking = value
        End Set
    End Property

    Public Property HasChanged() As Boolean Implements RALVONO.Common.Base.IControlChanged.HasChanged
        Get
            ' Reading goes through ControlChangedManagement with the inclusion setting and the
            ' stored flag. The setter only stores the flag.
            Return ControlChangedManagement.CalculateHasChanged(Me, m_IncludeInChangedChecking, m_HasChanged)
        End Get
        Set(ByVal Value As Boolean)
            m_HasChanged = Value
        End Set
    End Property

    Private m_AutoCollapseSiblings As Boolean = False
    <DefaultValue(False)> _
    Public Property AutoCollapseSiblings() As Boolean
        Get
            Return m_AutoCollapseSiblings
        End Get
        Set(ByVal value As Boolean)
            m_AutoCollapseSiblings = value
        End Set
    End Property


    Private m_AutoExpandSelectedNode As Boolean = False
    ' Makes sure that when a node is selected by a single action within the
    ' tree, then that is expanded. For example, when selecting an unexpanded
    ' node, or in multiselect mode when using shift-up/down to increase
    ' the number of selected nodes.
    <DefaultValue(False)> _
    Public Property AutoExpandSelectedNode() As Boolean
        Get
            Return m_AutoExpandSelectedNode
        End Get
        Set(ByVal value As Boolean)
            m_AutoExpandSelectedNode = value
        End Set
    End Property

    Private m_ToggleNodeExpansionOnMouseClick As Boolean = False
    ' Makes sure that the selected node expands or contracts when it is 
    ' re-clicked by the mouse, in addition to the expand/contract controls
    ' at the left of each node.
    <DefaultValue(False)> _
    Public Property ToggleNodeExpansionOnMouseClick() As Boolean
        Get
            Return m_ToggleNodeExpansionOnMouseClick
        End Get
        Set(ByVal value As Boolean)
            m_ToggleNodeExpansionOnMouseClick = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ItemHeight = 40
    End Sub 'New

#Region " Multi-Selection Stuff "

    Private m_SelectedNodeChanged As Boolean
    Private m_MouseDownNodeIsExpanded As Boolean
    Private m_InCollapseSiblingNodes As Boolean
    Private m_InSelect As Boolean
    Private m_SelectedNodes As List(Of TreeNode) = New List(Of TreeNode)

    Private m_ShiftSelectAnchorNode As TreeNode

    Private m_MultiSelect As Boolean
    <DefaultValue(False)> _
    Public Property MultiSelect() As Boolean
        Get
            Return m_MultiSelect
        End Get
        Set(ByVal value As Boolean)
            m_MultiSelect = value
            If Not value Then
                ' Turning multi-select off drops the list and unpaints its nodes. Turning it
                ' on leaves the selection as it is.
                SelectedNodes = Nothing
            End If
        End Set
    End Property

    Public Shadows Property SelectedNode() As TreeNode
        Get
            Return MyBase.SelectedNode
        End Get
        Set(ByVal value As TreeNode)
            MyBase.SelectedNode = value
            ' Clearing the selection also clears and unpaints the multi-selection. A non-empty
            ' value leaves the list alone, and OnAfterSelect updates it.
            If value Is Nothing Then
                RemovePaintFromNodes()
                m_SelectedNodes.Clear()
                PaintSelectedNodes()
            End If
        End Set
    End Property


    Public Property SelectedNodes() As Generic.List(Of TreeNode)
        Get
            Return m_SelectedNodes
        End Get
        Set(ByVal value As Generic.List(Of TreeNode))
            ' Nothing is accepted and becomes an empty list, so the getter never returns
            ' Nothing.
            If value Is Nothing Then value = New List(Of TreeNode)
            RemovePaintFromNodes()
            ' Another list instance is emptied before it is replaced, so a list taken earlier
            ' from the getter is left empty; the same instance given back keeps its nodes. The
            ' new list is kept as given, not copied.
            If value IsNot m_SelectedNodes Then m_SelectedNodes.Clear()
            m_SelectedNodes = value
            PaintSelectedNodes()
        End Set
    End Property

#End Region

#Region " Collapse Sibling Nodes "

    Private m_CollapseSiblingsRequired As Boolean

#End Region

#Region "Mouse Up/Down "

    Private m_MouseDown As Boolean

#End Region

    Public Sub AddNode(ByVal i_Node As TreeNode, ByVal i_CurrentNode As TreeNode, ByVal i_Index As Integer, ByVal i_IsRoot As Boolean)
        ' With no current node, i_IsRoot inserts under the first top-level node, which must
        ' exist; otherwise the node goes into the top level. With a current node, i_IsRoot
        ' inserts beside it in its parent's collection, so it must have a parent; otherwise
        ' the node becomes its child.
        If i_CurrentNode Is Nothing Then
            If i_IsRoot Then
                Nodes(0).Nodes.Insert(i_Index, i_Node)
            Else
                Nodes.Insert(i_Index, i_Node)
            End If
        Else
            If i_IsRoot Then
                i_CurrentNode.Parent.Nodes.Insert(i_Index, i_Node)
            Else
                i_CurrentNode.Nodes.Insert(i_Index, i_Node)
            End If
        End If
        HasChanged = True
    End Sub

    Public Sub RemoveNode(ByVal i_Node As TreeNode)
        Nodes.Remove(i_Node)
        HasChanged = True
    End Sub

    ''' <summary>
    ''' Depth-first search comparing each node's Tag.ToString with i_NodeTag. Nodes without a
    ''' Tag are skipped, but their children are still searched.
    ''' </summary>
    Public Function NodeExists(ByVal i_NodeTag As String) As Boolean
        Dim TN As TreeNode
        For Each TN In Nodes
            If NodeExistsInOrAsNode(i_NodeTag, TN) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub CollapseSiblingNodes(ByVal Node As TreeNode)
        Dim Collection As TreeNodeCollection
        Dim Index As Integer
        Dim N As TreeNode

        If Node Is Nothing Then Exit Sub

        ' While this is set, OnBeforeCollapse neither moves the selection nor calls the base,
        ' so no BeforeCollapse event is raised for these collapses. Finally clears it even if
        ' a collapse throws.
        m_InCollapseSiblingNodes = True
        Try

            Index = Node.Index
            If Node.Parent Is Nothing Then
                Collection = Nodes
            Else
                Collection = Node.Parent.Nodes
            End If

            For Each N In Collection
                ' Within one collection the Index identifies the node itself, which is left as
                ' it is.
                If N.Index <> Index Then
                    If N.IsExpanded Then N.Collapse()
                End If
            Next
        Finally
            m_InCollapseSiblingNodes = False
        End Try
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim Params As CreateParams = MyBase.CreateParams
            ' ORs one extra style bit into the native window style and keeps every bit the
            ' base class sets.
            Params.Style = Params.Style Or &H100000
            Return Params
        End Get
    End Property

#Region " Private functions "

    ''' <summary>
    ''' Two top-level nodes count as siblings, and so does a node with itself. Nodes with
    ''' different parents fall through to the default False.
    ''' </summary>
    Protected Function IsSelfOrSibling(ByVal i_NodeA As TreeNode, ByVal i_NodeB As TreeNode) As Boolean
        ' Return true if the nodes are siblings.
        If i_NodeA.Parent Is Nothing AndAlso i_NodeB.Parent Is Nothing Then
            Return True
        ElseIf i_NodeA.Parent Is Nothing OrElse i_NodeB.Parent Is Nothing Then
            Return False
        Else
            If i_NodeA.Parent Is i_NodeB.Parent Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Drops only this node's collection, including the node itself, from the selection.
    ''' Selected nodes elsewhere in the tree stay selected, and no colours change here.
    ''' </summary>
    Protected Sub ClearSelectedSiblings(ByVal i_Node As TreeNode)
        Dim NC As TreeNodeCollection, N As TreeNode
        If i_Node.Parent Is Nothing Then
            NC = Nodes
        Else
            NC = i_Node.Parent.Nodes
        End If
        For Each N In NC
            m_SelectedNodes.Remove(N)
        Next
    End Sub

    Private Function NodeExistsInOrAsNode(ByVal i_Tag As String, ByVal i_TreeNode As TreeNode) As Boolean
        If Not i_TreeNode.Tag Is Nothing AndAlso i_TreeNode.Tag.ToString = i_Tag Then
            Return True
        Else
            Dim TN As TreeNode
            For Each TN In i_TreeNode.Nodes
                If NodeExistsInOrAsNode(i_Tag, TN) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Private Sub RemovePaintFromNodes()
        ' An empty list has no painting to undo.
        If m_SelectedNodes.Count = 0 Then Exit Sub

        ' Remove current node colouring
        Dim N As TreeNode
        ' A fresh node's colours are the defaults, so unpainted nodes look like nodes that
        ' were never highlighted.
        Dim New_BackColor As Color = (New TreeNode).BackColor
        Dim New_ForeColor As Color = (New TreeNode).ForeColor
        For Each N In m_SelectedNodes
            N.BackColor = New_BackColor
            N.ForeColor = New_ForeColor
        Next
    End Sub

    Private Sub PaintSelectedNodes()
        If m_SelectedNodes.Count = 0 Then Exit Sub

        ' Paint selected nodes with highlight colours.
        Dim N As TreeNode
        Dim New_BackColor As Color = (New TreeNode).BackColor
        Dim New_ForeColor As Color = (New TreeNode).ForeColor
        For Each N In m_SelectedNodes
            ' Highlight colours are used only while the tree has focus. Otherwise an
            ' InactiveBorder background with the default text colour keeps the selection
            ' visible.
            If Me.Focused Then
                N.BackColor = SystemColors.Highlight
                N.ForeColor = SystemColors.HighlightText
            Else
                N.BackColor = SystemColors.InactiveBorder
                N.ForeColor = New_ForeColor
            End If
        Next
    End Sub

#End Region

#Region " Events "

    Private Sub RALVONOTreeView_AfterCheck(ByVal Sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterCheck
        HasChanged = True

    End Sub


    Private Sub RALVONOTreeView_AfterLabelEdit(ByVal Sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Me.AfterLabelEdit
        HasChanged = True
    End Sub


    Protected Overrides Sub OnBeforeCollapse(ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        If Not m_InCollapseSiblingNodes Then

            ' Contains checks direct children only, so a selected grandchild does not move the
            ' selection.
            If e.Node.Nodes.Contains(SelectedNode) Then
                ' Make the item being collapsed the selected node
                ' to stop the controls scrolling vertically on collapse.
                ' otherwise bad for the touchscreen!
                SelectedNode = e.Node
            End If
            MyBase.OnBeforeCollapse(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        m_MouseDown = True
        m_CollapseSiblingsRequired = False
        ' Before mouse down sets prior clicked node to current selected node.
        ' In this situation the previous node has already been collapsed.
        Dim N As TreeNode = GetNodeAt(e.X, e.Y)
        ' Empty space gives Nothing. If a node was selected, the shadowed setter below then
        ' clears the multi-selection too.
        m_SelectedNodeChanged = Not N Is SelectedNode
        If m_SelectedNodeChanged Then
            ' Force selection of node BEFORE expansion or contraction occurs,
            ' so that the current 'active' node is set in siblings, but 
            ' existing siblings remain contracted. Mouse up will complete
            ' the de-selection of any sibling nodes, if required
            SelectedNode = GetNodeAt(e.X, e.Y)
        End If
        If SelectedNode Is Nothing Then
            m_MouseDownNodeIsExpanded = False
        Else
            ' Expansion is recorded before the base handles the press, which may itself expand
            ' or collapse the node. The toggle in OnMouseUp inverts this earlier state.
            m_MouseDownNodeIsExpanded = SelectedNode.IsExpanded
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If m_MouseDown Then
            m_MouseDown = False

            ' If we were to collapse any other expanded sibling(s), then must
            ' select into the new node first so it is expanded, and then collapse
            ' the siblings (if any), otherwise it is not possible to re-expand
            ' the siblings again
            Dim N As TreeNode = GetNodeAt(e.X, e.Y)
            ' OnAfterSelect sets this when a selection happened during the press, so sibling
            ' collapse waits until release.
            If m_CollapseSiblingsRequired Then
                CollapseSiblingNodes(SelectedNode)
                m_CollapseSiblingsRequired = False
            End If

            If e.Button = MouseButtons.Left AndAlso Not SelectedNode Is Nothing Then
                If m_SelectedNodeChanged Then
                    ' If left mouse click has descended the tree (clicked on child),
                    ' then will want to make the node 'open' if required
                    If AutoExpandSelectedNode Then SelectedNode.Expand()
                Else
                    ' Deal with case that is to toggle the node if the same node is clicked after it is selected
                    If ToggleNodeExpansionOnMouseClick Then
                        If m_MouseDownNodeIsExpanded Then
                            SelectedNode.Collapse()
                        Else
                            SelectedNode.Expand()
                        End If
                    End If
                End If

            End If
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnBeforeSelect(ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        ' Marks a selection in progress so OnAfterExpand does not re-select. It is cleared at
        ' the end of OnAfterSelect.
        m_InSelect = True
        MyBase.OnBeforeSelect(e)
        ' A cancelled selection never reaches OnAfterSelect, so the mark is cleared here.
        If e.Cancel Then m_InSelect = False
    End Sub

    Protected Overrides Sub OnAfterSelect(ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Note the processing of multiple node selection occurs BEFORE 
        ' collapse of sibling nodes, otherwise clicking on another node
        ' which had siblings would collapse anyway (good for single select mode)

        ' Implement multiselection functonality
        If MultiSelect Then

            ' Cater for ctrl-click (have to handle manually)
            Dim CtrlClick As Boolean = (Control.ModifierKeys And Keys.Control) <> 0

            ' Cater for shift-click and shift-ctrl unclick (shift plus ctrl released)
            ' First must remove all current selections that we are going to remove
            Dim ShiftClick As Boolean = (Control.ModifierKeys And Keys.Shift) <> 0
            ' Shift ranges stay within one sibling collection. A node outside the anchor's
            ' collection becomes the new anchor and is added on its own.
            If ShiftClick Then
                If m_ShiftSelectAnchorNode Is Nothing Then
                    m_ShiftSelectAnchorNode = e.Node
                Else
                    ' If shift selecting a node which is not a sibling of the first shift selected node, 
                    ' then make the newly selected node the new anchor, and treat as a single node click
                    ' (otherwise, siblings of different nodes will become inter-linked.
                    If Not IsSelfOrSibling(e.Node, m_ShiftSelectAnchorNode) Then
                        m_ShiftSelectAnchorNode = e.Node
                    End If
                End If
                ' Unpaint first so that nodes removed below lose their highlight. The repaint
                ' afterwards covers the list that remains.
                RemovePaintFromNodes()
                ' If we have an anchor node which is not the node just chosen (which will
                ' also happen if it is not a sibling of the anchor node) then must
                ' remove any existing multi-selected nodes.
                If Not (e.Node Is m_ShiftSelectAnchorNode) Then
                    ' Without Ctrl the range replaces earlier selections among these siblings.
                    ' With Ctrl it is added to them.
                    If Not CtrlClick Then
                        ClearSelectedSiblings(e.Node)
                    End If
                    ' Find the node at the start of the shift (could be current or previous - may have been moved up the tree)
                    Dim FirstNode As TreeNode
                    Dim LastNode As TreeNode
                    ' Index order decides the walk direction. Example: with the anchor at
                    ' index 2, a click at index 5 queues nodes 2 to 5, and a click at index 0
                    ' queues 0 to 2.
                    If e.Node.Index < m_ShiftSelectAnchorNode.Index Then
                        FirstNode = e.Node ' Moved up the tree
                        LastNode = m_ShiftSelectAnchorNode
                    Else
                        FirstNode = m_ShiftSelectAnchorNode
                        LastNode = e.Node ' Moved down the tree
                    End If
                    Dim NodesToAdd As New Generic.Queue(Of TreeNode), N As TreeNode
                    N = FirstNode
                    ' Both ends share one collection because of the anchor rule above, so
                    ' NextNode reaches LastNode. Nodes already selected are not added twice.
                    While True
                        If Not m_SelectedNodes.Contains(N) Then
                            NodesToAdd.Enqueue(N)
                        End If
                        If N Is LastNode Then
                            Exit While
                        End If
                        N = N.NextNode
                    End While
                    m_SelectedNodes.AddRange(NodesToAdd)
                Else
                    If Not m_SelectedNodes.Contains(e.Node) Then
                        m_SelectedNodes.Add(e.Node)
                    End If
                End If
                ' Paint selected nodes
                PaintSelectedNodes()
            Else
                ' A click without Shift always resets the anchor to the clicked node.
                m_ShiftSelectAnchorNode = e.Node
                ' Ctrl-click only adds, and an already selected node stays selected.
                If CtrlClick Then
                    If Not m_SelectedNodes.Contains(e.Node) Then
                        m_SelectedNodes.Add(e.Node)
                    End If
                    PaintSelectedNodes()
                Else
                    If m_SelectedNodes.Count > 0 Then
                        RemovePaintFromNodes()
                        m_SelectedNodes.Clear()
                    End If
                    ' Add the selected node
                    m_SelectedNodes.Add(e.Node)
                    PaintSelectedNodes()
                End If
            End If
        End If

        ' Deal with collapsing sibling nodes feature
        If AutoCollapseSiblings Then
            ' During a mouse press the collapse waits for OnMouseUp, which first lets the new
            ' node finish expanding. Keyboard and code selections collapse at once.
            If m_MouseDown Then
                m_CollapseSiblingsRequired = True
            Else
                CollapseSiblingNodes(SelectedNode)
            End If
        End If
        m_InSelect = False
        MyBase.OnAfterSelect(e)
    End Sub

    Protected Overrides Sub OnAfterExpand(ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' An expansion caused by a selection does not re-select and skips the base, so
        ' AfterExpand is not raised then. Any other expansion selects the expanded node.
        If m_InSelect Then Exit Sub
        SelectedNode = e.Node
        MyBase.OnAfterExpand(e)
    End Sub

#End Region

    Private Sub RALVONOTreeView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Repainting on every focus change switches between the active and inactive highlight
        ' colours.
        PaintSelectedNodes()
    End Sub

    Private Sub RALVONOTreeView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        PaintSelectedNodes()
    End Sub
End Class
