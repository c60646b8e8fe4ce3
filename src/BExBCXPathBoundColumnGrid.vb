Imports System
Imports System.Windows.Forms
Imports System.Xml

Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared

''' <summary>
''' Column grid linked to an XML element. XPathRetrieveValue loads the data table from the root
''' node, and XPathCommitValue writes the table back to it.
''' </summary>
Public Class BExBCXPathBoundColumnGrid
  Inherits BExColumnGrid
  Implements IBExBCXPathBoundControl

  Protected oRootNode As XmlElement

  ''' <summary>
  ''' Namespace Manager for the Root Node, necessary if namespaces are used in XML files.
  ''' Namespaces (xmlns) feature is not supported yet, so this is just necessary for programming
  ''' namespaces not for finding content only
  ''' </summary>
  Protected oNSMGR As System.Xml.XmlNamespaceManager
  Protected oXPATH As String = ""

  Private mMyNode As XmlNode

  Public Sub New()
    MyBase.new()
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  ''' <summary>
  ''' Holds a reference of the XML Document which should be linked in this control
  ''' </summary>
  Property XPathRootNode() As XmlElement
    Get
      Return oRootNode
    End Get
    Set(ByVal Value As XmlElement)
      oRootNode = Value
    End Set
  End Property

  ''' <summary>
  ''' Namespace Manager for the Root Node, necessary if namespaces are used in XML files.
  ''' Namespaces (xmlns) feature is not supported yet, so this is just necessary for programming 
  ''' namespaces not for finding content only
  ''' </summary>
  Public Property XPathNSMgr() As System.Xml.XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
    Get
      Return oNSMGR
    End Get
    Set(ByVal Value As System.Xml.XmlNamespaceManager)
      oNSMGR = Value
    End Set
  End Property

  ''' <summary>
  ''' Holds a reference of the XPath in the XML Document which should be linked
  ''' </summary>
  Property XPath() As String Implements IBExBCXPathBoundControl.XPath
    Get
      Return oXPATH
    End Get
    Set(ByVal Value As String)
      oXPATH = Value
    End Set
  End Property

  ''' <summary>
  ''' Keeps a reference to the given node.
  ''' </summary>
  ''' <param name="lMyNOde"></param>
  Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
    ' Loading and writing back go through the root node, not through this node.
    mMyNode = lMyNOde
  End Sub

  ''' <summary>
  ''' Hold both, Root and XPath in a link container
  ''' </summary>
  ''' <param name="iXPath">Points to the Element or Ctrl belonging to the Root node</param>
  ''' <param name="iRootNode">The supporting root node for this module, Nothing will "disconnect" the ctrl</param>
  Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
    ' Passing Nothing as the root disconnects the control, and a later commit then writes nothing.
    XPathNSMgr = iNSMGR
    XPathRootNode = iRootNode
    XPath = iXPath
  End Sub

  ''' <summary>
  ''' Hold both, Root and XPath in a link container and retrieve the value.
  ''' </summary>
  ''' <param name="iXPath">Points to the Element or Ctrl belonging to the Root node</param>
  ''' <param name="iRootNode">The supporting root node for this module</param>
  Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
    ' The link must be stored first so that the load reads the new root node.
    XPathSetXPath(iXPath, iRootNode, iNSMGR)
    XPathRetrieveValue()
  End Sub

  ''' <summary>
  ''' Set the Node which should be connected and start the refreshing from the supporting XMLDocument
  ''' </summary>
  ''' <param name="iRootNode">The supporting root node for this module</param>
  Public Sub XPathSetXPathData(ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
    ' This swaps only the root and the namespace manager; the stored XPath is kept.
    XPathRootNode = iRootNode
    XPathNSMgr = iNSMGR
    If iRetrieving Then XPathRetrieveValue()
  End Sub

  ''' <summary>
  ''' Sets the value of the Control to the XPath in the Root Document, if these 2 attributes are set
  ''' </summary>
  Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As System.EventArgs)
    ' The text is written only when both a root node and a non-empty XPath are set.
    If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
      SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
    End If
  End Sub

  Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue

    ' The table is reloaded between BeginInit and EndInit so the grid takes in the changed data
    ' once. Invalidate and Refresh then repaint it at once.
    DataGrid1.BeginInit()

    ' The whole table is built from the root node; the XPath is not used here.
    BExDTA2XMLDoc.XMLDoc2DataTable(oRootNode, DataTable, oNSMGR)

    DataGrid1.EndInit()
    DataGrid1.Invalidate()
    DataGrid1.Refresh()

  End Sub

  Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
    If oRootNode IsNot Nothing Then
      BExDTA2XMLDoc.DataTable2XMLDoc(DataTable, oRootNode, oNSMGR)
    End If

  End Sub

End Class
