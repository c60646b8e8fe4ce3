Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared
Imports dramevel.bi.et.common.BExControls.BExBCXPath.BExBCXPathBoundTextBoxF4
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.common.F4Service

Namespace BExBCXPath
    ''' <summary>
    ''' Class BExBCXPathBoundTextBoxF4 represents a text box with an F4 help button that provides binding to an XML node
    ''' </summary>
    Public Class BExBCXPathBoundTextBoxF4
        Implements IBExBCXPathBoundControl, IBExBCRestriction, IBExBCRegSetGet, IBExBCHighlightControl


#Region "Members"
        Protected oRootNode As System.Xml.XmlElement
        Protected oNSMGR As Xml.XmlNamespaceManager
        Protected oXPATH As String
        Private mMyNode As System.Xml.XmlNode

        Private mGUID As String
#End Region

#Region "New Thread"

        Public Sub New()
            ' InitializeComponent sets up the inner text box. Its TextChanged writes nothing yet,
            ' because no root node is set.
            oXPATH = ""
            InitializeComponent()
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
                ' Setting XPath immediately commits the current text to the new path.
                ' XPathSetXPathRetrieving sets the path without it, so it reads the document's
                ' value.
                XPathCommitValue()
            End Set
        End Property

        ''' <summary>
        ''' Sets the xml node with iRootNode as root.
        ''' </summary>
        ''' <param name="lMyNOde"></param>
        Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            Me.mMyNode = lMyNOde
            ' Commits at once: the current text is written to the path or paths described by the
            ' attributes of this node.
            XPathCommitValue()
        End Sub

        ''' <summary>
        ''' Sets the XPath, the root node and the namespace manager
        ''' </summary>
        ''' <param name="iXPath">The new XPath</param>
        ''' <param name="iRootNode">The new root node</param>
        ''' <param name="iNSMGR">The new namespace manager</param>
        Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            ' The namespace manager and root must be assigned before XPath, because the XPath
            ' setter commits at once and needs both.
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
            Me.XPathNSMgr = iNSMGR
            Me.XPathRootNode = iRootNode
            Me.oXPATH = iXPath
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
            If iRetrieving Then Me.XPathRetrieveValue()
        End Sub

        ''' <summary>
        ''' If the value changes, the node will be set
        ''' </summary>
        Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles txtValue.TextChanged
            ' Every keystroke is written to the XML at once, and exceptions are swallowed inside
            ' the commit.
            XPathCommitValue()
        End Sub

        ''' <summary>
        ''' Retrieves the value of the node
        ''' </summary>
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue

            Try

                ' There are two modes. Without a descriptor node, oXPATH is used. With one, its
                ' XPATH attribute is used, or, if XPATHSEPARATOR is set, the numbered
                ' XPATH1..XPATH100 attributes are used.
                If Me.mMyNode Is Nothing Then

                    If oXPATH = String.Empty Then
                        Me.Text = ""
                        Exit Sub
                    End If

                    ' If oRootNode is Nothing, this throws, and the Catch below leaves the text
                    ' unchanged.
                    Dim lNod As System.Xml.XmlNode = Me.oRootNode.SelectSingleNode(Me.oXPATH, Me.oNSMGR)

                    If Not lNod Is Nothing Then
                        Dim lValue As String = ""
                        ' An attribute yields its value. An element with any child, text included,
                        ' yields its InnerXml with markup. An empty element yields its "value"
                        ' attribute. Example: <a>x</a> gives "x", <a value="y"/> gives "y".
                        If TypeOf lNod Is Xml.XmlAttribute Then
                            lValue = CType(lNod, Xml.XmlAttribute).Value
                        ElseIf lNod.ChildNodes.Count > 0 Then
                            lValue = CType(lNod, Xml.XmlElement).InnerXml
                        Else
                            lValue = CType(lNod, Xml.XmlElement).GetAttribute("value")
                        End If

                        Me.Text = lValue
                    End If
                Else

                    Dim lXPathSeparator As String
                    'falls XPath aus mehreren Bestätigungen besteht (normaler Parameter muß zugehoeren)
                    Dim lMerkmaleFuerWerte As String
                    lXPathSeparator = Nothing
                    If Me.mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") IsNot Nothing Then
                        lXPathSeparator = Me.mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR").Value
                    End If
                    If lXPathSeparator IsNot Nothing AndAlso lXPathSeparator <> String.Empty Then
                        Dim lArrayListXPATH As System.Collections.ArrayList = New ArrayList()
                        Dim lArrayListSourceNODEValue As System.Collections.ArrayList = New ArrayList()
                        ' At most 100 paths are read. Reading stops at the first XPATHn that is
                        ' missing or empty, so numbering must be gap-free.
                        For i As Integer = 1 To 100
                            If Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString) IsNot Nothing Then
                                Dim lTmpXPATH As String = Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString).Value
                                If lTmpXPATH = String.Empty Then
                                    Exit For
                                End If

                                Dim lType As String
                                lType = Nothing
                                If Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString + "TYPE") IsNot Nothing Then
                                    lType = Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString + "TYPE").Value
                                End If
                                ' A READONLY path contributes no value. Its position is skipped
                                ' here and in XPathCommitValue alike, so values and writable paths
                                ' stay aligned.
                                If lType Is Nothing OrElse lType <> "READONLY" Then
                                    Dim lVal As String = ""
                                    Dim lNod As System.Xml.XmlNode = Me.oRootNode.SelectSingleNode(lTmpXPATH, Me.oNSMGR)
                                    If lNod Is Nothing Then
                                        ' A missing node still takes a slot as an empty string, so
                                        ' later values keep their positions.
                                        lArrayListSourceNODEValue.Add("")
                                    Else
                                        If TypeOf lNod Is Xml.XmlAttribute Then
                                            lVal = CType(lNod, Xml.XmlAttribute).Value
                                        ElseIf lNod.ChildNodes.Count > 0 Then
                                            lVal = CType(lNod, Xml.XmlElement).InnerXml
                                        Else
                                            lVal = CType(lNod, Xml.XmlElement).GetAttribute("value")
                                        End If
                                        lArrayListSourceNODEValue.Add(lVal)
                                    End If
                                End If


                                lArrayListXPATH.Add(lTmpXPATH)
                            Else
                                Exit For
                            End If
                        Next
                        ' Values are joined with the full separator. Example: "A", "", "C" with
                        ' ";" gives "A;;C". With no writable path, the result is an empty string.
                        lMerkmaleFuerWerte = ""
                        For lLoop = 0 To lArrayListSourceNODEValue.Count - 1
                            lMerkmaleFuerWerte = lMerkmaleFuerWerte & CStr(lArrayListSourceNODEValue.Item(lLoop)) & lXPathSeparator
                        Next
                        ' Only the one trailing separator added by the loop is removed. A trailing
                        ' empty value therefore still leaves a separator, for example "A", ""
                        ' gives "A;".
                        If lMerkmaleFuerWerte.EndsWith(lXPathSeparator) Then lMerkmaleFuerWerte = lMerkmaleFuerWerte.Substring(0, lMerkmaleFuerWerte.Length - lXPathSeparator.Length)

                        Me.Text = lMerkmaleFuerWerte


                    Else
                        ' In single-path mode, a missing or empty XPATH attribute clears the text.
                        If Me.mMyNode.Attributes.GetNamedItem("XPATH") Is Nothing Then
                            Me.Text = ""
                            Exit Sub
                        End If
                        ' standardlauf
                        Dim lXpath As String
                        lXpath = Me.mMyNode.Attributes.GetNamedItem("XPATH").Value
                        If lXpath = String.Empty Then
                            Me.Text = ""
                            Exit Sub
                        End If
                        Dim lNod As System.Xml.XmlNode = Me.oRootNode.SelectSingleNode(lXpath, Me.oNSMGR)
                        If Not lNod Is Nothing Then
                            Dim lValue As String = ""
                            If TypeOf lNod Is Xml.XmlAttribute Then
                                lValue = CType(lNod, Xml.XmlAttribute).Value
                            ElseIf lNod.ChildNodes.Count > 0 Then
                                lValue = CType(lNod, Xml.XmlElement).InnerXml
                            Else
                                lValue = CType(lNod, Xml.XmlElement).GetAttribute("value")
                            End If

                            Me.Text = lValue
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception ends retrieval silently. The text keeps whatever it held or was
                ' last assigned.
                Exit Sub
            End Try


        End Sub

        ''' <summary>
        ''' Writes the value of the text box to the node
        ''' </summary>
        Public Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue

            ' write to node or to corresponding nodes
            Try

                If Me.mMyNode Is Nothing Then
                    If oRootNode IsNot Nothing AndAlso oXPATH <> String.Empty Then
                        dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                    End If
                Else
                    If Me.oRootNode IsNot Nothing Then
                        Dim lValue As String
                        Dim lXPathSeparator As String
                        lValue = Me.Text
                        lXPathSeparator = ChrW(0)
                        If Me.mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") IsNot Nothing Then
                            ' The whole XPATHSEPARATOR splits, as retrieval joins with it.
                            lXPathSeparator = Me.mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR").Value
                        End If
                        If Me.mMyNode.Attributes.GetNamedItem("XPATHSEPARATOR") IsNot Nothing AndAlso lXPathSeparator <> String.Empty Then
                            Dim lValueAr As String()
                            lValueAr = lValue.Split(New String() {lXPathSeparator}, StringSplitOptions.None)

                            ' falls mehrere Bestätigungen

                            Dim lArrayListXPATH As System.Collections.ArrayList = New ArrayList()
                            Dim lCountViewValues As Integer = 0
                            ' The same gap-free numbering and 100-path limit apply as in
                            ' XPathRetrieveValue. READONLY paths are left out of the list.
                            For i As Integer = 1 To 100

                                If Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString) IsNot Nothing Then
                                    Dim lTmpXPATH As String = Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString).Value
                                    If lTmpXPATH = String.Empty Then
                                        Exit For
                                    End If

                                    Dim lType As String
                                    lType = Nothing
                                    If Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString + "TYPE") IsNot Nothing Then
                                        lType = Me.mMyNode.Attributes.GetNamedItem("XPATH" + i.ToString + "TYPE").Value
                                    End If
                                    If lType Is Nothing OrElse lType <> "READONLY" Then
                                        lCountViewValues = lCountViewValues + 1
                                        lArrayListXPATH.Add(lTmpXPATH)
                                    End If
                                Else
                                    Exit For
                                End If
                            Next

                            ' unterschied
                            ' falls weniger bestätigungen: nur soviele Bestätigungen fellen, aber alle Benutzereingaben werden verteilt
                            ' falls mehr bestätigungen: es werden soviel bestätigungen gefüllt wie vom Benutzer angegeben wurdeb

                            For lLoop = 0 To System.Math.Min(lCountViewValues, lValueAr.Length) - 1

                                ' Only min(paths, parts) nodes are written. Example: with 3
                                ' writable paths, "A;B" fills two and leaves the third untouched.
                                ' With 2 paths, "A;B;C" writes A and B and drops C.
                                Dim lMerkmal As String
                                Dim lInputValue As String
                                lMerkmal = CStr(lArrayListXPATH.Item(lLoop))
                                lInputValue = lValueAr(lLoop)

                                BExXMLServices.BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, lMerkmal, lInputValue)
                            Next
                        Else
                            ' standardlauf
                            Dim lXPATH As String
                            ' Without an XPATH attribute this throws, and the Catch below skips
                            ' the write.
                            lXPATH = Me.mMyNode.Attributes.GetNamedItem("XPATH").Value
                            If lXPATH <> String.Empty Then
                                dramevel.bi.et.common.BExXMLServices.BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, lXPATH, lValue)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception stops the commit silently. Nodes already written in the loop keep
                ' their new values.
                Exit Sub
            End Try

        End Sub

