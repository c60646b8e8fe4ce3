Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared

Namespace BExBCXPath
    ''' <summary>
    ''' Represents an extended dropdown box that can be used to write a value to a node
    ''' </summary>
    Public Class BExBCXPathBoundDropDownBox2
        Inherits BExBCDataBoundComboBox
        Implements IBExBCXPathBoundControl

#Region "Members"
        Protected oRootNode As System.Xml.XmlElement
        Protected oNSMGR As Xml.XmlNamespaceManager
        Protected oXPATH As String

        Private mMyNode As System.Xml.XmlNode
#End Region

#Region "New Thread"

        Public Sub New()
            oXPATH = ""
            ' DropDownList restricts the choice to bound items, so SelectedKey always comes from
            ' the data source.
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
            ' iRegistryGet is not forwarded to the retrieval.
            If iRetrieving Then Me.XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.TextChanged

            ' No write happens before a root node and a non-empty XPath are set.
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                ' Unlike BExBCXPathBoundDropDownBox, this stores SelectedKey from the data-bound
                ' base class rather than the displayed text.
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
            End If
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_SelIndexChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles Me.SelectedIndexChanged
            ' The write is skipped while the inherited mSettingText flag is set. The TextChanged
            ' handler above has no such check, so it still writes during that time.
            If Not Me.mSettingText AndAlso oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
            End If
        End Sub

        ''' <summary>
        ''' Retrieves the value for the node and populates the dropdownbox with the corresponding element
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            Dim lVal As Object
            lVal = BExXMLServices.BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, oNSMGR, oXPATH)
            ' Both branches clear the key, so iRegistryGet has no effect on the result.
            If lVal Is System.DBNull.Value Then
                If iRegistryGet Then
                    Me.SelectedKey = ""
                Else
                    Me.SelectedKey = ""
                End If
            Else
                ' The stored string is treated as a key of the bound data, not as the item text.
                Me.SelectedKey = CStr(lVal)
            End If
        End Sub
        ''' <summary>
        ''' Commits the value of the dropdown box to the XML node
        ''' </summary>
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.SelectedKey)
            End If
        End Sub
#End Region

    End Class

End Namespace
