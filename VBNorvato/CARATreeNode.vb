''' <summary>
''' Builds a tree whose node IDs come from one counter per tree. New(True) makes a root with a new
''' counter, and addChildNodes gives each child the next counter value as ID, the parent's ID as
''' ParentID, a Parent link and the same counter, then appends it to Nodes. A node without a
''' counter, as after New(), makes the call fail inside its Try, so addChildNodes returns Nothing.
''' </summary>
Public Class CARATreeNode
    Public ID As String
    Public Text As String
    Public Tag As Object
    Public ParentID As String
    Public Parent As CARATreeNode
    Public Nodes As New ArrayList
    Public ImageIndex As Integer
    Private compteurID As CARATreeNodeID = Nothing
    Private ind As Integer

    Public Sub New()
    End Sub
    Public Sub New(ByVal root As Boolean)
        If root Then compteurID = New CARATreeNodeID() Else compteurID = Nothing
    End Sub
    Public Sub New(ByVal pID As String, ByVal uID As String, ByVal t As String, ByVal tag As Object)
        ID = uID
        ParentID = pID
        Text = t
        Me.Tag = tag
    End Sub
    Public Sub Unload()
        Do While Nodes.Count > 0
            Dim nd As CARATreeNode = Nodes(0)
            nd.Unload()
            nd = Nothing
            Nodes.RemoveAt(0)
        Loop
    End Sub
    Public Function addChildNodes(ByVal t As String, ByVal tg As Object) As CARATreeNode
        Try
            Dim nd As New CARATreeNode(ID, compteurID.NextID(), t, tg)

            nd.compteurID = compteurID
            nd.Parent = Me
            nd.ind = Nodes.Add(nd)
            Return nd
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' With all set, every descendant is counted: a root with two children, one of which has three
    ''' children, gives 2 + 3 = 5.
    ''' </summary>
    Public Function GetNodeCount(ByVal all As Boolean) As Integer
        Dim i As Integer
        Dim t As CARATreeNode
        If Not all Then
            Return Nodes.Count
        Else
            GetNodeCount = Nodes.Count
            For i = 0 To Nodes.Count - 1
                t = Nodes(i)
                GetNodeCount += t.GetNodeCount(True)
            Next
        End If
    End Function
    Public Function index() As Integer
        If Parent Is Nothing Then Return 0
        Return Parent.Nodes.IndexOf(Me)
    End Function
End Class
''' <summary>
''' Counts from 0, so the first ID issued is "1".
''' </summary>
Public Class CARATreeNodeID
    Dim TNID As Long = 0
    Public Function NextID() As String
        TNID = TNID + 1
        Return TNID.ToString
    End Function
End Class
