' Binds an editable history combo box to one XPath location under an XML element, so the box's
' text and the XML value stay in step. The element, namespace manager and path must be set first,
' through XPathSetXPath or XPathSetXPathData. Retrieving then loads the text from the XML, or
' calls RegGetValue when the path yields DBNull. Once bound, every text edit or list selection
' writes the current text to the path through SetXPATHCreating. An explicit commit does the same
' write and then calls RegSetValue and HistorySaveCurrentValueInHistory.
Option Explicit On

Imports dramevel.bi.et.common.BExXMLServices
Imports System.Xml

Namespace BExBCXPath
    Public Class BExBCXPathBoundHistoryComboBox
        Inherits dramevel.bi.et.common.BExControls.BExBCHistTextBox
        Implements IBExBCXPathBoundControl

#Region " Class Level Variables "
        ''' <summary>
        ''' Element the XPath is evaluated against; while it is Nothing, the change handlers and the
        ''' commit write nothing.
        ''' </summary>
        Protected oRootNode As System.Xml.XmlElement
        Protected oNSMGR As System.Xml.XmlNamespaceManager
        ''' <summary>
        ''' Starts empty, and an empty path also blocks every write, so a control with a root but no
        ''' path stays unbound.
        ''' </summary>
        Protected oXPATH As String = ""


#End Region

        ' Sonderfunktion zum Setzen einzelner Attribute aus einer Range mit den größeren Berechtigungsdaten
        Private mMyNode As XmlNode

#Region " Constructor "
        Public Sub New()
            MyBase.New()
            ' The user can type free text as well as pick listed items, and a stored value
            ' that is not listed is shown.
            DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        End Sub
#End Region

#Region " IBExBCXPathBoundControl Interface Implementation Properties "

        Public Property XPathRootNode() As System.Xml.XmlElement
            Get
                Return oRootNode
            End Get
            Set(ByVal Value As System.Xml.XmlElement)
                oRootNode = Value
            End Set
        End Property

        Public Property XPathNSMgr() As System.Xml.XmlNamespaceManager Implements IBExBCXPathBoundControl.XPathNSMgr
            Get
                Return oNSMGR
            End Get
            Set(ByVal Value As System.Xml.XmlNamespaceManager)
                oNSMGR = Value
            End Set
        End Property

        Public Property XPath() As String Implements IBExBCXPathBoundControl.XPath
            Get
                Return oXPATH
            End Get
            Set(ByVal Value As String)
                oXPATH = Value
            End Set
        End Property

        ' Sonderfunktion zum Setzen einzelner Attribute aus einer Range mit den größeren Berechtigungsdaten
        Public Sub SetXPathWithFullNode(ByVal lMyNOde As XmlNode) Implements IBExBCXPathBoundControl.SetXPathWithFullNode
            mMyNode = lMyNOde
        End Sub

#End Region

#Region " IBExBCXPathBoundControl Interface Implementation Methods "
        ''' <summary>
        ''' Only stores the three values; nothing is read or written until a retrieve, a text change
        ''' or a commit follows.
        ''' </summary>
        Sub XPathSetXPath(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPath
            XPathNSMgr = iNSMGR
            XPathRootNode = iRootNode
            XPath = iXPath
        End Sub
        Sub XPathSetXPathRetrieving(ByVal iXPath As String, ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager) Implements IBExBCXPathBoundControl.XPathSetXPathRetrieving
            ' Binding has to come first because XPathRetrieveValue evaluates the stored path
            ' against the stored root and manager.
            XPathSetXPath(iXPath, iRootNode, iNSMGR)
            '-PI6304-514
            XPathRetrieveValue()
        End Sub


#End Region

        ''' <summary>
        ''' Replaces the root and namespace manager but keeps the stored XPath, so the same path can
        ''' be pointed at another element.
        ''' </summary>
        Sub XPathSetXPathData(ByVal iRootNode As System.Xml.XmlElement, ByVal iNSMGR As System.Xml.XmlNamespaceManager, Optional ByVal iRetrieving As Boolean = False, Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathSetXPathData
            XPathRootNode = iRootNode
            XPathNSMgr = iNSMGR
            If iRetrieving Then XPathRetrieveValue()
        End Sub
        ' Sonderfunktion zum schnellen Setzen der Daten ins darunter liegende
        ' XMLDokument
        Protected Sub OnEvent_TextChanged(ByVal iSender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
            ' Runs for typing and for code that assigns Text alike. This includes the assignment
            ' in XPathRetrieveValue, so a freshly read value is written straight back to the same
            ' path.
            If oRootNode IsNot Nothing Then
                '-PI5736-628
                If oXPATH <> String.Empty Then
                    BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Covers list picks. A pick usually changes Text too, so the same value can be written
        ''' once here and once in the TextChanged handler.
        ''' </summary>
        Protected Sub OnEvent_SelIndexChanged(ByVal iSender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
            If oRootNode IsNot Nothing Then
                '-PI5736-628
                If oXPATH <> String.Empty Then
                    BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                End If
            End If
        End Sub
        '----------------------------------------------------------------------------------------------
        ' XPathRetrieveValue
        '   Holt sich den Wert aus dem darunter liegenden XML.  
        '   In diesem Fall wird als eine Kombobox samt Historie dargestellt.
        '
        Private Sub XPathRetrieveValue(Optional ByVal iRegistryGet As Boolean = False) Implements IBExBCXPathBoundControl.XPathRetrieveValue
            ' The result is DBNull.Value when the path yields no value; any other result is taken
            ' as the text.
            Dim tValue As Object = BExXMLShared.GetXPATHValueOrDBNULL(oRootNode, oNSMGR, oXPATH)

            If tValue Is DBNull.Value Then
                ' With no XML value, filling the text is left to RegGetValue instead of clearing
                ' the box.
                RegGetValue()
            Else
                Me.Text = CStr(tValue)
            End If
        End Sub
        '-------------------------------------------------------------------------------------------
        ' XPathCommitValue
        '   Schreibt den Wert ins XMLDokument.
        Private Sub XPathCommitValue() Implements IBExBCXPathBoundControl.XPathCommitValue
            ' Same guards as the change handlers, so the registry and history calls run only when
            ' the XML write is made, and always after it.
            If oRootNode IsNot Nothing Then
                '-PI5736-628
                If oXPATH <> String.Empty Then
                    BExXMLShared.SetXPATHCreating(oRootNode, oNSMGR, oXPATH, Me.Text)
                    RegSetValue()
                    HistorySaveCurrentValueInHistory()
                End If
            End If
        End Sub
#Region " Event Handler "

#End Region

    End Class

End Namespace
