' Tree nodes that keep a name, display name, description and numeric ID alongside the standard
' node text, and show the description as the tooltip. The base class can hide a node's checkbox by
' sending a native set-item message that clears its state image. It can also report whether the
' node or any of its ancestors is of a given type. The folder, leaf and checkbox subclasses only
' pass their arguments through, so they differ by type alone.
Imports System.Runtime.InteropServices

Public Class BaseTreeNode

    Inherits TreeNode

    Dim m_sNodeName As String
    Dim m_sNodeDisplayName As String
    Dim m_sNodeDescription As String
    Dim m_nNodeID As Integer = -1

    Public Sub New(ByVal sName As String, ByVal sDisplayName As String, ByVal sDescription As String, ByVal nNodeID As Integer)
        ' Only the display name becomes the visible Text; the name is stored separately and is
        ' never shown.
        MyBase.New(text:=sDisplayName)

        Me.m_nNodeID = nNodeID
        Me.m_sNodeName = sName
        Me.m_sNodeDisplayName = sDisplayName
        Me.m_sNodeDescription = sDescription
        Me.ToolTipText = sDescription

    End Sub

    Public ReadOnly Property NodeName() As String
        Get
            Return Me.m_sNodeName
        End Get
    End Property

    Public ReadOnly Property NodeDisplayName() As String
        Get
            Return Me.m_sNodeDisplayName
        End Get
    End Property

    Public ReadOnly Property NodeDescription() As String
        Get
            Return Me.m_sNodeDescription
        End Get
    End Property

    Public ReadOnly Property NodeID() As Integer
        Get
            Return Me.m_nNodeID
        End Get
    End Property

    ''' <summary>
    ''' The node must already be in a TreeView whose handle exists, because this reads the tree's
    ''' Handle. Index 0 selects no state image, which removes the checkbox.
    ''' </summary>
    Public Sub HideCheckbox()
        SetStateImageIndex(0)
    End Sub

    Private Sub SetStateImageIndex(ByVal index As Integer)
        Dim tvi As New TVITEM()
        tvi.hItem = Me.Handle
        tvi.mask = TVIF_STATE
        tvi.stateMask = TVIS_STATEIMAGEMASK
        ' The state image index occupies bits 12 to 15 of state, so index 1 becomes 4096; the
        ' state mask limits the change to those bits and leaves the other state flags alone.
        tvi.state = index << 12
        SendMessage(Me.TreeView.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub

#Region "Win32 API Calls"

    ' The tree view item that the set-item message reads (mask, hItem, state and stateMask are used here).
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure TVITEM
        Public mask As Integer
        Public hItem As IntPtr
        Public state As Integer
        Public stateMask As Integer
        Public pszText As IntPtr
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As IntPtr
    End Structure

    <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByRef lParam As TVITEM) As Integer
    End Function

#End Region


    '
    ' Derived classes can shadow ImageKey and route its setter to this method.
    '
    Protected Sub SetImagesByKey(ByVal key As String)
        '
        ' Most setups should assign both the regular and selected image the same, 
        ' so this code alleviates coding the assignment all over the place.
        '
        MyBase.ImageKey = key
        MyBase.SelectedImageKey = key
    End Sub

    ''' <summary>
    ''' Tests the node itself, then each parent up to the root, whose Parent is Nothing. A
    ''' CheckboxTreeNode under a FolderTreeNode matches GetType(FolderTreeNode), and also
    ''' GetType(LeafTreeNode) through its own base class.
    ''' </summary>
    Public Function DescendsFromType(ByVal t As Global.System.Type) As Boolean
        Dim CurrentNode As TreeNode = Me

        While Not CurrentNode Is Nothing

            If (t.IsAssignableFrom(CurrentNode.GetType())) Then
                Return (True)
            End If

            CurrentNode = CurrentNode.Parent

        End While

        Return (False)

    End Function
End Class

''' <summary>
''' Adds nothing beyond the base constructor; only its type differs.
''' </summary>
Public Class FolderTreeNode

    Inherits BaseTreeNode

    Public Sub New(ByVal sName As String, ByVal sDisplayName As String, ByVal sDescription As String, ByVal nNodeID As Integer)
        Mybase.New(sName:=sName, sDisplayName:=sDisplayName, sDescription:=sDescription, nNodeID:=nNodeID)
    End Sub
End Class

Public Class LeafTreeNode

    Inherits BaseTreeNode

    Public Sub New(ByVal sName As String, ByVal sDisplayName As String, ByVal sDescription As String, ByVal nNodeID As Integer)
        Mybase.New(sName:=sName, sDisplayName:=sDisplayName, sDescription:=sDescription, nNodeID:=nNodeID)
    End Sub

End Class

Public Class CheckboxTreeNode

    Inherits LeafTreeNode

    Public Sub New(ByVal sName As String, ByVal sDisplayName As String, ByVal sDescription As String, ByVal nNodeID As Integer)
        MyBase.New(sName:=sName, sDisplayName:=sDisplayName, sDescription:=sDescription, nNodeID:=nNodeID)

    End Sub

End Class
