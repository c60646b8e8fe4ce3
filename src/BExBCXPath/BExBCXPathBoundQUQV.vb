' A user control that lets the user choose either a view name or a query name with its cube name,
' and mirrors that choice into XML parameter nodes under a configured XPath. The host first
' supplies the root element, namespace manager and XPath, then calls XPathRetrieveValue to fill
' the boxes and radio buttons from the XML. During that step the mRetrieving flag stops any
' write-back. After that, each radio or text change runs ValidateInput and, when it passes,
' XPathCommitValue rewrites the bi:param children. The three text boxes also store their values
' through RegGetValue/RegSetValue, under one value key with the suffixes _QV, _QU and _IC.
Imports System.Xml
Imports dramevel.bi.et.common.BExXMLServices
Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared
Imports dramevel.bi.et.common.F4Service


Namespace BExBCXPath
Public Class BExBCXPathBoundQUQV
	Implements IBExBCXPathBoundControl, IBExBCRegSetGet, IBExBCValidateInput

	''' <summary>
	''' Optional callbacks. When one is Nothing, its F4 button raises StartF4QV or StartF4QU
	''' instead, passing the text boxes so the handler can fill them directly.
	''' </summary>
	Public F4DialogRequestQV As IF_F4StandardInterfaces.F4DialogReturnValueService
	Public F4DialogRequestQU As IF_F4StandardInterfaces.F4DialogReturnValuesService

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Validation Constraints
		txtCubeName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
		txtQueryName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
		txtViewName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
	End Sub

