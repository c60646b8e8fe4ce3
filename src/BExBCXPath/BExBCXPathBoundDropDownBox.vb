Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared

Namespace BExBCXPath
    ''' <summary>
    ''' Represents an extended dropdown box that can be used to write a value to a node
    ''' </summary>
    Public Class BExBCXPathBoundDropDownBox
        Inherits System.Windows.Forms.ComboBox
        Implements IBExBCXPathBoundControl, IBExBCHighlightControl

#Region "Members"
        Protected oRootNode As System.Xml.XmlElement
        Protected oNSMGR As Xml.XmlNamespaceManager
        Protected oXPATH As String

        Private mMyNode As System.Xml.XmlNode
        Private mGUID As String
#End Region

#Region "New Thread"

        Public Sub New()
            oXPATH = ""
            ' DropDownList lets the user only pick existing items, so the node receives the text
            ' of a list item rather than free typing.
            Me.DropDownStyle = ComboBoxStyle.DropDownList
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
            ' iRegistryGet is accepted to satisfy the interface but is not passed on, so retrieval
            ' never reads the registry here.
            If iRetrieving Then Me.XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.TextChanged

            ' Items added or selected before binding raise these events, but no write happens
            ' until a root node and a non-empty XPath are set.
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                ' TextChanged and SelectedIndexChanged both write Me.Text to the same node. One
                ' selection change can therefore write twice, with the same value.
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
            End If
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_SelIndexChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.SelectedIndexChanged
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
            End If
        End Sub
        ''' <summary>
        ''' Retrieves the value for the node and populates the dropdownbox with the corresponding element
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim lVal As Object
            lVal = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, oNSMGR, oXPATH)
            If lVal Is System.DBNull.Value Then
                ' A missing value clears the text. Unlike the check box, there is no registry
                ' fallback, and iRegistryGet is ignored.
                Me.Text = ""
            Else
                ' The stored string is matched against the item texts. Assigning Text raises the
                ' change handlers, which write the resulting Text back to the node.
                Me.Text = CStr(lVal)
            End If
        End Sub

        ''' <summary>
        ''' Commits the value of the dropdown box to the XML node
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                ' Writes the displayed text, not an index or a key.
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
            End If
        End Sub

        ''' <summary>
        ''' Highlights the combo box
        ''' </summary>
        ''' <param name="iHighLightMode"></param>
        Public Sub HighLight(ByVal iHighLightMode As IBExBCHighlightControl.BExBCHighLightStyle) Implements IBExBCHighlightControl.HighLight
            ' The GUID is created on the first highlight and kept, so every later highlight of
            ' this control passes the same id.
            If String.IsNullOrEmpty(mGUID) Then
                mGUID = BExGUID.GetGuid25
            End If
            BExBCHighLight.Highlight(Me, iHighLightMode, mGUID)
        End Sub

#End Region

    End Class

End Namespace
