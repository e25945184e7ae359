' Stand-in for the Chilkat_v9_5_0 ActiveX library (a commercial native library, not on Linux):
' ChilkatXml over System.Xml and ChilkatCrypt2 (the ARC4 cipher), with only the members the
' program calls. As in the ActiveX library, methods that succeed or fail return 1 or 0, a missing
' node is Nothing and a missing text or attribute is "". A ChilkatXml is a reference to one element
' of a document: the nodes it hands out point into the same tree, so a change through one is seen
' through all.
Imports System.Collections.Generic
Imports System.Xml

Namespace Chilkat_v9_5_0

    Public Class ChilkatXml
        Private node As XmlElement

        Public Property LastErrorText As String = ""
        Public Property LastMethodSuccess As Integer = 1
        Public Property DebugLogFilePath As String = ""

        Public Sub New()
            Dim doc As New XmlDocument
            node = doc.CreateElement("unnamed")
            doc.AppendChild(node)
        End Sub

        Private Sub New(ByVal element As XmlElement)
            node = element
        End Sub

        Private Shared Function Wrap(ByVal element As XmlElement) As ChilkatXml
            If element Is Nothing Then Return Nothing
            Return New ChilkatXml(element)
        End Function

        ''' <summary>Loads a file into this object, which then stands for the document's root.</summary>
        Public Function LoadXmlFile(ByVal fileName As String) As Integer
            Try
                Dim settings As New XmlReaderSettings With {.CheckCharacters = False, .DtdProcessing = DtdProcessing.Ignore}
                Dim doc As New XmlDocument
                Using reader = XmlReader.Create(fileName, settings)
                    doc.Load(reader)
                End Using
                node = doc.DocumentElement
                LastErrorText = ""
                LastMethodSuccess = 1
            Catch ex As Exception
                LastErrorText = "LoadXmlFile failed: " & fileName & vbCrLf & ex.Message
                LastMethodSuccess = 0
            End Try
            Return LastMethodSuccess
        End Function

        Public Property Tag As String
            Get
                Return node.Name
            End Get
            Set(ByVal value As String)
                ' An element cannot be renamed in System.Xml: a new one takes the old one's place.
                Dim renamed = node.OwnerDocument.CreateElement(value)
                For Each attr As XmlAttribute In node.Attributes
                    renamed.SetAttribute(attr.Name, attr.Value)
                Next
                Do While node.HasChildNodes
                    renamed.AppendChild(node.FirstChild)
                Loop
                node.ParentNode.ReplaceChild(renamed, node)
                node = renamed
            End Set
        End Property

        ''' <summary>The element's own text, without that of its children.</summary>
        Public ReadOnly Property Content As String
            Get
                Dim text As New System.Text.StringBuilder
                For Each child As XmlNode In node.ChildNodes
                    If TypeOf child Is XmlCharacterData AndAlso Not TypeOf child Is XmlComment Then text.Append(child.Value)
                Next
                Return text.ToString
            End Get
        End Property

        ''' <summary>The tags from the document's root down to this element, joined by "|".</summary>
        Public ReadOnly Property TagPath As String
            Get
                Dim path As String = node.Name
                Dim parent = TryCast(node.ParentNode, XmlElement)
                Do While parent IsNot Nothing
                    path = parent.Name & "|" & path
                    parent = TryCast(parent.ParentNode, XmlElement)
                Loop
                Return path
            End Get
        End Property

        Public ReadOnly Property NumChildren As Integer
            Get
                Return Elements(node).Count
            End Get
        End Property

        Private Shared Function Elements(ByVal parent As XmlElement, Optional ByVal tagName As String = Nothing) As List(Of XmlElement)
            Dim found As New List(Of XmlElement)
            For Each child As XmlNode In parent.ChildNodes
                If TypeOf child Is XmlElement AndAlso (tagName Is Nothing OrElse child.Name = tagName) Then found.Add(child)
            Next
            Return found
        End Function

        ''' <summary>Follows a path such as "A|B|C", taking the first child with each tag.</summary>
        Private Function FindPath(ByVal tagPath As String) As XmlElement
            Dim current = node
            For Each tagName In tagPath.Split("|"c)
                Dim children = Elements(current, tagName)
                If children.Count = 0 Then Return Nothing
                current = children(0)
            Next
            Return current
        End Function

        Public Function GetSelf() As ChilkatXml
            Return New ChilkatXml(node)
        End Function

        Public Function GetChild(ByVal index As Integer) As ChilkatXml
            Dim children = Elements(node)
            If index < 0 OrElse index >= children.Count Then Return Nothing
            Return Wrap(children(index))
        End Function

        Public Function GetChildWithTag(ByVal tagPath As String) As ChilkatXml
            Return Wrap(FindPath(tagPath))
        End Function

        Public Function GetNthChildWithTag(ByVal tagName As String, ByVal n As Integer) As ChilkatXml
            Dim children = Elements(node, tagName)
            If n < 0 OrElse n >= children.Count Then Return Nothing
            Return Wrap(children(n))
        End Function

        Public Function NumChildrenHavingTag(ByVal tagName As String) As Integer
            Return Elements(node, tagName).Count
        End Function

        Public Function GetChildContent(ByVal tagPath As String) As String
            Dim found = FindPath(tagPath)
            If found Is Nothing Then Return ""
            Return New ChilkatXml(found).Content
        End Function

        Public Function GetAttrValue(ByVal name As String) As String
            Return node.GetAttribute(name)
        End Function

        Public Function AddAttribute(ByVal name As String, ByVal value As String) As Integer
            node.SetAttribute(name, value)
            Return 1
        End Function

        ''' <summary>Removes the element's children, attributes and text.</summary>
        Public Sub Clear()
            node.RemoveAll()
        End Sub

        ''' <summary>
        ''' Breadth-first search of the tree under this element for the next element with the tag,
        ''' starting after afterNode (from the top when it is Nothing). LastMethodSuccess tells
        ''' whether one was found.
        ''' </summary>
        Public Function SearchForTag(ByVal afterNode As ChilkatXml, ByVal tagName As String) As ChilkatXml
            Dim started As Boolean = afterNode Is Nothing
            Dim queue As New Queue(Of XmlElement)
            queue.Enqueue(node)
            Do While queue.Count > 0
                Dim current = queue.Dequeue()
                If started AndAlso current.Name = tagName Then
                    LastMethodSuccess = 1
                    Return Wrap(current)
                End If
                If Not started AndAlso current Is afterNode.node Then started = True
                For Each child In Elements(current)
                    queue.Enqueue(child)
                Next
            Loop
            LastMethodSuccess = 0
            Return Nothing
        End Function
    End Class

    ''' <summary>Encrypts strings with the ARC4 stream cipher, the one algorithm the program sets.</summary>
    Public Class ChilkatCrypt2
        Public Property CryptAlgorithm As String = "aes"
        Public Property KeyLength As Integer = 128
        Public Property EncodingMode As String = "base64"
        Private key As Byte() = New Byte() {}

        Public Sub SetEncodedKey(ByVal keyStr As String, ByVal encoding As String)
            key = Decode(keyStr, encoding)
        End Sub

        Public Function EncryptStringENC(ByVal str As String) As String
            If Not String.Equals(CryptAlgorithm, "arc4", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("ChilkatCrypt2 stand-in: only arc4 is implemented")
            End If
            ' The key is cut or zero-padded to KeyLength bits.
            Dim k(Math.Max(KeyLength \ 8, 1) - 1) As Byte
            Array.Copy(key, k, Math.Min(key.Length, k.Length))
            Return Encode(Arc4(k, System.Text.Encoding.UTF8.GetBytes(str)), EncodingMode)
        End Function

        Private Shared Function Arc4(ByVal k As Byte(), ByVal data As Byte()) As Byte()
            Dim s(255) As Integer
            For i = 0 To 255
                s(i) = i
            Next
            Dim j As Integer = 0
            For i = 0 To 255
                j = (j + s(i) + k(i Mod k.Length)) And 255
                Dim t = s(i) : s(i) = s(j) : s(j) = t
            Next
            Dim result(data.Length - 1) As Byte
            Dim x As Integer = 0, y As Integer = 0
            For n = 0 To data.Length - 1
                x = (x + 1) And 255
                y = (y + s(x)) And 255
                Dim t = s(x) : s(x) = s(y) : s(y) = t
                result(n) = CByte(data(n) Xor s((s(x) + s(y)) And 255))
            Next
            Return result
        End Function

        Private Shared Function Decode(ByVal text As String, ByVal encoding As String) As Byte()
            If String.Equals(encoding, "base64", StringComparison.OrdinalIgnoreCase) Then Return Convert.FromBase64String(text)
            ' hex: pairs of hex digits; anything else in the text is passed over.
            Dim digits As New System.Text.StringBuilder
            For Each c In text
                If Uri.IsHexDigit(c) Then digits.Append(c)
            Next
            Dim bytes(digits.Length \ 2 - 1) As Byte
            For i = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(digits.ToString(i * 2, 2), 16)
            Next
            Return bytes
        End Function

        Private Shared Function Encode(ByVal data As Byte(), ByVal encoding As String) As String
            If String.Equals(encoding, "base64", StringComparison.OrdinalIgnoreCase) Then Return Convert.ToBase64String(data)
            Return BitConverter.ToString(data).Replace("-", "")
        End Function
    End Class

End Namespace