#Region " Initialisation "
	''' <summary>
	''' Ignores iNode and only reapplies the restriction modes already set in the constructor.
	''' </summary>
	Sub Init(ByVal iNode As XmlNode)
		' Validation Constraints
		txtCubeName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
		txtQueryName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
		txtViewName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB
	End Sub
#End Region

#Region "Form Functions"

	''' <summary>
	''' Runs on both checking and unchecking, and the validate-and-commit step sits outside the If.
	''' Switching to query mode therefore validates and commits through this handler. For example,
	''' an empty query name makes ValidateInput return False and move focus to the query box.
	''' </summary>
	Private Sub rbtView_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbtView.CheckedChanged
		If rbtView.Checked Then
			txtViewName.Enabled = True
			txtViewName.BackColor = System.Drawing.Color.White
			' An empty box that must be filled gets the Info colour as a hint; otherwise it stays
			' white.
			If (txtViewName.Text = Nothing) OrElse txtViewName.Text = "" Then
				txtViewName.BackColor = System.Drawing.SystemColors.Info
			End If
			txtQueryName.Enabled = False
			txtQueryName.BackColor = System.Drawing.Color.Gray
			txtCubeName.Enabled = False
			txtCubeName.BackColor = System.Drawing.Color.Gray

			txtViewName.Focus()
		End If

		If ValidateInput() Then
			If Not mRetrieving Then XPathCommitValue()
		End If
	End Sub

	''' <summary>
	''' Only sets enabled state and colours; committing for this switch happens when rbtView fires
	''' its own unchecked event.
	''' </summary>
	Private Sub rbtQuery_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbtQuery.CheckedChanged
		If rbtQuery.Checked Then
			txtViewName.Enabled = False
			txtViewName.BackColor = System.Drawing.Color.Gray
			txtQueryName.Enabled = True
			txtQueryName.BackColor = System.Drawing.Color.White
			If (txtQueryName.Text = Nothing) OrElse txtQueryName.Text = "" Then
				txtQueryName.BackColor = System.Drawing.SystemColors.Info
			End If
			txtCubeName.Enabled = True
			txtCubeName.BackColor = System.Drawing.Color.White

			txtQueryName.Focus()
		End If
	End Sub

	''' <summary>
	''' The colour is updated even during retrieval, but committing is skipped while mRetrieving is
	''' set.
	''' </summary>
	Private Sub txtViewName_TextChanged(sender As Object, e As EventArgs) Handles txtViewName.TextChanged
		If txtViewName.Text Is Nothing OrElse txtViewName.Text = "" Then
			txtViewName.BackColor = System.Drawing.SystemColors.Info
		Else
			txtViewName.BackColor = System.Drawing.Color.White
		End If
		If Not mRetrieving Then
			If ValidateInput() Then
				If Not mRetrieving Then XPathCommitValue()
			End If
		End If
	End Sub

	''' <summary>
	''' Recolours the box. With a cube name present, a valid new query name is committed at once;
	''' without one it waits for the cube name, so that validation does not move the focus away.
	''' </summary>
	Private Sub txtQueryName_TextChanged(sender As Object, e As EventArgs) Handles txtQueryName.TextChanged
		If (txtQueryName.Text = Nothing) OrElse txtQueryName.Text = "" Then
			txtQueryName.BackColor = System.Drawing.SystemColors.Info
		Else
			txtQueryName.BackColor = System.Drawing.Color.White
		End If
		If Not mRetrieving AndAlso txtCubeName.Text <> "" Then
			If ValidateInput() Then XPathCommitValue()
		End If
	End Sub

	''' <summary>
	''' The cube box is never recoloured here; its colour is set only by the radio handlers.
	''' </summary>
	Private Sub txtCubeName_TextChanged(sender As Object, e As EventArgs) Handles txtCubeName.TextChanged
		If Not mRetrieving Then
			If ValidateInput() Then
				If Not mRetrieving Then XPathCommitValue()
			End If
		End If
	End Sub

	''' <summary>
	''' Switching to query mode first lets the radio handlers enable the query and cube boxes before
	''' the dialog fills them.
	''' </summary>
	Private Sub btnOpenBWQuery_Click(sender As Object, e As EventArgs) Handles btnOpenBWQuery.Click
		rbtQuery.Checked = True

		Dim F4result() As Object
		If F4DialogRequestQU Is Nothing Then
			RaiseEvent StartF4QU(Me, txtQueryName, txtCubeName)
		Else
			' The delegate receives the current query and cube names, with the parent form as
			' owner.
			F4result = F4DialogRequestQU(New Object() {txtQueryName.Text, txtCubeName.Text}, Me.ParentForm)
		End If
		' below is just for backward compatibility to BCX aWSF Version (as long as supported)
		If F4result IsNot Nothing AndAlso (TypeOf F4result Is Array AndAlso F4result.Length >= 2) Then
			' Element 0 is the query and element 1 the cube. Assigning the query first means the
			' cube's TextChanged commit, which runs last, writes both new values.
			txtQueryName.Text = CStr(F4result(0))
			txtCubeName.Text = CStr(F4result(1))
		End If
	End Sub

	Public Event StartF4QV(ByVal eSender As Object, ByVal txtView As System.Windows.Forms.TextBox)
	Public Event StartF4QU(ByVal eSender As Object, ByVal txtQuery As System.Windows.Forms.TextBox, ByVal txtCube As System.Windows.Forms.TextBox)

	' LHA00046093
	Private Sub btnOpenBWView_Click(sender As Object, e As EventArgs) Handles btnOpenBWView.Click
		' The box is set to a single space before the request, so the delegate receives " " and
		' not the previous name. That assignment fires TextChanged, and it passes validation
		' because only an exactly empty view name fails.
		rbtView.Checked = True
		txtViewName.Text = " "
		If F4DialogRequestQV Is Nothing Then
			RaiseEvent StartF4QV(Me, txtViewName)
		Else
			txtViewName.Text = F4DialogRequestQV(txtViewName.Text, Me.ParentForm)
		End If
		' Stores whatever the event handler or delegate left in the box.
		txtViewName.RegSetValue()
	End Sub

#End Region

#Region "Checking and transfer useractions to XMLdata"

	''' <summary>
	''' Reloads the query, cube and view boxes, in that order, from their stored values.
	''' </summary>
	Private Sub SetValues()
		txtQueryName.RegGetValue()
		txtCubeName.RegGetValue()
		txtViewName.RegGetValue()
	End Sub

	''' <summary>
	''' The branches are checked in order, and each failing branch moves focus to the box that needs
	''' input. The view name is compared exactly, while the query name is trimmed. For example, in
	''' query mode with query "ABC" and cube "", the third branch fails and focuses the cube box; a
	''' query of "  " fails the second branch instead.
	''' </summary>
	Function ValidateInput() As Boolean Implements IBExBCValidateInput.ValidateInput
		If txtViewName.Text = String.Empty And txtQueryName.Text = String.Empty Then
			If rbtQuery.Checked Then
				txtQueryName.Focus()
			Else
				txtViewName.Focus()
			End If
			Return False
		ElseIf rbtQuery.Checked And txtQueryName.Text.Trim() = "" Then
			txtQueryName.Focus()
			Return False
		ElseIf rbtQuery.Checked And txtQueryName.Text.Trim() <> "" AndAlso txtCubeName.Text = "" Then
			txtCubeName.Focus()
			Return False
		ElseIf rbtView.Checked And txtViewName.Text = "" Then
			txtViewName.Focus()
			Return False
		Else
			Return True
		End If
	End Function