#End Region


#Region "F4 related"

        Delegate Sub StartF4EventHandler(ByVal eSender As Object, ByVal txtView As System.Windows.Forms.TextBox)
        Event StartF4 As StartF4EventHandler
        Public F4DialogRequest As IF_F4StandardInterfaces.F4DialogReturnValueService
        Private Sub btnOpenBWView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMore.Click
            ' Without a dialog service, the lookup is left to StartF4 handlers, which get the
            ' inner text box to fill. With no handler, nothing changes.
            If F4DialogRequest Is Nothing Then
                RaiseEvent StartF4(Me, Me.txtValue)
            Else
                ' The returned text replaces the entry and raises TextChanged, which commits it to
                ' the XML.
                Me.txtValue.Text = F4DialogRequest.Invoke(txtValue.Text, Me.ParentForm)
            End If

            ' The registry is written after either path, even when the lookup left the text
            ' unchanged.
            txtValue.RegSetValue()
        End Sub

#End Region


#Region "Create Property Accessor for text box 'Text' "

        ''' <summary>
        ''' 	Gets or set the text Control.Text
        ''' </summary>
        ''' <value>The text to set/get</value>
        Public Overrides Property Text() As String
            Get
                Return Me.txtValue.Text
            End Get
            Set(ByVal Value As String)
                ' Assigning this raises TextChanged on the inner text box, which commits the value
                ' to the XML node.
                Me.txtValue.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' 	Gets or set whether the text box is read only
        ''' </summary>
        ''' <value>True if text box should be read only, false if not</value>
        Public Property [ReadOnly]() As Boolean
            Get
                Return Me.txtValue.ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                Me.txtValue.ReadOnly = Value
            End Set
        End Property

        ''' <summary>
        ''' 	Gets or set the maximum length that is allowed to be entered into the text box
        ''' </summary>
        ''' <value>An integer specifying the maximum length</value>
        Public Property MaxLength() As Integer
            Get
                Return Me.txtValue.MaxLength
            End Get
            Set(ByVal Value As Integer)
                Me.txtValue.MaxLength = Value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' retrieve getter setter from the txtValue control
        ''' </summary>
        Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode
            Get
                RestrictionMode = txtValue.RestrictionMode
            End Get
            Set(ByVal Value As IBExBCRestriction.BExBCRestrictionMode)
                txtValue.RestrictionMode = Value
            End Set
        End Property

        ''' <summary>
        ''' populate the txtValue control with the value from the registry
        ''' </summary>
        Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
            txtValue.RegGetValue()
        End Sub

        ''' <summary>
        ''' populate the txtValue control with the value from the registry
        ''' </summary>
        Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements IBExBCRegSetGet.RegGetValue
            txtValue.RegGetValue(iRegKeyAppKey, iRegKeyValueKey, iRegMode)
        End Sub

        ''' <summary>
        ''' retrieve getter setter from the txtValue control
        ''' </summary>
        Public Property RegKeyAppKey() As String Implements IBExBCRegSetGet.RegKeyAppKey
            Get
                Return txtValue.RegKeyAppKey
            End Get
            Set(ByVal Value As String)
                txtValue.RegKeyAppKey = Value
            End Set
        End Property

        ''' <summary>
        ''' retrieve getter setter from the txtValue control
        ''' </summary>
        Public Property RegKeyValueKey() As String Implements IBExBCRegSetGet.RegKeyValueKey
            Get
                Return txtValue.RegKeyValueKey
            End Get
            Set(ByVal Value As String)
                txtValue.RegKeyValueKey = Value
            End Set
        End Property

        ''' <summary>
        ''' retrieve getter setter from the txtValue control
        ''' </summary>
        Public Property RegMode() As BExControlsConst.EnumRegMode Implements IBExBCRegSetGet.RegMode
            Get
                Return txtValue.RegMode
            End Get
            Set(ByVal Value As BExControlsConst.EnumRegMode)
                txtValue.RegMode = Value
            End Set
        End Property

        ''' <summary>
        ''' write the value of the txtValue control to the registry
        ''' </summary>
        Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
            txtValue.RegSetValue()
        End Sub

        Public Sub HighLight(ByVal iHighLightMode As IBExBCHighlightControl.BExBCHighLightStyle) Implements IBExBCHighlightControl.HighLight
            If String.IsNullOrEmpty(mGUID) Then
                mGUID = BExGUID.GetGuid25
            End If
            ' Only the inner text box is highlighted. The lookup button keeps its look.
            BExBCHighLight.Highlight(txtValue, iHighLightMode, mGUID)
        End Sub

    End Class


End Namespace
