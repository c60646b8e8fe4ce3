' Keeps a text box's text in step with an XML node, located by an XPath expression evaluated
' against a root element with a namespace manager. Callers set the root, namespace manager and
' path, and may then retrieve the stored text into the control. Each TextChanged writes the whole
' current text back through SetXPATHCreating, so the document follows every edit. XPathCommitValue
' performs the same write on request. Writes are skipped while the root is Nothing or the path is
' empty.
Imports System.Xml

Imports dramevel.bi.et.common.BExXMLServices

Namespace BExBCXPath
Public Class BExBCXPathBoundTextBox
    Inherits BExBCTextBox
    Implements IBExBCXPathBoundControl

#Region "Declarations"
    Protected oRootNode As XmlElement
    Protected oNSMGR As XmlNamespaceManager
    Protected oXPATH As String = ""


    Private mMyNode As XmlNode
#End Region

#Region "Public Properties"

    Property XPathRootNode() As XmlElement
        Get
            Return Me.oRootNode
        End Get
        Set(ByVal Value As XmlElement)
            Me.oRootNode = Value
        End Set
    End Property

    Property XPathNSMgr() As XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
        Get
            Return Me.oNSMGR
        End Get
        Set(ByVal Value As XmlNamespaceManager)
            Me.oNSMGR = Value
        End Set
    End Property

    Property XPath() As String Implements IBExBCXPathBoundControl.XPath
        Get
            Return Me.oXPATH
        End Get
        Set(ByVal Value As String)
            Me.oXPATH = Value
        End Set
    End Property

#End Region

#Region "XPATHBound Handling"

    Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
        Me.mMyNode = lMyNOde
    End Sub

    ''' <summary>
    ''' Only stores the binding; the displayed text stays unchanged until XPathRetrieveValue is
    ''' called.
    ''' </summary>
    Public Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
        Me.XPathNSMgr = iNSMGR
        Me.XPathRootNode = iRootNode
        Me.XPath = iXPath
    End Sub

    ''' <summary>
    ''' The binding is set before the read, because the read depends on those fields.
    ''' </summary>
    Public Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
        Me.XPathSetXPath(iXPath, iRootNode, iNSMGR)
        Me.XPathRetrieveValue()
    End Sub

    ''' <summary>
    ''' Keeps the current XPath and swaps only the document root and namespace manager. Retrieval
    ''' runs only when iRetrieving is True.
    ''' </summary>
    Public Sub XPathSetXPathData(ByVal iRootNode As XmlElement, ByVal iNSMGR As XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
        Me.XPathRootNode = iRootNode
        Me.XPathNSMgr = iNSMGR
        If iRetrieving Then
            Me.XPathRetrieveValue(iRegistryGet)
        End If
    End Sub

    ''' <summary>
    ''' Writes on every text change, including changes made by retrieval itself, so the whole text
    ''' is stored each time.
    ''' </summary>
    Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        If Me.oRootNode IsNot Nothing Then
            If Not Me.oXPATH = String.Empty Then
                Call BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH, MyBase.Text)
            End If
        End If

    End Sub

    Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
        Dim xPathValue As Object

        xPathValue = BExXMLShared.GetXPATHValueOrDBNULL(Me.oRootNode, Me.oNSMGR, Me.oXPATH)

        ' A missing value clears the box unless the registry fallback is requested; the radio
        ' button instead leaves its state untouched.
        If xPathValue Is DBNull.Value Then
            If iRegistryGet Then
                Me.RegGetValue()
            Else
                MyBase.Text = ""
            End If
        Else
            ' A found value is shown as text without any conversion, unlike the radio button's
            ' boolean parsing.
            MyBase.Text = CType(xPathValue, String)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same guards as the TextChanged handler and stores the current text verbatim.
    ''' </summary>
    Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
        If Me.oRootNode IsNot Nothing Then
            If Not Me.oXPATH = String.Empty Then
                Call BExXMLShared.SetXPATHCreating(Me.oRootNode, Me.oNSMGR, Me.oXPATH, MyBase.Text)
            End If
        End If
    End Sub
#End Region

    Sub New()
        MyBase.New()
    End Sub

End Class


End Namespace
