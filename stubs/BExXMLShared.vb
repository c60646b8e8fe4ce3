' Stand-in for the maker's package dramevel.bi.et.common.BExXMLServices, which can't be had here:
' the XPath reads and writes that the controls call, written from their callers.
Namespace dramevel.bi.et.common.BExXMLServices

    ''' <summary>
    ''' XPath helpers. A node is read and written by one rule: an attribute holds its value, an
    ''' element holds it as its text where it has any, else as its "value" attribute.
    ''' </summary>
    Public Class BExXMLShared

        ''' <summary>
        ''' Writes iValue at iXPath below iNode and creates every step that is missing on the way:
        ''' element steps with an optional prefix, a position predicate ("row[3]" adds rows until a
        ''' third exists), an attribute-equals predicate ("p[@name='Q']") and a last step "@attr".
        ''' A path that starts with "/" starts at the document.
        ''' </summary>
        Public Shared Sub SetXPATHCreating(ByVal iNode As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String, ByVal iValue As String)
            Dim lCurrent As XmlNode = iNode
            If iXPath.StartsWith("/") Then
                If Not TypeOf iNode Is XmlDocument Then lCurrent = iNode.OwnerDocument
                iXPath = iXPath.Substring(1)
            End If
            Dim lSteps As List(Of String) = SplitSteps(iXPath)
            For lStep As Integer = 0 To lSteps.Count - 1
                Dim lName As String = lSteps(lStep)
                If lName.StartsWith("@") Then
                    Dim lAttr As XmlAttribute = CreateAttribute(lCurrent, iNSMgr, lName.Substring(1))
                    lAttr.Value = iValue
                    Exit Sub
                End If
                Dim lNext As XmlNode = SelectSingle(lCurrent, iNSMgr, lName)
                If lNext Is Nothing Then lNext = CreateStep(lCurrent, iNSMgr, lName)
                lCurrent = lNext
            Next
            If lCurrent.HasChildNodes Then
                lCurrent.InnerText = iValue
            Else
                CType(lCurrent, XmlElement).SetAttribute("value", iValue)
            End If
        End Sub

        ''' <summary>
        ''' The value at iXPath below iNode, or DBNull.Value when iNode is Nothing, the path is
        ''' empty or it selects nothing.
        ''' </summary>
        Public Shared Function GetXPATHValueOrDBNULL(ByVal iNode As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String) As Object
            If iNode Is Nothing OrElse String.IsNullOrEmpty(iXPath) Then Return DBNull.Value
            Dim lNode As XmlNode = SelectSingle(iNode, iNSMgr, iXPath)
            If lNode Is Nothing Then Return DBNull.Value
            If TypeOf lNode Is XmlElement AndAlso Not lNode.HasChildNodes Then
                Return CType(lNode, XmlElement).GetAttribute("value")
            End If
            Return lNode.InnerText
        End Function

        ''' <summary>
        ''' Removes every node, element or attribute, that iXPath selects below iNode.
        ''' </summary>
        Public Shared Sub RemoveXPathNodes(ByVal iNode As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String)
            For Each lNode As XmlNode In iNode.SelectNodes(iXPath, iNSMgr)
                If TypeOf lNode Is XmlAttribute Then
                    CType(lNode, XmlAttribute).OwnerElement.Attributes.Remove(CType(lNode, XmlAttribute))
                Else
                    lNode.ParentNode.RemoveChild(lNode)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The layout's path with each key of iArgs replaced by its value.
        ''' </summary>
        Public Shared Function EvalXPATH(ByVal iXPath As String, ByVal iArgs As Hashtable) As String
            If iArgs IsNot Nothing Then
                For Each lEntry As DictionaryEntry In iArgs
                    iXPath = iXPath.Replace(CStr(lEntry.Key), CStr(lEntry.Value))
                Next
            End If
            Return iXPath
        End Function

        Public Shared Function ParseAttrStringVal(ByVal iNode As XmlNode, ByVal iXPath As String, ByVal iDefault As String) As String
            Dim lValue As Object = GetXPATHValueOrDBNULL(iNode, Nothing, iXPath)
            If lValue Is DBNull.Value Then Return iDefault
            Return CStr(lValue)
        End Function

        Public Shared Function ParseAttrBoolVal(ByVal iNode As XmlNode, ByVal iXPath As String, ByVal iDefault As Boolean) As Boolean
            Dim lValue As Object = GetXPATHValueOrDBNULL(iNode, Nothing, iXPath)
            If lValue Is DBNull.Value Then Return iDefault
            Return BExTypeConversions.StringToBool(CStr(lValue))
        End Function

        Private Shared Function SelectSingle(ByVal iNode As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iXPath As String) As XmlNode
            If iNSMgr Is Nothing Then Return iNode.SelectSingleNode(iXPath)
            Return iNode.SelectSingleNode(iXPath, iNSMgr)
        End Function

        ''' <summary>
        ''' Splits a path at the slashes that stand outside predicates and quotes.
        ''' </summary>
        Private Shared Function SplitSteps(ByVal iXPath As String) As List(Of String)
            Dim lSteps As New List(Of String)
            Dim lDepth As Integer = 0
            Dim lQuote As Char = Nothing
            Dim lStart As Integer = 0
            For lPos As Integer = 0 To iXPath.Length - 1
                Dim lChar As Char = iXPath(lPos)
                If lQuote <> Nothing Then
                    If lChar = lQuote Then lQuote = Nothing
                ElseIf lChar = "'"c OrElse lChar = """"c Then
                    lQuote = lChar
                ElseIf lChar = "["c Then
                    lDepth += 1
                ElseIf lChar = "]"c Then
                    lDepth -= 1
                ElseIf lChar = "/"c AndAlso lDepth = 0 Then
                    lSteps.Add(iXPath.Substring(lStart, lPos - lStart))
                    lStart = lPos + 1
                End If
            Next
            lSteps.Add(iXPath.Substring(lStart))
            Return lSteps
        End Function

        ''' <summary>
        ''' Creates the element of one step below iParent, with what its predicate asks for.
        ''' </summary>
        Private Shared Function CreateStep(ByVal iParent As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iStep As String) As XmlNode
            Dim lName As String = iStep
            Dim lPredicate As String = ""
            If iStep.IndexOf("["c) >= 0 Then
                lName = iStep.Substring(0, iStep.IndexOf("["c))
                lPredicate = iStep.Substring(lName.Length + 1, iStep.Length - lName.Length - 2).Trim()
            End If
            Dim lPosition As Integer
            If Integer.TryParse(lPredicate, lPosition) Then
                Dim lCount As Integer = iParent.SelectNodes(lName, iNSMgr).Count
                Dim lNew As XmlElement = Nothing
                For lAdd As Integer = lCount + 1 To lPosition
                    lNew = CreateElement(iParent, iNSMgr, lName)
                Next
                Return lNew
            End If
            Dim lElement As XmlElement = CreateElement(iParent, iNSMgr, lName)
            If lPredicate.StartsWith("@") Then
                Dim lAttrName As String = lPredicate.Substring(1, lPredicate.IndexOf("="c) - 1).Trim()
                Dim lAttrValue As String = lPredicate.Substring(lPredicate.IndexOf("="c) + 1).Trim()
                CreateAttribute(lElement, iNSMgr, lAttrName).Value = lAttrValue.Substring(1, lAttrValue.Length - 2)
            End If
            Return lElement
        End Function

        Private Shared Function CreateElement(ByVal iParent As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iName As String) As XmlElement
            Dim lDoc As XmlDocument = If(TypeOf iParent Is XmlDocument, CType(iParent, XmlDocument), iParent.OwnerDocument)
            Dim lElement As XmlElement
            If iName.IndexOf(":"c) > 0 Then
                Dim lPrefix As String = iName.Substring(0, iName.IndexOf(":"c))
                lElement = lDoc.CreateElement(lPrefix, iName.Substring(lPrefix.Length + 1), iNSMgr.LookupNamespace(lPrefix))
            Else
                lElement = lDoc.CreateElement(iName)
            End If
            iParent.AppendChild(lElement)
            Return lElement
        End Function

        Private Shared Function CreateAttribute(ByVal iElement As XmlNode, ByVal iNSMgr As XmlNamespaceManager, ByVal iName As String) As XmlAttribute
            Dim lElement As XmlElement = CType(iElement, XmlElement)
            If iName.IndexOf(":"c) > 0 Then
                Dim lPrefix As String = iName.Substring(0, iName.IndexOf(":"c))
                Dim lLocal As String = iName.Substring(lPrefix.Length + 1)
                Dim lNamespace As String = iNSMgr.LookupNamespace(lPrefix)
                If lElement.GetAttributeNode(lLocal, lNamespace) Is Nothing Then
                    lElement.SetAttributeNode(lElement.OwnerDocument.CreateAttribute(lPrefix, lLocal, lNamespace))
                End If
                Return lElement.GetAttributeNode(lLocal, lNamespace)
            End If
            If lElement.GetAttributeNode(iName) Is Nothing Then lElement.SetAttribute(iName, "")
            Return lElement.GetAttributeNode(iName)
        End Function

    End Class

End Namespace