#End Region


#Region "All Stuff for IBExBCXPathBoundControl"
	Protected oRootNode As System.Xml.XmlElement

	Public Property XPathRootNode() As System.Xml.XmlElement
		Get
			XPathRootNode = oRootNode
		End Get
		Set(ByVal Value As System.Xml.XmlElement)
			oRootNode = Value
		End Set
	End Property

	Protected oNSMGR As System.Xml.XmlNamespaceManager

	Property XPathNSMgr() As System.Xml.XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
		Get
			XPathNSMgr = oNSMGR
		End Get
		Set(ByVal Value As System.Xml.XmlNamespaceManager)
			oNSMGR = Value
		End Set
	End Property
	''' <summary>
	''' Starts empty, which makes XPathCommitValue return without writing until XPath is set.
	''' </summary>
	Protected oXPATH As String = ""
	Private Const cCHOICEVALUE As String = "/@value"
	Private Const cQUERYVALUE As String = "/bi:param[@name='QUERY']/@value"
	Private Const cINFOCUBEVALUE As String = "/bi:param[@name='INFOCUBE']/@value"
	Private Const cQUERYVIEWVALUE As String = "/bi:param[@name='QUERY_VIEW']/@value"


	Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
		Get
			XPath = oXPATH
		End Get
		Set(ByVal Value As String)
			oXPATH = Value
		End Set
	End Property

	Private mMyNode As System.Xml.XmlNode
	Public Sub SetXPathWithFullNode(ByVal lMyNOde As System.Xml.XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
		mMyNode = lMyNOde
	End Sub

	''' <summary>
	''' Only stores the binding; XPathSetXPathRetrieving adds the read from XML.
	''' </summary>
	Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
		XPathNSMgr = iNSMGR
		XPathRootNode = iRootNode
		XPath = iXPath
	End Sub

	Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
		Me.XPathSetXPath(iXPath, iRootNode, iNSMGR)
		Me.XPathRetrieveValue()
	End Sub

	''' <summary>
	''' Leaves XPath unchanged and reads the XML only when iRetrieving is True.
	''' </summary>
	Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
		XPathRootNode = iRootNode
		XPathNSMgr = iNSMGR
		If iRetrieving Then
			XPathRetrieveValue()
		End If
	End Sub

	''' <summary>
	''' Commits without calling ValidateInput; no Handles clause wires it here.
	''' </summary>
	Protected Sub OnEvent_TextChanged(ByVal iSender As System.Object, ByVal e As System.EventArgs)
		XPathCommitValue()
	End Sub

	Private mRetrieving As Boolean = False

	''' <summary>
	''' QUERY_VIEW takes precedence over QUERY. If neither is present, view mode is selected and the
	''' text boxes keep their contents.
	''' </summary>
	Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
		mRetrieving = True

		Dim oValue As Object = GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH & cQUERYVIEWVALUE)
		If oValue Is DBNull.Value Then
			' aWSF: QUERY_VIEW parameter is not set, check if the old QUERY parameter was set
			oValue = GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH & cQUERYVALUE)
			If oValue Is DBNull.Value Then
				rbtView.Checked = True
			Else
				rbtQuery.Checked = True
				rbtView.Checked = False
				txtQueryName.Text = CStr(oValue)
				' Clearing the cube box first means a missing INFOCUBE leaves it empty rather than
				' stale.
				txtCubeName.Text = ""

				'Will be converted in back end immediately after loading the data
				'because InfoCube Name is mandatory for BW3.0x 
				oValue = GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH & cINFOCUBEVALUE)
				If oValue IsNot DBNull.Value Then
					txtCubeName.Text = CStr(oValue)
				End If
			End If
		Else
			rbtView.Checked = True
			rbtQuery.Checked = False
			txtViewName.Text = CStr(oValue)
		End If
		' Calling both handlers directly applies the enabled state and colours even when Checked
		' did not change, since CheckedChanged does not fire in that case. The view handler's
		' commit is blocked because mRetrieving is still True.
		rbtQuery_CheckedChanged(Nothing, Nothing)
		rbtView_CheckedChanged(Nothing, Nothing)
		' Cleared only after both handlers have run, so later user edits commit again.
		mRetrieving = False
	End Sub

	Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
		If mRetrieving Then Exit Sub
		If oRootNode Is Nothing OrElse oXPATH = String.Empty Then Exit Sub

		' Forced to XPath = "/bi:promptset/bi:params"
		' if InfoCube part is forced into BCXP in the back end
		If rbtQuery.Checked AndAlso txtQueryName.Text <> String.Empty Then
			' All bi:param children are removed before rewriting, so parameters from the other
			' mode do not remain. Only the active mode's boxes are saved afterwards.
			RemoveXPathNodes(oRootNode, oNSMGR, oXPATH & "/bi:param")
			SetXPATHCreating(oRootNode, oNSMGR, oXPATH & cCHOICEVALUE, "QUERY")
			SetXPATHCreating(oRootNode, oNSMGR, oXPATH & cQUERYVALUE, txtQueryName.Text)
			SetXPATHCreating(oRootNode, oNSMGR, oXPATH & cINFOCUBEVALUE, txtCubeName.Text)
			txtQueryName.RegSetValue()
			txtCubeName.RegSetValue()
		Else
			'remove all null promptset
			RemoveXPathNodes(oRootNode, oNSMGR, oXPATH & "/bi:param")
			' View mode lands here, and so does query mode with an empty query name, in which case
			' the view text is written as QUERY_VIEW.
			SetXPATHCreating(oRootNode, oNSMGR, oXPATH & cCHOICEVALUE, "QUERY_VIEW")
			SetXPATHCreating(oRootNode, oNSMGR, oXPATH & cQUERYVIEWVALUE, txtViewName.Text)
			txtViewName.RegSetValue()
		End If
	End Sub
