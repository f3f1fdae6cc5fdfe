''' <summary>
''' Builds a two-level tree of command groups when the control loads, and passes a clicked node's
''' command string to CommandSender.Command. Group nodes are added straight to the tree, and AddNode
''' hangs command nodes beneath them with the command stored in Tag, which the click handler reads
''' back.
''' </summary>
Public Class ToolControl
    Private Sub ToolControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim TN As TreeNode
        TN = TreeView1.Nodes.Add("Initialize")
        AddNode(TN, "Do Nothing", "DoNothing")
        AddNode(TN, "Global Scale Factor", "InitSCALEF")
        AddNode(TN, "Peach Installation", "Install")
        AddNode(TN, "Dimension Style", "InitDimStyle")
        AddNode(TN, "AutoCAD Setting", "SetupA4")

        TN = TreeView1.Nodes.Add("Layer")
        AddNode(TN, "Layer C1", "Layer C1")
        AddNode(TN, "Layer S1", "Layer S1")

        TN = TreeView1.Nodes.Add("Space")
        AddNode(TN, "mSpace", "mSpace")
        AddNode(TN, "pSpace", "pSpace")
        AddNode(TN, "", "")
        AddNode(TN, "", "")

        TN = TreeView1.Nodes.Add("Frame")
        AddNode(TN, "Paper A3", "A3")
        AddNode(TN, "Paper A3L", "A3L")
        AddNode(TN, "Paper A3R", "A3R")
        AddNode(TN, "Paper A2", "A2")

        TN = TreeView1.Nodes.Add("Block")
        AddNode(TN, "BlockStair", "BlockStair")
    End Sub

    ''' <summary>
    ''' Tag holds the string passed to CommandSender.Command on click. Command nodes use image 1, while
    ''' group nodes keep the tree's default image 0.
    ''' </summary>
    Private Function AddNode(ByVal n As TreeNode, ByVal txt As String, ByVal com As String) As TreeNode
        Dim NewTN As New TreeNode(txt)
        NewTN.Tag = com
        n.Nodes.Add(NewTN)
        ' All three image indexes are set to 1, so a command node shows the same icon whether or
        ' not it is selected.
        NewTN.SelectedImageIndex = 1
        NewTN.StateImageIndex = 1
        NewTN.ImageIndex = 1
        Return NewTN
    End Function

    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        ' Group nodes have no Tag, and the blank Space entries hold an empty string, which VB's
        ' loose comparison also counts as equal to Nothing, so clicking either sends no command.
        If e.Node.Tag = Nothing Then Exit Sub
        CommandSender.Command(CStr(e.Node.Tag))
    End Sub
End Class
