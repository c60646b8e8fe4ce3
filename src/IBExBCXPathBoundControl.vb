''' <summary>
''' Contract for a control bound to XML through an XPath. It exposes the path and a namespace
''' manager and binds a path against a data root element. It moves the value in separate retrieve
''' and commit steps, with optional Boolean flags on binding and retrieving.
''' </summary>
Public Interface IBExBCXPathBoundControl
    Sub SetXPathWithFullNode(ByVal lMyNode As System.Xml.XmlNode)
    Property XPathNSMgr() As System.Xml.XmlNamespaceManager
    Property XPath() As String
    Sub XPathSetXPath(ByVal iXPath As String, ByVal iDataRootNode As System.Xml.XmlElement, ByVal iDataNSMgr As System.Xml.XmlNamespaceManager)
    Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iDataRootNode As System.Xml.XmlElement, ByVal iDataNSMgr As System.Xml.XmlNamespaceManager)
    Sub XPathSetXPathData(ByVal iDataRootNode As System.Xml.XmlElement, ByVal iDataNSMgr As System.Xml.XmlNamespaceManager _
                , Optional ByVal iRetrieve As Boolean = False _
                , Optional ByVal iRegistryGet As Boolean = False _
                )
    Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False)
    Sub XPathCommitValue()
End Interface
