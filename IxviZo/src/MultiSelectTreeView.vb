Namespace Tools
    ''' <summary>
    ''' A TreeView with several selected nodes: a click selects one node, Ctrl-click adds or removes
    ''' a node, Shift-click the visible nodes from the last clicked one. Selected nodes are drawn
    ''' highlighted (DrawMode OwnerDrawText).
    ''' </summary>
    Public Class MultiSelectTreeView
        Inherits TreeView

        Private _selectedNodes As New List(Of TreeNode)
        Private _lastNode As TreeNode
        Private _blnChanged As Boolean

        Public Property SelectedNodes As List(Of TreeNode)
            Get
                Return _selectedNodes
            End Get
            Set(ByVal value As List(Of TreeNode))
                _selectedNodes = value
                Invalidate()
            End Set
        End Property

        Public Sub SelectNode(ByVal node As TreeNode)
            If Not _selectedNodes.Contains(node) Then _selectedNodes.Add(node)
            Invalidate()
        End Sub

        Public Sub DeselectNode(ByVal node As TreeNode)
            _selectedNodes.Remove(node)
            Invalidate()
        End Sub

        Private Sub ChangeSelection(ByVal node As TreeNode)
            If (ModifierKeys And Keys.Control) = Keys.Control Then
                If _selectedNodes.Contains(node) Then DeselectNode(node) Else SelectNode(node)
            ElseIf (ModifierKeys And Keys.Shift) = Keys.Shift AndAlso _lastNode IsNot Nothing Then
                Dim first As TreeNode = If(_lastNode.Bounds.Y <= node.Bounds.Y, _lastNode, node)
                Dim last As TreeNode = If(first Is node, _lastNode, node)
                Do While first IsNot Nothing
                    SelectNode(first)
                    If first Is last Then Exit Do
                    first = first.NextVisibleNode
                Loop
            Else
                _selectedNodes.Clear()
                SelectNode(node)
            End If
            _lastNode = node
            _blnChanged = True
        End Sub

        Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
            ' Mono moves the selection on when the selected node is removed, even to a node removed
            ' with it, as in Nodes.Clear(); Windows raises no selection then.
            Dim top As TreeNode = e.Node
            Do While top IsNot Nothing AndAlso top.Parent IsNot Nothing
                top = top.Parent
            Loop
            If top IsNot Nothing AndAlso Not Nodes.Contains(top) Then e.Cancel = True
            MyBase.OnBeforeSelect(e)
            If Not e.Cancel AndAlso e.Node IsNot Nothing Then ChangeSelection(e.Node)
        End Sub

        Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
            ' A click on the node that is already selected raises no BeforeSelect.
            If Not _blnChanged AndAlso e.Button = MouseButtons.Left Then ChangeSelection(e.Node)
            _blnChanged = False
            MyBase.OnNodeMouseClick(e)
        End Sub

        ' Only the nodes in SelectedNodes are drawn highlighted, the TreeView's own SelectedNode too.
        Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
            Dim blnSelected As Boolean = _selectedNodes.Contains(e.Node)
            Using brush As New SolidBrush(If(blnSelected, SystemColors.Highlight, BackColor))
                e.Graphics.FillRectangle(brush, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, e.Node.Text, If(e.Node.NodeFont, Font), e.Bounds, If(blnSelected, SystemColors.HighlightText, ForeColor), TextFormatFlags.VerticalCenter)
            MyBase.OnDrawNode(e)
        End Sub
    End Class
End Namespace
