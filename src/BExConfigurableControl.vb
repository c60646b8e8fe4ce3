' Builds a Windows Forms input form from an XML configuration element and then binds its controls
' to an XML data tree through XPath. Init runs CreateControls first and InitData second.
' CreateControls walks the configuration children and makes one control per known element name:
' input controls through MakeInputControl, grids, labels, pictures, and groups that recurse into
' themselves. It places each control and adds it to PictureBox1 or to the enclosing group box.
' InitData keeps the data root, and SetData then walks the same control tree from PictureBox1,
' handing each XPath-bound control the data and committing it. AcceptChanges, reached through
' ValidateInput, commits again later, and the shared helpers fill combo boxes from valuehelpentry
' children.
Option Explicit On 
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml
Imports dramevel.bi.et.common.F4Service
Imports dramevel.bi.et.common.BExXMLServices
Imports dramevel.bi.et.Communication



'      Boundary Restrictions:   Uses
'      Package dependency: BExXMLServices
'      Package dependency: BExControls


Public Class BExConfigurableControl : Inherits UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Builds the controls before loading data because SetData only visits controls already sitting
    ''' under PictureBox1. Leaving iParentControl as Nothing makes this a top-level build, which
    ''' first disposes everything previously placed in PictureBox1.
    ''' </summary>
    Public Overloads Sub Init( _
                      ByVal iConfigXMLNode As XmlElement, _
                      ByVal iDataParentNode As XmlElement, _
                      ByVal iClearNonpresent As Boolean, _
                      ByVal iDataNSMgr As XmlNamespaceManager, _
                      Optional ByVal iParentControl As Control = Nothing, _
                      Optional ByVal iArgs As Hashtable = Nothing)

        CreateControls(iConfigXMLNode, iArgs, iParentControl)
        InitData(iDataParentNode, iDataNSMgr)
    End Sub

    ''' <summary>
    ''' Holds the data element last passed to InitData. ClearDataRootNodeClear drops only this
    ''' reference, and bound controls keep whatever root SetData gave them.
    ''' </summary>
    Private mDataRootNode As XmlElement
    ReadOnly Property DataRootNode() As XmlElement
        Get
            Return mDataRootNode
        End Get
    End Property

    Public Sub ClearDataRootNodeClear()
        mDataRootNode = Nothing
    End Sub

    ''' <summary>
    ''' Attributes on iConfigXMLNode itself (WIDTH, HEIGHT, PICTURE, BACKGROUNDCOLOR) style the
    ''' parent, which is this user control at top level or a group box when called recursively. Its
    ''' element children become controls inside that parent.
    ''' </summary>
    Public Sub CreateControls(ByVal iConfigXMLNode As XmlElement, ByVal iArgs As Hashtable, Optional ByVal iParentControl As Control = Nothing)

    Dim lConfigEL As XmlElement  'real object type would be same as parent node => remove specific node vars
    Dim lControl As Control
    Dim lConNode As XmlNode

        'Clear control list, on the top-level call only: a group's call keeps what stands before it
        While iParentControl Is Nothing AndAlso Me.PictureBox1.Controls.Count > 0
            ' Disposing a child also removes it from its parent's collection, so index 0 moves on
            ' to the next child and the loop ends once PictureBox1 is empty.
            Me.PictureBox1.Controls(0).Dispose()
        End While

        ' At top level the size and colors go to the user control itself, while the created
        ' children are still added to PictureBox1 further down.
        If iParentControl Is Nothing Then
            iParentControl = Me
        End If

        ' An empty or missing WIDTH leaves the size alone. A non-numeric value makes Integer.Parse
        ' throw, and no Try here catches it, so the build stops.
        If iConfigXMLNode.GetAttribute("WIDTH") <> String.Empty Then
            iParentControl.Width = Integer.Parse(iConfigXMLNode.GetAttribute("WIDTH"))
        End If

        If iConfigXMLNode.GetAttribute("HEIGHT") <> String.Empty Then
            iParentControl.Height = Integer.Parse(iConfigXMLNode.GetAttribute("HEIGHT"))
        End If

        ' If the picture fails to load, the error is traced and the background is left empty. The
        ' rest of the layout is still built. A group's picture goes behind the group.
        If iConfigXMLNode.HasAttribute("PICTURE") Then
            Try
                Dim lPicture As New Bitmap(BExFileServices.ResolveBWURNSafe(iConfigXMLNode.GetAttribute("PICTURE")))
                If iParentControl Is Me Then
                    Me.PictureBox1.Image = lPicture
                Else
                    iParentControl.BackgroundImage = lPicture
                End If
            Catch e As Exception
                If iParentControl Is Me Then Me.PictureBox1.Image = Nothing
                BExTrace.WriteException("$ Attempt to load : " & _
                                        iConfigXMLNode.GetAttribute("PICTURE") & _
                                        " failed!", _
                                        e, _
                                        Diagnostics.TraceLevel.Error)
            End Try
        End If

        Try
            If iConfigXMLNode.HasAttribute("BACKGROUNDCOLOR") Then
                ' Any value containing "transparent" in any letter case, for example
                ' "Transparent", gives Color.Transparent. Anything else goes to ParseColor, and a
                ' parse failure is traced and leaves the color unchanged.
                If iConfigXMLNode.GetAttribute("BACKGROUNDCOLOR").ToLower.IndexOf("transparent") <> -1 Then 'indexof result
                    iParentControl.BackColor = Color.Transparent
                Else
                    iParentControl.BackColor = BExTypeConversions.ColorConversion.ParseColor(iConfigXMLNode.GetAttribute("BACKGROUNDCOLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad BAckColor: " & iConfigXMLNode.OuterXml, ex)
        End Try

        Try
            ' Only element children count, so comments and text nodes are skipped. Controls added
            ' earlier get lower collection indexes, and in Windows Forms that puts them in front
            ' of later siblings where they overlap.
            For Each lConNode In iConfigXMLNode.ChildNodes
                If TypeOf lConNode Is XmlElement Then

                    lConfigEL = CType(lConNode, XmlElement)
                    lControl = Nothing


                    ' Names are compared lower-cased, so "CheckBox" and "checkbox" take the same
                    ' branch. Names in the first list that MakeInputControl has no branch for come
                    ' back as Nothing and add no control.
                    Select Case lConfigEL.LocalName.ToLower
                        Case "checkbox", "radiobutton", "text", "textfield", "textf4", "text", "dropdown", "integer", "historycombobox", "combobox", "input", "textbox", "queryviewxorquery", "control"
                            lControl = MakeInputControl(lConfigEL, iArgs)
                        Case "grid"
                            lControl = MakeGridControl(lConfigEL, iArgs)
                        Case "label"
                            Dim lLabel As New Label
                            lControl = lLabel
                            lLabel.Text = lConfigEL.GetAttribute(cATTR_caption)
                        Case "picture"
                            Dim lPictureBox As New PictureBox
                            lControl = lPictureBox
                            Try
                                lPictureBox.Image = New Bitmap(BExFileServices.ResolveBWURNSafe(lConfigEL.GetAttribute("SRC")))
                            Catch ex As Exception
                                BExTrace.WriteExceptionADMIN("$ Unable to find Picture Src: " & lConfigEL.OuterXml, ex)
                            End Try
                        ' The group is sized and colored before the recursive call, so the group's
                        ' own WIDTH, HEIGHT and colors are in place when its children are built.
                        ' The recursive call passes the group box as parent, so the clearing loop
                        ' does not run and the children land in the group's Controls.
                        Case "group"
                            Dim lGroupBox As New GroupBox
                            lGroupBox.Text = lConfigEL.GetAttribute("GROUP")
                            lControl = lGroupBox
                            SetControlPositionAndColor(lControl, lConfigEL)
                            CreateControls(lConfigEL, iArgs, lGroupBox)
                        Case Else
                            ' An unknown element is reported through Trace.Fail and yields no
                            ' control. Building then continues with the next sibling.
                            Trace.Fail("Unknown control type: " & lConfigEL.LocalName.ToLower)
                    End Select

                    If Not lControl Is Nothing Then
                        SetControlPositionAndColor(lControl, lConfigEL)
                        SetTextFromBackend(lControl, lConfigEL)
                        ' A control with no NAME attribute gets a generated name from a fixed
                        ' prefix plus BExGUID.GetGuid25.
                        If lControl.Name = String.Empty Then
                            lControl.Name = "ABC" & BExGUID.GetGuid25
                        End If
                        ' Top-level controls go into PictureBox1 so they sit on top of its image.
                        ' SetData and AcceptChanges also start from PictureBox1.
                        If iParentControl Is Me Then
                            Me.PictureBox1.Controls.Add(lControl)
                        Else
                            iParentControl.Controls.Add(lControl)
                        End If
                        lControl.Invalidate()
                     End If

                End If
            Next

        Finally
        End Try


    End Sub

    ''' <summary>
    ''' When iInitReg is True, registry-aware controls first load their stored value, and the flag
    ''' is also passed on to XPathSetXPathData.
    ''' </summary>
    Public Sub InitData(ByVal iXMLDataRootNode As XmlElement, ByVal iDataNSMgr As XmlNamespaceManager, Optional ByVal iInitReg As Boolean = False)
        mDataRootNode = iXMLDataRootNode
        SetData(PictureBox1, iXMLDataRootNode, iDataNSMgr, iInitReg)
    End Sub

    ''' <summary>
    ''' For each child, SetData does four steps in order: an optional registry read, then binding
    ''' the XPath data, then recursing into the child's own children, and finally committing. A
    ''' group box is not XPath-bound, so its inputs receive data only through the recursion step.
    ''' </summary>
    Private Sub SetData(ByVal iControl As Control, ByVal iXMLDataRootNode As XmlElement, ByVal iNSMGr As XmlNamespaceManager, Optional ByVal iInitReg As Boolean = False)
    Dim lIBExBCBound As IBExBCXPathBoundControl
    Dim lCon As Control
    Dim lIBExBCRegistry As IBExBCRegSetGet

        For Each lCon In iControl.Controls

            If TypeOf lCon Is IBExBCRegSetGet Then
                lIBExBCRegistry = CType(lCon, IBExBCRegSetGet)
                If iInitReg Then
                    lIBExBCRegistry.RegGetValue()
                End If
            End If

            If TypeOf lCon Is IBExBCXPathBoundControl Then
                lIBExBCBound = CType(lCon, IBExBCXPathBoundControl)
                lIBExBCBound.XPathSetXPathData(iXMLDataRootNode, iNSMGr, True, iInitReg)
            End If

            If lCon.Controls.Count > 0 Then
                SetData(lCon, iXMLDataRootNode, iNSMGr, iInitReg)
            End If

            If TypeOf lCon Is IBExBCXPathBoundControl Then
                lIBExBCBound = CType(lCon, IBExBCXPathBoundControl)
                lIBExBCBound.XPathCommitValue()
            End If

        Next

    End Sub

    ''' <summary>
    ''' Commits the current value of every bound control into the data tree. It returns True
    ''' whatever the controls hold.
    ''' </summary>
    Public Overloads Function ValidateInput() As Boolean
        AcceptChanges(PictureBox1)
        Return True
    End Function

    Public Sub BeginInit()
    End Sub

    Public Sub EndInit()
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and commits each bound control before its children. This is the
    ''' reverse of SetData, which commits a control after its children.
    ''' </summary>
    Private Sub AcceptChanges(ByVal iControl As Control)
    Dim lIBExBCBound As IBExBCXPathBoundControl
    Dim lCon As Control

        For Each lCon In iControl.Controls

            If TypeOf lCon Is IBExBCXPathBoundControl Then
                lIBExBCBound = CType(lCon, IBExBCXPathBoundControl)
                lIBExBCBound.XPathCommitValue()
            End If

            If lCon.Controls.Count > 0 Then
                AcceptChanges(lCon)
            End If

        Next

    End Sub

    ''' <summary>
    ''' The configuration node and iArgs are assigned before ExecLoad runs.
    ''' </summary>
    Private Function MakeGridControl(ByVal iNode As XmlElement, ByVal iArgs As Hashtable) As Control
    Dim lGrid As New BExBCXPathBoundColumnGrid
        With lGrid
            .ConfigNode = iNode
            .Args = iArgs
            .ExecLoad()
        End With
        Return lGrid
    End Function

    ''' <summary>
    ''' Creates the concrete bound control for the element name and applies element-specific
    ''' attributes and DEFAULT. It then applies the shared binding steps to any control it made: the
    ''' XPath, the full node when XPATHSEPARATOR is set, and the registry restore. For names without
    ''' a branch it traces the element and returns Nothing.
    ''' </summary>
    Private Function MakeInputControl( _
                            ByVal iNode As XmlElement, _
                            ByVal iArgs As Hashtable _
                            ) As Control

    Dim lIBExBCBound As IBExBCXPathBoundControl
    Dim lResCon As Control
        Select Case iNode.LocalName.ToLower
            Case "checkbox"
                Dim lCheckBox As New BExControls.BExBCXPath.BExBCXPathBoundCheckBox
                lCheckBox.Text = iNode.GetAttribute(cATTR_caption)
                ' DEFAULT is converted with StringToBool and only applied when the attribute is
                ' present. Without it, the control keeps its initial checked state.
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lCheckBox.Checked = BExTypeConversions.StringToBool(iNode.GetAttribute(cATTR_DEFAULT))
                End If
                lIBExBCBound = lCheckBox
            Case "radiobutton"
                Dim lRadioButton As New BExControls.BExBCXPath.BExBCXPathBoundRadioButton
                lRadioButton.Text = iNode.GetAttribute(cATTR_caption)
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lRadioButton.Checked = BExTypeConversions.StringToBool(iNode.GetAttribute(cATTR_DEFAULT))
                End If
                If iNode.HasAttribute("GROUP") Then
                    lRadioButton.Group = iNode.GetAttribute("GROUP")
                End If
                lIBExBCBound = lRadioButton
            Case "text", "textfield"
                Dim lTextBox As New BExControls.BExBCXPath.BExBCXPathBoundTextBox
                ' MAXLENGTH is parsed with no guard, so a non-numeric value throws out of the
                ' whole build.
                If iNode.GetAttribute("MAXLENGTH") <> String.Empty Then
                    lTextBox.MaxLength = Integer.Parse(iNode.GetAttribute("MAXLENGTH"))
                End If
                If iNode.GetAttribute("RESTRICTIONMODE") <> String.Empty Then
                    ' The enum name is matched case-insensitively because of the third argument
                    ' True, so "integer" selects the Integer member. An unknown name is traced and
                    ' the control keeps its current mode.
                    Try
                        lTextBox.RestrictionMode = CType([Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), iNode.GetAttribute("RESTRICTIONMODE"), True), IBExBCRestriction.BExBCRestrictionMode)
                    Catch ex As Exception
                        BExTrace.WriteException("Bad RestrictionMode " & iNode.OuterXml, ex)
                    End Try
                End If
                ' "textfield" differs from "text" only in being multiline with both scroll bars.
                If iNode.LocalName.ToLower = "textfield" Then
                    lTextBox.Multiline = True
                    lTextBox.ScrollBars = ScrollBars.Both

                End If
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lTextBox.Text = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                lIBExBCBound = lTextBox
            Case "textf4"
                Dim lTextBoxF4 As New BExControls.BExBCXPath.BExBCXPathBoundTextBoxF4
                'no transparency from designer 
                lTextBoxF4.btnMore.BackColor = Color.LightGray
                If iNode.GetAttribute("MAXLENGTH") <> String.Empty Then
                    lTextBoxF4.MaxLength = Integer.Parse(iNode.GetAttribute("MAXLENGTH"))
                End If
                If iNode.GetAttribute("RESTRICTIONMODE") <> String.Empty Then
                    Try
                        lTextBoxF4.RestrictionMode = CType([Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), iNode.GetAttribute("RESTRICTIONMODE"), True), IBExBCRestriction.BExBCRestrictionMode)
                    Catch ex As Exception
                        BExTrace.WriteException("Bad RestrictionMode " & iNode.OuterXml, ex)
                    End Try
                End If
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lTextBoxF4.Text = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                ' Boolean.Parse accepts only "True" or "False", in any letter case. A value such
                ' as "1" or "yes" throws, is traced, and leaves ReadOnly unchanged.
                If iNode.GetAttribute("READONLY") <> String.Empty Then
                    Try
                        lTextBoxF4.ReadOnly = Boolean.Parse(iNode.GetAttribute("READONLY"))
                    Catch ex As Exception
                        BExTrace.WriteException("$ ", ex)
                    End Try
                End If

                lIBExBCBound = lTextBoxF4
                ' The service is looked up by the configuration element. If the returned object
                ' does not implement the interface, CType throws and the build stops; Nothing
                ' passes through unchanged.
                lTextBoxF4.F4DialogRequest = CType(F4DefaultServiceProvider.DefInstance.ObtainF4Service(iNode, GetType(IF_F4StandardInterfaces.F4DialogReturnValueService)), IF_F4StandardInterfaces.F4DialogReturnValueService)

            ' Two services are looked up by fixed keys. The QU request is typed as the
            ' multiple-values return service and the QV request as the single-value one.
            Case "queryviewxorquery"
                Dim lQueryViewXorQuery As New BExControls.BExBCXPath.BExBCXPathBoundQUQV
                lIBExBCBound = lQueryViewXorQuery
                lQueryViewXorQuery.F4DialogRequestQU = CType(F4DefaultServiceProvider.DefInstance.ObtainF4Service("F4:OD:QUCU", GetType(IF_F4StandardInterfaces.F4DialogReturnValuesService)), IF_F4StandardInterfaces.F4DialogReturnValuesService)
                lQueryViewXorQuery.F4DialogRequestQV = CType(F4DefaultServiceProvider.DefInstance.ObtainF4Service("F4:OD:QV", GetType(IF_F4StandardInterfaces.F4DialogReturnValueService)), IF_F4StandardInterfaces.F4DialogReturnValueService)

            ' The restriction is fixed to Integer, and MAXLENGTH and RESTRICTIONMODE on an
            ' "integer" element are not read.
            Case "integer"
                Dim lTextBox As New BExControls.BExBCXPath.BExBCXPathBoundTextBox
                lTextBox.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.Integer
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lTextBox.Text = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                lIBExBCBound = lTextBox
            Case "dropdown"
                Dim lDropDownBox As New BExControls.BExBCXPath.BExBCXPathBoundDropDownBox2
                ' The list is filled before DEFAULT is applied as SelectedKey, so the default key
                ' can be chosen from entries that already exist.
                BExConfigurableControl.FillDropDownValues(lDropDownBox, iNode)
                If iNode.HasAttribute(cATTR_DEFAULT) Then
                    lDropDownBox.SelectedKey = iNode.GetAttribute(cATTR_DEFAULT)
                End If
                lIBExBCBound = lDropDownBox
            Case "historycombobox", "combobox"
                Dim lHistComboBox As New BExControls.BExBCXPath.BExBCXPathBoundHistoryComboBox
                'Defaults from VB6 Designer
                lHistComboBox.BorderStyle = BorderStyle.None
                lHistComboBox.Charlist = ""
                lHistComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                lHistComboBox.HistoryAging = TimeSpan.Parse("00:00:00")
                lHistComboBox.HistoryAutoFilter = BExBCHistTextBox.EnumHistoryAutoFilter.None
                lHistComboBox.HistoryLength = 15
                lHistComboBox.HistoryRegistryMergeOrder = BExBCHistTextBox.EnumHistoryRegistryMergeOrder.Before
                lHistComboBox.HistorySortOrder = BExBCHistTextBox.EnumHistorySortOrder.Before
                lHistComboBox.InitReg = ""
                lHistComboBox.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.None
                lHistComboBox.InitReg = "%INIT"
                ' The registry value is read before FillComboBoxValues. That helper captures the
                ' box's text on entry and tries to reselect that text after refilling the list.
                If TypeOf lHistComboBox Is IBExBCRegSetGet AndAlso _
               iNode.GetAttribute("SETGETID") <> String.Empty Then
                    lHistComboBox.RegGetValue(BExTrace.APPPrefix, _
                                          iNode.GetAttribute("SETGETID"), _
                                          BExControlsConst.EnumRegMode.ForceRest)
                End If
                ' FillComboBoxValues also sets DropDownStyle from the element's type attribute,
                ' which replaces the DropDownList set above.
                BExConfigurableControl.FillComboBoxValues(lHistComboBox, iNode)
                lIBExBCBound = lHistComboBox
            Case Else
                BExTrace.WriteExceptionADMIN("$ Unknown Type: " & iNode.OuterXml, New Exception("Unknown type"))
        End Select

        If Not lIBExBCBound Is Nothing Then
            ' The XPATH attribute is passed with iArgs through BExXMLShared.EvalXPATH, and the
            ' result is what the control binds to.
            lIBExBCBound.XPath = BExXMLShared.EvalXPATH(iNode.GetAttribute("XPATH"), iArgs)
            ' When XPATHSEPARATOR is given, the control also receives the whole configuration
            ' element.
            If iNode.GetAttribute("XPATHSEPARATOR") <> String.Empty Then
                lIBExBCBound.SetXPathWithFullNode(iNode)
            End If

            If TypeOf lIBExBCBound Is IBExBCRegSetGet AndAlso _
               iNode.GetAttribute("SETGETID") <> String.Empty Then
                CType(lIBExBCBound, IBExBCRegSetGet).RegGetValue(BExTrace.APPPrefix, _
                                      iNode.GetAttribute("SETGETID"), _
                                      BExControlsConst.EnumRegMode.ForceRest)

            End If

            ' Every branch that sets lIBExBCBound assigns a Control subclass, so this cast holds.
            lResCon = CType(lIBExBCBound, Control)
        Else
            lResCon = Nothing
        End If


        Return lResCon

    End Function

    ''' <summary>
    ''' Runs only while CommunicationFactory reports a connection and both TEXTPROGRAM and TEXTKEY
    ''' are present. The control's current text is passed along, and whatever BWTextReport returns
    ''' replaces that text.
    ''' </summary>
    Private Sub SetTextFromBackend(ByVal iControl As Control, _
                                   ByVal iEl As XmlElement)

        If CommunicationFactory.Connected AndAlso _
           iEl.HasAttribute("TEXTPROGRAM") AndAlso _
           iEl.HasAttribute("TEXTKEY") Then

        Dim lText As String = BExTextPool.BWTextReport(iEl.GetAttribute("TEXTPROGRAM"), _
                                           iEl.GetAttribute("TEXTKEY"), _
                                           iControl.Text)
            iControl.Text = lText
        End If
    End Sub

    ''' <summary>
    ''' NAME, the colors, the geometry and the anchor are each applied on their own, so one bad
    ''' attribute does not stop the others.
    ''' </summary>
    Private Sub SetControlPositionAndColor(ByVal iControl As Control, ByVal iEl As XmlElement)
        If iEl.HasAttribute("NAME") Then
            iControl.Name = iEl.GetAttribute("NAME")
        End If

        Try
            If iEl.HasAttribute("BACKGROUNDCOLOR") Then
                If iEl.GetAttribute("BACKGROUNDCOLOR").ToLower.IndexOf("transparent") <> -1 Then
                    iControl.BackColor = Color.Transparent
                Else
                    iControl.BackColor = BExTypeConversions.ColorConversion.ParseColor(iEl.GetAttribute("BACKGROUNDCOLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad BAckColor: " & iEl.OuterXml, ex)
        End Try

        Try
            If iEl.HasAttribute("COLOR") Then
                If iEl.GetAttribute("COLOR").ToLower.IndexOf("transparent") <> -1 Then
                    iControl.ForeColor = Color.Transparent
                Else
                    iControl.ForeColor = BExTypeConversions.ColorConversion.ParseColor(iEl.GetAttribute("COLOR"))
                End If
            End If
        Catch ex As Exception
            BExTrace.WriteException("$ Bad Color: " & iEl.OuterXml, ex)
        End Try

        ' Each geometry value sits in its own empty Try, so a missing or non-numeric value leaves
        ' only that property unchanged. For example, WIDTH="abc" with HEIGHT="20" sets the height
        ' only.
        Try
            iControl.Width = Integer.Parse(iEl.GetAttribute("WIDTH"))
        Catch ex As Exception
        End Try

        Try
            iControl.Height = Integer.Parse(iEl.GetAttribute("HEIGHT"))
        Catch ex As Exception
        End Try

        Try
            iControl.Left = Integer.Parse(iEl.GetAttribute("LEFT"))
        Catch ex As Exception
        End Try

        Try
            iControl.Top = Integer.Parse(iEl.GetAttribute("TOP"))
        Catch ex As Exception
        End Try

    ' The letters are matched case-sensitively and may come in any order, so "TR" gives Top Or
    ' Right. A non-empty value containing none of T, L, B or R gives AnchorStyles.None, and a
    ' missing ANCHOR gives Top Or Left.
    Dim lAnchor As String = iEl.GetAttribute("ANCHOR")
        If lAnchor <> String.Empty Then
        Dim lANcstyle As AnchorStyles = AnchorStyles.None
            If lAnchor.IndexOf("T") >= 0 Then
                lANcstyle = lANcstyle Or AnchorStyles.Top
            End If
            If lAnchor.IndexOf("L") >= 0 Then
                lANcstyle = lANcstyle Or AnchorStyles.Left
            End If
            If lAnchor.IndexOf("B") >= 0 Then
                lANcstyle = lANcstyle Or AnchorStyles.Bottom
            End If
            If lAnchor.IndexOf("R") >= 0 Then
                lANcstyle = lANcstyle Or AnchorStyles.Right
            End If
            iControl.Anchor = lANcstyle
        Else
            iControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        End If
    End Sub

    ''' <summary>
    ''' Element and attribute names shared by the control builders and the list-filling helpers.
    ''' Entry matching uses the exact element name, so case matters.
    ''' </summary>
    Public Const cELEMENT_valuehelpentry As String = "valuehelpentry"
    Public Const cATTR_valuekey As String = "VALUEKEY"
    Public Const cATTR_DEFAULT As String = "DEFAULT"
    Public Const cATTR_caption As String = "CAPTION"


    ''' <summary>
    ''' Picks one of two modes from the first valuehelpentry child. If that entry carries CAPTION,
    ''' all entries are bound through a key-caption data table. Otherwise each entry's VALUEKEY is
    ''' added as a plain item, and no entries leaves the box unchanged.
    ''' </summary>
    Friend Shared Sub FillDropDownValues(ByVal iComboBox As ComboBox, ByVal iNode As XmlElement)
    Dim lEl As XmlElement
    Dim lConNode As XmlNode
    Dim lEntriesEl As XmlElement = Nothing

        For Each lConNode In iNode.ChildNodes
            If TypeOf lConNode Is XmlElement Then
                lEl = CType(lConNode, XmlElement)
                If lEl.Name = cELEMENT_valuehelpentry Then
                    lEntriesEl = lEl
                    Exit For
                End If
            End If
        Next


    'if values have caption: use key-caption dataview setup 
        If Not lEntriesEl Is Nothing AndAlso _
           lEntriesEl.HasAttribute(cATTR_caption) Then

        Dim lF4ValueKeyCaption As New BExBCDTS.F4VALUEKEYCAPTIONDataTable
        ' The counter advances for every valuehelpentry, including ones skipped for an empty key,
        ' so row numbers can have gaps. Entries A, "" and B give rows 1 and 3.
        Dim lIndex As Integer = 0

            For Each lConNode In iNode.ChildNodes
                If TypeOf lConNode Is XmlElement Then
                    lEl = CType(lConNode, XmlElement)

                    If lEl.Name = cELEMENT_valuehelpentry Then
                    Dim lKey As String = lEl.GetAttribute(cATTR_valuekey)
                        lIndex = lIndex + 1
                    Dim lCaption As String = lEl.GetAttribute(cATTR_caption)
                        ' An entry without CAPTION displays its key, so VALUEKEY="X" shows "X".
                        If lCaption = String.Empty Then
                            lCaption = lKey
                        End If
                        If lKey <> String.Empty Then
                            lF4ValueKeyCaption.AddF4VALUEKEYCAPTIONRow(lIndex, lKey, lCaption)
                        End If
                    End If
                End If
            Next

            ' Rows are accepted and the old items cleared before the box is bound to a view of the
            ' table.
            lF4ValueKeyCaption.AcceptChanges()
            iComboBox.Items.Clear()
            iComboBox.BeginUpdate()
        Dim lDataView As DataView = New DataView(lF4ValueKeyCaption)
            iComboBox.DataSource = lDataView
            ' The list shows the CAPTION column, while the VALUEKEY column is the bound value.
            iComboBox.ValueMember = lF4ValueKeyCaption.VALUEKEYColumn.ColumnName
            iComboBox.DisplayMember = lF4ValueKeyCaption.CAPTIONColumn.ColumnName
            iComboBox.DataSource = lDataView
            iComboBox.EndUpdate()

        Else

            ' In plain mode every entry's VALUEKEY is added as a string, including an empty one.
            For Each lConNode In iNode.ChildNodes
                If TypeOf lConNode Is XmlElement Then
                    lEl = CType(lConNode, XmlElement)

                    If lEl.Name = cELEMENT_valuehelpentry Then
                        iComboBox.Items.Add(lEl.GetAttribute(cATTR_valuekey))
                    End If
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' Saves the box's text on entry, refills the items from valuehelpentry children, and sets
    ''' DropDownStyle from the node's type attribute. It then selects the default entry or restores
    ''' the saved text. A Nothing node leaves the box untouched.
    ''' </summary>
    Public Shared Sub FillComboBoxValues(ByVal icmb As ComboBox, ByVal iNode As System.Xml.XmlNode)

    Dim lEl As XmlElement
    Dim lConNode As XmlNode

    Dim lkey As String
    Dim lReg As String = icmb.Text
    Dim lIndex As Integer = -1
    Dim lIndexDefault As Integer = -1

        If Not iNode Is Nothing Then

            icmb.Items.Clear()
            ' The type is compared lower-cased. "dropdown" and "combo" give DropDown,
            ' "dropdownlist" and "listbox" give DropDownList, "text" gives Simple, and any other
            ' value gives DropDown.
            Select Case BExXMLShared.ParseAttrStringVal(iNode, "@type", "DropDown").ToLower
                Case "dropdown", "combo"
                    icmb.DropDownStyle = ComboBoxStyle.DropDown
                Case "dropdownlist", "listbox"
                    icmb.DropDownStyle = ComboBoxStyle.DropDownList
                Case "text"
                    icmb.DropDownStyle = ComboBoxStyle.Simple
                Case Else
                    icmb.DropDownStyle = ComboBoxStyle.DropDown
            End Select

            For Each lConNode In iNode.ChildNodes
                If TypeOf lConNode Is XmlElement Then
                    lEl = CType(lConNode, XmlElement)
                    If lEl.Name = cELEMENT_valuehelpentry Then
                        lkey = lEl.GetAttribute(cATTR_valuekey)

                        icmb.Items.Add(lkey)

                        ' IndexOf returns the first occurrence, so with duplicate keys A, B, A and
                        ' saved text A the index is 0.
                        If lkey = lReg Then
                            lIndex = icmb.Items.IndexOf(lkey)
                        End If

                        ' When several entries are flagged DEFAULT, the last one flagged decides
                        ' which key is used, but its position is still that key's first
                        ' occurrence.
                        If BExXMLShared.ParseAttrBoolVal(lEl, "@" & cATTR_DEFAULT, False) Then
                            lIndexDefault = icmb.Items.IndexOf(lkey)
                        End If
                    End If

                End If
            Next
            Dim blnresetatstart As Boolean = BExXMLShared.ParseAttrBoolVal(iNode, "@reset", False)
            Try
                ' The default entry wins when reset is requested or the captured text is "%INIT",
                ' but only if a default was found.
                If (blnresetatstart Or lReg = "%INIT") And Not (lIndexDefault = -1) Then
                    icmb.Text = CStr(icmb.Items(lIndexDefault))
                    icmb.SelectedIndex = lIndexDefault
                End If
                ' Without a reset, a DropDown box gets the saved text back even if it matches no
                ' entry. A DropDownList box is reselected only if the saved text matched a key,
                ' and a Simple box is left as the list fill left it.
                If (Not blnresetatstart) And lReg <> "%INIT" Then
                    If icmb.DropDownStyle = ComboBoxStyle.DropDown Then
                        icmb.Text = lReg
                    ElseIf icmb.DropDownStyle = ComboBoxStyle.DropDownList And Not lIndex = -1 Then
                        icmb.Text = CStr(icmb.Items(lIndex))
                        icmb.SelectedIndex = lIndex
                    End If
                End If

            Catch ex As Exception
            End Try
            Try
                ' Boxes that are BExBCHistTextBox merge their stored history after the items are
                ' set. For other boxes the cast throws, and the exception is only traced.
                CType(icmb, BExBCHistTextBox).HistoryMergeFromRegistry()
            Catch ex As Exception
                BExTrace.WriteException("$ cast errors are ok ?", ex)
            End Try
        End If
    End Sub


End Class
