Public Class BaseTreeView

    Inherits TreeView
    '
    ' These are used to overcome the TreeView's desire to keep its highlight color when out of focus
    '
    Private m_CurTreeNode As TreeNode = Nothing
    Private m_PrevTreeNode As TreeNode = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub GetNodeCollection(ByVal t As Type, ByVal lstNodes As List(Of BaseTreeNode))
        Me.GetNodeCollection(MyBase.Nodes, t, lstNodes)
    End Sub

    ''' <summary>
    ''' Walks depth-first, adding each parent before its children. It appends to lstNodes without
    ''' clearing it. Every node reached must be a BaseTreeNode, because the loop casts each one.
    ''' </summary>
    Public Sub GetNodeCollection(ByVal tnc As TreeNodeCollection, ByVal t As Type, ByVal lstNodes As List(Of BaseTreeNode))
        '
        ' base case
        '
        Dim tn As BaseTreeNode

        For Each tn In tnc
            If (t.IsAssignableFrom(tn.GetType())) Then
                lstNodes.Add(tn)
            End If

            '
            ' recursive case
            '
            Me.GetNodeCollection(tn.Nodes, t, lstNodes)
        Next
    End Sub

    Public Function GetAllNodesCollection() As List(Of BaseTreeNode)
        Dim retList As New List(Of BaseTreeNode)
        Me.GetNodeCollection(MyBase.Nodes, GetType(BaseTreeNode), retList)
        Return (retList)
    End Function

    Public Function GetCheckboxNodeCollection() As List(Of BaseTreeNode)
        Dim retList As New List(Of BaseTreeNode)
        Me.GetNodeCollection(MyBase.Nodes, GetType(CheckboxTreeNode), retList)
        Return (retList)
    End Function

    Protected Overrides Sub OnAfterSelect(ByVal e As System.Windows.Forms.TreeViewEventArgs)
        '
        ' This can happen when a node is created and selected.
        '
        If (MyBase.SelectedNode Is Nothing) Then
            Return
        End If

        ' Only the previous selection has its highlight cleared. Setting BackColor to Nothing
        ' gives the node back the tree's default colour.
        m_PrevTreeNode = m_CurTreeNode
        m_CurTreeNode = MyBase.SelectedNode

        If (Not (m_PrevTreeNode Is Nothing)) Then
            m_PrevTreeNode.BackColor = Nothing
        End If

        m_CurTreeNode.BackColor = DISABLED_TREENODE_HIGHLIGHT_COLOR
        '
        ' Finally, allow the base class to raise the event
        '
        MyBase.OnAfterSelect(e)
    End Sub

    Public Sub HideUnwantedCheckboxes()
        Dim basenodes As List(Of BaseTreeNode) = Me.GetAllNodesCollection()
        Dim basenode As BaseTreeNode

        For Each basenode In basenodes
            '
            ' For each node in our collection of ALL nodes, if that node isn't a CheckboxTreeNode, hide
            ' the checkbox.
            '
            If (Not (TypeOf basenode Is CheckboxTreeNode)) Then
                basenode.HideCheckbox()
            End If
        Next
    End Sub

    Public Sub SetTopLevelNodesBold()
        ' One bold font is shared by every top-level node. Child nodes keep the tree font.
        Dim treeNodeFont As Font = New Font(Me.Font, FontStyle.Bold)
        Dim thisNode As TreeNode

        For Each thisNode In MyBase.Nodes
            thisNode.NodeFont = treeNodeFont
            ' Reassigning Text makes the tree measure the node again, so the wider bold text is
            ' not clipped.
            thisNode.Text += String.Empty
        Next
    End Sub

    '
    ' Scrolls the treeview back to its left edge when overlays push the horizontal scroll.
    ' 
    Public Sub RemoveHorizontalScroll()
        ' Only the horizontal scroll position changes. The vertical position is kept.
        SendMessage(Me.Handle, WM_HSCROLL, 6, 0)
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        '
        ' Select the node under the mouse for any button
        '
        Me.SelectedNode = Me.GetNodeAt(New Point(e.X, e.Y))
        MyBase.OnMouseClick(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        '
        ' Swallow left double-clicks on leaf nodes (WM_LBUTTONDBLCLK)
        '
        If (m.Msg = WM_LBUTTONDBLCLK) Then
            ' With nothing selected, the double-click goes to the base tree unchanged.
            If (Me.SelectedNode Is Nothing) Then
                MyBase.WndProc(m)
                Return
            End If

            ' The test uses the selected node, not the node under the cursor.
            Dim bIsLeaf As Boolean = (Me.SelectedNode.Nodes.Count = 0)

            If (bIsLeaf) Then
                ' The message is not passed on, so the base tree never handles a double-click on a
                ' leaf.
                m.Result = IntPtr.Zero
                Return
            End If
        End If

        MyBase.WndProc(m)
    End Sub

End Class
