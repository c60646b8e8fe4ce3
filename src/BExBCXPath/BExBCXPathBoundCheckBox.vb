Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared

Namespace BExBCXPath
    ''' <summary>
    ''' Class BExBCXPathBoundCheckBox represents an extended checkbox that provides binding to an XML node
    ''' </summary>
    Public Class BExBCXPathBoundCheckBox
        Inherits BExBCCheckBox
        Implements IBExBCXPathBoundControl

#Region "Members"
        ''' <summary>
        ''' The root element, namespace manager and XPath only take effect when both the root and a
        ''' non-empty XPath are set; until then, changing the check box writes nothing.
        ''' </summary>
        Protected oRootNode As System.Xml.XmlElement
        Protected oNSMGR As Xml.XmlNamespaceManager
        Protected oXPATH As String

        Private mMyNode As System.Xml.XmlNode
#End Region

#Region "New Thread"

        Public Sub New()
            oXPATH = ""
        End Sub

        ''' <summary>
        ''' Gets or sets the root node that this dialog writes/reads data to
        ''' </summary>
        ''' <param name="Value">Value to set the root node to</param>
        ''' <value>The root node.</value>
        Public Property XPathRootNode() As System.Xml.XmlElement
            Get
                XPathRootNode = Me.oRootNode
            End Get
            Set(ByVal Value As System.Xml.XmlElement)
                Me.oRootNode = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the name space manager object
        ''' </summary>
        ''' <value>The XML name space manager</value>
        Public Property XPathNSMgr() As System.Xml.XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Get
                Return Me.oNSMGR
            End Get
            Set(ByVal Value As System.Xml.XmlNamespaceManager)
                Me.oNSMGR = Value
            End Set
        End Property

        ''' <summary>
        ''' gets or sets the XPath under the root element
        ''' </summary>
        ''' <param name="Value">sets the XPath to do so</param>
        ''' <value>The XPath.</value>
        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Get
                Return Me.oXPATH
            End Get
            Set(ByVal Value As String)
                Me.oXPATH = Value
            End Set
        End Property

        Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            Me.mMyNode = lMyNOde
        End Sub

        ''' <summary>
        ''' Sets the XPath, the root node and the namespace manager
        ''' </summary>
        ''' <param name="iXPath">The new XPath</param>
        ''' <param name="iRootNode">The new root node</param>
        ''' <param name="iNSMGR">The new namespace manager</param>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            Me.XPathNSMgr = iNSMGR
            Me.XPathRootNode = iRootNode
            Me.XPath = iXPath
        End Sub

        ''' <summary>
        ''' Sets the XPath, the root node and the namespace manager and retrieves the value of the node
        ''' </summary>
        ''' <param name="iXPath">The new XPath</param>
        ''' <param name="iRootNode">The new root node</param>
        ''' <param name="iNSMGR">The new namespace manager</param>
        Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            Me.XPathSetXPath(iXPath, iRootNode, iNSMGR)
            Me.XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' Sets the XPath, the root node and the namespace manager and retrieves the value of the node
        ''' </summary>
        ''' <param name="iRootNode">the new root node</param>
        ''' <param name="iNSMGR">the new name space manager</param>
        Public Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            Me.XPathRootNode = iRootNode
            Me.XPathNSMgr = iNSMGR
            ' Only the root and namespace manager are replaced. The XPath set earlier is reused
            ' for the read.
            If iRetrieving Then Me.XPathRetrieveValue(iRegistryGet)
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_CheckedChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.CheckedChanged

            ' Setting Checked before the control is bound fires this handler, but the guard keeps
            ' it from writing.
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                ' A checked box is stored as "X" and an unchecked one as an empty string, so
                ' reading it back depends on StringToBool accepting that pair.
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(MyBase.Checked, "X", ""))
            End If
        End Sub

        ''' <summary>
        ''' Retrieves the value of the node
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim lVal As Object
            ' DBNull means the XPath yields no value. In that case the current Checked state stays
            ' as it is unless a registry fallback was requested.
            lVal = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, oNSMGR, oXPATH)
            If lVal Is System.DBNull.Value Then
                ' The registry is consulted only when the node has no value and the caller passed
                ' iRegistryGet.
                If iRegistryGet Then Me.RegGetValue()
            Else
                ' This assignment raises CheckedChanged when the state differs, which writes the
                ' normalised value back to the same node.
                Me.Checked = BExTypeConversions.StringToBool(CStr(lVal))
            End If
        End Sub
        ''' <summary>
        ''' Writes the value of the checkbox to the node
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                ' Writes the current state even if it has not changed since it was retrieved.
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, HelperFunctions.IIfString(MyBase.Checked, "X", ""))
            End If
        End Sub
#End Region

    End Class

End Namespace
