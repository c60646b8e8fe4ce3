' DataColumn subclass that also carries an XmlNode and an XmlNamespaceManager. XMLDoc2DataTable
' sets both on every such column before filling the table, so the column holds the XML source and
' namespace context of the last load.
Imports System.Xml

Public Class BExDataColumn
    Inherits System.Data.DataColumn
#Region " Constructors "
    Public Sub New(ByVal columnName As String, ByVal dataType As Type)
        MyBase.New(columnName, dataType)
    End Sub
#End Region
#Region " Private members "

    Private mXmlNode As XmlNode
    Private mNSMgr As XmlNamespaceManager

#End Region
#Region " Properties "


    ''' <summary>
    ''' assign a XmlNode to use as datasource
    ''' </summary>
    Public Property XmlNode() As XmlNode
        Get
            Return Me.mXmlNode
        End Get
        Set(ByVal Value As XmlNode)
            Me.mXmlNode = Value
        End Set
    End Property


    ''' <summary>
    ''' assign a XmlNamespaceManager for XPath queries 
    ''' </summary>
    Public Property NSMgr() As XmlNamespaceManager
        Get
            Return Me.mNSMgr
        End Get
        Set(ByVal Value As XmlNamespaceManager)
            Me.mNSMgr = Value
        End Set
    End Property
#End Region
End Class
