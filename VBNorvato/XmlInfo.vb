' Wraps an XmlDocument with a movable cursor (NodeActuel) so callers can walk and edit XML the way
' they walk folders. CD, up, FindTagWith and the CDFirstChild/CDNextChild pair move the cursor. MD
' and MDCD add child elements, and the Value, Attribute and XmlValue properties read or write
' relative to wherever the cursor currently sits. Edits are written back to fileName right away
' whenever a file is bound (FileExist) and auto-save is on (saveFile). OpenFile or saveXInfo(fn)
' binds that file. iNode records the cursor's index under its parent while iterating and is reset
' to -1 by the navigation calls.
Imports System.Xml
Public Class XmlInfo
    Private data As XmlDocument
    Private NodeActuel As XmlNode
    Private FileExist As Boolean
    Private saveFile As Boolean
    Private fileName As String
    Private iNode As Integer
    Public Sub New()
        saveFile = True
        FileExist = False
        data = New XmlDocument
        data.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><root />")
        ' The declaration comes first and the root element last, so LastChild is the root element
        ' and the cursor starts on it.
        NodeActuel = data.LastChild
        iNode = -1
    End Sub
    ''' <summary>
    ''' strXml must hold exactly one root element, prefixed here with a declaration. saveFile and
    ''' FileExist keep their default False, so nothing auto-saves until saveXInfo(fn) is called.
    ''' </summary>
    Public Sub New(ByVal strXml As String)
        data = New XmlDocument
        data.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?>" & strXml)
        NodeActuel = data.LastChild
        iNode = -1
    End Sub
    ''' <summary>
    ''' On success the file becomes the auto-save target and the cursor returns to its root. If
    ''' loading throws, False is returned and fileName, FileExist and the cursor fields are not
    ''' updated.
    ''' </summary>
    Public Function OpenFile(ByVal strXml As String) As Boolean
        Try
            data.Load(strXml)
            FileExist = True
            fileName = strXml
            NodeActuel = data.LastChild
            iNode = -1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Appends a child under the cursor without moving it. Save decides the write together with
    ''' FileExist, and saveFile is not consulted. Exceptions from CreateElement, such as for an
    ''' invalid tag name, reach the caller.
    ''' </summary>
    Public Function MD(ByVal TagName As String, ByVal tagValue As String, ByVal AttribName As String, ByVal AttribValue As String, ByVal Save As Boolean) As Boolean
        Dim ele As XmlElement = data.CreateElement(TagName)
        ele.InnerText = tagValue
        If AttribName <> "" Then ele.SetAttribute(AttribName, AttribValue)
        NodeActuel.AppendChild(ele)
        If FileExist And Save Then
            data.Save(fileName)
        End If
        Return True
    End Function
    Public Function MD(ByVal TagName As String, ByVal tagValue As String, ByVal AttribName As String, ByVal AttribValue As String) As Boolean
        Return MD(TagName, tagValue, AttribName, AttribValue, True)
    End Function
    Public Function MD(ByVal TagName As String, ByVal tagValue As String) As Boolean
        Return MD(TagName, tagValue, "", "", True)
    End Function
    ''' <summary>
    ''' Same as MD, but AppendChild returns the appended node, so the cursor descends into the new
    ''' element. Chained calls therefore build nesting, for example MDCD("a") then MDCD("b") gives a
    ''' containing b. Any exception yields False.
    ''' </summary>
    Public Function MDCD(ByVal TagName As String, ByVal tagValue As String, ByVal AttribName As String, ByVal AttribValue As String, ByVal Save As Boolean) As Boolean
        Try
            Dim ele As XmlElement = data.CreateElement(TagName)
            ele.InnerText = tagValue
            If AttribName <> "" Then ele.SetAttribute(AttribName, AttribValue)
            NodeActuel = NodeActuel.AppendChild(ele)
            If FileExist And Save Then
                data.Save(fileName)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function MDCD(ByVal TagName As String, ByVal tagValue As String, ByVal AttribName As String, ByVal AttribValue As String) As Boolean
        Return MDCD(TagName, tagValue, AttribName, AttribValue, True)
    End Function
    Public Function MDCD(ByVal TagName As String) As Boolean
        Return MDCD(TagName, "", "", "", True)
    End Function
    Public Function up() As Boolean
        Return CD("..")
    End Function
    ''' <summary>
    ''' Returns False without writing when no file is bound or auto-save is off.
    ''' </summary>
    Public Function saveXInfo() As Boolean
        If FileExist And saveFile Then
            Try
                data.Save(fileName)
                Return True
            Catch ex As Exception
                Return False
            End Try

        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Binds fn as the target, enabling auto-save for every later edit, then writes immediately.
    ''' </summary>
    Public Function saveXInfo(ByVal fn As String) As Boolean
        FileExist = True
        saveFile = True
        fileName = fn
        Return saveXInfo()
    End Function
    ''' <summary>
    ''' "\" goes to the root element, and ".." climbs one level. Climbing from the root element
    ''' lands on the document node itself, and from there the cursor stays put because the document
    ''' node has no parent.
    ''' </summary>
    Public Function CD(ByVal keyword As String) As Boolean
        If keyword.CompareTo("\") = 0 Then
            NodeActuel = data.LastChild
            iNode = -1
            Return True
        Else
            If keyword.CompareTo("..") = 0 Then
                If NodeActuel.ParentNode IsNot Nothing Then
                    NodeActuel = NodeActuel.ParentNode
                End If
                iNode = -1
                Return True
            Else
                ' Only direct children are searched, and the first whose Name compares equal wins.
                ' On no match the cursor is unchanged and False is returned.
                If NodeActuel.ChildNodes.Count > 0 Then
                    For i As Integer = 0 To NodeActuel.ChildNodes.Count - 1
                        If NodeActuel.ChildNodes(i).Name.CompareTo(keyword) = 0 Then
                            NodeActuel = NodeActuel.ChildNodes(i)
                            iNode = -1
                            Return True
                        End If
                    Next
                End If
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Moves into the first direct child whose attrib attribute equals keyword. Text and other
    ''' non-element children have Nothing for Attributes and are skipped by the first test.
    ''' </summary>
    Public Function FindTagWith(attrib As String, ByVal keyword As String) As Boolean
        If attrib = "" Then
            Return False
        End If
        If NodeActuel.ChildNodes.Count > 0 Then
            For i As Integer = 0 To NodeActuel.ChildNodes.Count - 1
                If NodeActuel.ChildNodes.Item(i).Attributes IsNot Nothing AndAlso NodeActuel.ChildNodes.Item(i).Attributes.GetNamedItem(attrib) IsNot Nothing AndAlso NodeActuel.ChildNodes.Item(i).Attributes.GetNamedItem(attrib).InnerText.CompareTo(keyword) = 0 Then
                    NodeActuel = NodeActuel.ChildNodes(i)
                    iNode = -1
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Default Public Property Value(ByVal keyword As String) As String
        Get
            ' An empty keyword reads the cursor's own text, including all descendant text, with
            ' leading and trailing blanks removed.
            If keyword = "" Then
                Return Trim(NodeActuel.InnerText)
            End If
            If NodeActuel.ChildNodes.Count > 0 Then
                ' Works on a parsed copy of the cursor subtree, so nothing read here can alter the
                ' live document. GetElementsByTagName searches the whole copy in document order,
                ' including the copied cursor node itself. With the cursor on
                ' <a><b><c>1</c></b></a>, keyword "c" returns "1" even though c is a grandchild.
                Dim x As XmlDocument = New XmlDocument
                x.LoadXml(NodeActuel.OuterXml)
                Dim temp As XmlNodeList = x.GetElementsByTagName(keyword)
                If temp.Count > 0 Then
                    Dim tempValue As String = temp.Item(0).InnerText
                    temp = Nothing
                    x = Nothing
                    Return Trim(tempValue)
                End If
            End If
            Return ""
        End Get
        Set(ByVal Va As String)
            If keyword = "" Then
                NodeActuel.InnerText = Va
                If FileExist And saveFile Then
                    data.Save(fileName)
                End If
                Exit Property
            End If
            ' Unlike the getter, the setter only looks at direct children. A keyword found only
            ' deeper, or not at all, produces a new direct child holding Va.
            If NodeActuel.ChildNodes.Count > 0 Then
                For i As Integer = 0 To NodeActuel.ChildNodes.Count - 1
                    If NodeActuel.ChildNodes(i).Name.CompareTo(keyword) = 0 Then
                        NodeActuel.ChildNodes(i).InnerText = Va
                        If FileExist And saveFile Then
                            data.Save(fileName)
                        End If
                        Exit Property
                    End If
                Next
            End If
            Dim ele As XmlElement = data.CreateElement(keyword)
            ele.InnerText = Va
            NodeActuel.AppendChild(ele)
            If FileExist And saveFile Then
                data.Save(fileName)
            End If
        End Set
    End Property
    Public Property Attribute(ByVal keyword As String) As String
        Get
            ' The document node and text nodes have no attribute collection.
            If NodeActuel.Attributes IsNot Nothing AndAlso NodeActuel.Attributes.Count > 0 Then
                If NodeActuel.Attributes.GetNamedItem(keyword) IsNot Nothing Then
                    Return Trim(NodeActuel.Attributes.GetNamedItem(keyword).InnerText)
                End If
            End If
            Return ""
        End Get
        Set(ByVal Va As String)
            Dim att As XmlAttribute = Nothing
            ' Overwrites an existing attribute in place, otherwise creates one and attaches it to
            ' the cursor node. Each path saves when auto-save is active.
            If NodeActuel.Attributes.Count > 0 Then
                If NodeActuel.Attributes.GetNamedItem(keyword) IsNot Nothing Then

                    NodeActuel.Attributes.GetNamedItem(keyword).InnerText = Va
                    If FileExist And saveFile Then
                        data.Save(fileName)
                    End If
                    Exit Property
                End If
            End If


            att = data.CreateAttribute(keyword)
            att.Value = Va
            NodeActuel.Attributes.SetNamedItem(att)

            If FileExist And saveFile Then
                data.Save(fileName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same lookup rules as Value, but returns and assigns markup (InnerXml) untrimmed. Assigned
    ''' text is parsed as XML, so Va must be well-formed content.
    ''' </summary>
    Public Property XmlValue(ByVal keyword As String) As String
        Get
            If keyword = "" Then
                Return NodeActuel.InnerXml
            End If
            If NodeActuel.ChildNodes.Count > 0 Then
                Dim x As XmlDocument = New XmlDocument
                x.LoadXml(NodeActuel.OuterXml)
                Dim temp As XmlNodeList = x.GetElementsByTagName(keyword)
                If temp.Count > 0 Then
                    Dim tempValue As String = temp.Item(0).InnerXml
                    temp = Nothing
                    x = Nothing
                    Return tempValue
                End If
            End If
            Return ""
        End Get
        Set(ByVal Va As String)
            If keyword = "" Then
                NodeActuel.InnerXml = Va
                If FileExist And saveFile Then
                    data.Save(fileName)
                End If
                Exit Property
            End If
            If NodeActuel.ChildNodes.Count > 0 Then
                For i As Integer = 0 To NodeActuel.ChildNodes.Count - 1
                    If NodeActuel.ChildNodes(i).Name.CompareTo(keyword) = 0 Then
                        NodeActuel.ChildNodes(i).InnerXml = Va
                        If FileExist And saveFile Then
                            data.Save(fileName)
                        End If
                        Exit Property
                    End If
                Next
            End If
            Dim ele As XmlElement = data.CreateElement(keyword)
            ele.InnerXml = Va
            NodeActuel.AppendChild(ele)
            If FileExist And saveFile Then
                data.Save(fileName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-only variant of XmlValue that includes the matched element's own tags. An empty keyword
    ''' returns the cursor node's complete markup.
    ''' </summary>
    Public Function OuterXmlValue(ByVal keyword As String) As String
        If keyword = "" Then
            Return NodeActuel.OuterXml
        End If
        If NodeActuel.ChildNodes.Count > 0 Then
            Dim x As XmlDocument = New XmlDocument
            x.LoadXml(NodeActuel.OuterXml)
            Dim temp As XmlNodeList = x.GetElementsByTagName(keyword)
            If temp.Count > 0 Then
                Dim tempValue As String = temp.Item(0).OuterXml
                temp = Nothing
                x = Nothing
                Return tempValue
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' ChildNodes also counts text and comment nodes, so child 0 may be a text node rather than an
    ''' element. With no children the cursor stays and -1 is returned.
    ''' </summary>
    Public Function CDFirstChild() As Integer
        If NodeActuel.ChildNodes.Count > 0 Then
            iNode = 0
            NodeActuel = NodeActuel.ChildNodes(0)
            Return iNode
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' A non-negative iNode means the cursor is currently child iNode of its parent, so the method
    ''' climbs back before stepping to the next sibling. With three children: CDFirstChild returns
    ''' 0, then successive calls return 1, 2, and finally -1 with the cursor back on the parent.
    ''' </summary>
    Public Function CDNextChild() As Integer
        If iNode >= 0 Then
            NodeActuel = NodeActuel.ParentNode
            If NodeActuel.ChildNodes.Count - 1 > iNode Then
                iNode = iNode + 1
                NodeActuel = NodeActuel.ChildNodes(iNode)
                Return iNode
            Else
                ' Back on the parent: the next call starts over at child 0.
                iNode = -1
                Return -1
            End If
        Else
            ' With iNode at -1 the cursor is treated as the parent, so this enters child 0. This
            ' is equivalent to CDFirstChild when the cursor has children.
            If NodeActuel.ChildNodes.Count - 1 > iNode Then
                iNode = iNode + 1
                NodeActuel = NodeActuel.ChildNodes(iNode)
                Return iNode
            Else
                Return -1
            End If
        End If
    End Function
End Class