#End Region

#Region "Implementing IBExBCRegSetGet"
	Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
		txtViewName.RegGetValue()
		txtCubeName.RegGetValue()
		txtQueryName.RegGetValue()
	End Sub

	Private mRegKeyValueKey As String
	''' <summary>
	''' Keeps the base key so the RegKeyValueKey getter returns it without a suffix. For example,
	''' "Src" becomes Src_QV, Src_IC and Src_QU.
	''' </summary>
	Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.BOTH) Implements IBExBCRegSetGet.RegGetValue
		mRegKeyValueKey = iRegKeyValueKey
		txtViewName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_QV", iRegMode)
		txtCubeName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_IC", iRegMode)
		txtQueryName.RegGetValue(iRegKeyAppKey, iRegKeyValueKey & "_QU", iRegMode)
	End Sub

	''' <summary>
	''' The getter reads only the view box, while the setter updates all three boxes.
	''' </summary>
	Property RegKeyAppKey() As String Implements IBExBCRegSetGet.RegKeyAppKey
		Get
			RegKeyAppKey = txtViewName.RegKeyAppKey
		End Get
		Set(ByVal Value As String)
			txtViewName.RegKeyAppKey = Value
			txtCubeName.RegKeyAppKey = Value
			txtQueryName.RegKeyAppKey = Value
		End Set
	End Property
	Property RegKeyValueKey() As String Implements IBExBCRegSetGet.RegKeyValueKey
		Get
			RegKeyValueKey = mRegKeyValueKey
		End Get
		Set(ByVal Value As String)
			mRegKeyValueKey = Value
			txtViewName.RegKeyValueKey = Value & "_QV"
			txtQueryName.RegKeyValueKey = Value & "_QU"
			txtCubeName.RegKeyValueKey = Value & "_IC"
		End Set
	End Property
	Property RegMode() As BExControls.BExControlsConst.EnumRegMode Implements IBExBCRegSetGet.RegMode
		Get
			RegMode = txtViewName.RegMode
		End Get
		Set(ByVal Value As BExControls.BExControlsConst.EnumRegMode)
			txtViewName.RegMode = Value
			txtCubeName.RegMode = Value
			txtQueryName.RegMode = Value
		End Set
	End Property
	''' <summary>
	''' Saves all three boxes whatever the selected mode, unlike XPathCommitValue, which saves only
	''' the active mode's boxes.
	''' </summary>
	Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
		txtCubeName.RegSetValue()
		txtQueryName.RegSetValue()
		txtViewName.RegSetValue()
	End Sub
#End Region

End Class
End Namespace
