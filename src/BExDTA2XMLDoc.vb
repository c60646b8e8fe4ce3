' Copies data between a DataTable and an XML tree in both directions, steered by column
' ExtendedProperties: a plain XPATH, or numbered XPATH1 to XPATH100 entries with optional
' XPATHnTYPE flags and an XPATHSEPARATOR that packs several XML values into one cell. Every path
' holds a [$ROWINDEX] step marking the repeating row element. DataTable2XMLDoc replaces that step
' with the 1-based row number when writing. XMLDoc2DataTable cuts paths there to find the row
' elements and the path inside each one. Both methods pick the row template with the same column
' scan, and ParseType turns text read from XML back into the column's type.
Imports dramevel.bi.et.common.BExTypeConversions
Imports dramevel.bi.et.common.HelperFunctions
Imports System.Xml
Imports dramevel.bi.et.common.BExXMLServices.BExXMLShared

Public Class BExDTA2XMLDoc

#Region "Private_member"
    ''' <summary>
    ''' Placeholder in XPath templates, searched as [$ROWINDEX]; it stands for the 1-based position
    ''' of a row element among its siblings.
    ''' </summary>
    Private Const cROWINDEX As String = "$ROWINDEX"
#End Region

    ''' <summary>
    ''' Removes detached rows one at a time. After each removal it leaves the For Each, because
    ''' changing Rows while enumerating it invalidates the enumerator, then calls itself to rescan
    ''' from the start. Recursion depth equals the number of rows removed, and it stops once a full
    ''' pass finds none.
    ''' </summary>
    Private Shared Sub RemoveDetached(ByVal iDTA As DataTable)
        Dim mRow As DataRow
        Dim mHasMore As Boolean = False
        For Each mRow In iDTA.Rows
            If mRow.RowState = DataRowState.Detached Then
                iDTA.Rows.Remove(mRow)
                mHasMore = True
                Exit For
            End If
        Next
        If mHasMore Then
            RemoveDetached(iDTA)
        End If
    End Sub

    ''' <summary>
    ''' transfer data from a datatable to an xml node 
    ''' </summary>
    Public Shared Sub DataTable2XMLDoc(ByVal iDTA As DataTable, ByVal cXML As XmlNode, ByVal iNSMgr As XmlNamespaceManager)

        ' for the xml not necessary but to count rows
        Dim mIDX As Integer

        ' remove possible detched rows
        RemoveDetached(iDTA)

        ' AcceptChanges drops rows in Deleted state and marks the rest Unchanged, so deleted rows
        ' get no row number below and their old XML rows fall into the surplus removed at the end.
        iDTA.AcceptChanges()

#If TRACE Then
        System.Diagnostics.Trace.Assert(iDTA.Columns.Count > 0)
#End If

        ' remove all nodes which are set via XPath on allowed columns
        Dim mRowTemplate As String = String.Empty

        'look for XPath definition
        Dim mRow As DataRow
        Dim mColumn As DataColumn
        Dim mXPath As String
        Dim mXRowPath As String

        ' Row template: a column with a plain XPATH ends the scan. Otherwise the first
        ' non-READONLY entry among XPATH1 to XPATH100 is taken and ends it too; a column's entries
        ' stop at the first empty one.
        ' The template must contain [$ROWINDEX], since the surplus-row removal below cuts the path
        ' there and Substring throws when it is absent.
        For Each mColumn In iDTA.Columns
            mRowTemplate = CStr(mColumn.ExtendedProperties("XPATH"))
            If mRowTemplate <> String.Empty Then Exit For
            Dim mItem As Integer
            For mItem = 1 To 100
                Dim mType As String = CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString & "TYPE"))
                If CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString)) = String.Empty Then
                    Exit For
                ElseIf mType Is Nothing OrElse mType <> "READONLY" Then
                    mRowTemplate = CStr(mColumn.ExtendedProperties("XPATH" & CStr(mItem)))
                    Exit For
                End If

            Next
            If mRowTemplate <> String.Empty Then Exit For
        Next
        ' mIDX starts at 0 and rises once per row, so the first row writes to position [1],
        ' matching XPath's 1-based positions and the numbering XMLDoc2DataTable gives the rows it
        ' reads.
        For Each mRow In iDTA.Rows
            Dim mColIDX As Integer = 0
            mIDX += 1
            For Each mColumn In iDTA.Columns
                ' mColIDX follows column order to index the row directly; null cells write
                ' nothing, so a node already at that path keeps its old content.
                If mRow.RowState <> DataRowState.Detached AndAlso Not mRow.IsNull(mColIDX) Then
                    Dim mVal As String

                    ' Booleans go through IIfString with "X" for True and an empty string for
                    ' False; every other type is converted with CStr.
                    If mColumn.DataType Is GetType(System.Boolean) Then
                        mVal = IIfString(CBool(mRow(mColIDX)), "X", "")
                    Else
                        mVal = CStr(mRow(mColIDX))
                    End If

                    If CStr(mColumn.ExtendedProperties("XPATHSEPARATOR")) <> String.Empty Then
                        ' The whole XPATHSEPARATOR splits, as XMLDoc2DataTable joins with it.
                        Dim mSeparator = CStr(mColumn.ExtendedProperties("XPATHSEPARATOR"))
                        Dim maVal() As String = mVal.Split(New String() {mSeparator}, StringSplitOptions.None)
                        Dim maXPath As New ArrayList
                        For mItem As Integer = 1 To 100
                            Dim mXP As String = CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString))
                            If mXP = String.Empty Then
                                Exit For
                            ElseIf CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString & "TYPE")) <> "READONLY" Then
                                maXPath.Add(mXP)
                            End If
                        Next
                        ' Values and writable paths are paired by position and the shorter list
                        ' wins. With separator ";", value "a;b;c" and writable XPATH1 and XPATH2,
                        ' "a" and "b" are written and "c" is dropped. READONLY entries are skipped
                        ' without shifting the pairing.
                        Dim mCount As Integer = Math.Min(maXPath.Count, maVal.Length)
                        For mItem As Integer = 0 To mCount - 1
                            Dim mXP As String
                            Dim mV As String
                            mXP = CStr(maXPath(mItem))
                            mV = maVal(mItem)

                            ' Only the placeholder text is replaced, so for row 3
                            ' data/row[$ROWINDEX]/@a becomes data/row[3]/@a before
                            ' SetXPATHCreating writes the value there.
                            mXP = mXP.Replace(cROWINDEX, mIDX.ToString)

                            SetXPATHCreating(cXML, iNSMgr, mXP, mV)
                        Next
                    Else
                        ' Columns without XPATHSEPARATOR use only the plain XPATH; a column with
                        ' neither is not written.
                        mXPath = CStr(mColumn.ExtendedProperties("XPATH"))
                        If mXPath <> String.Empty Then
                            mXPath = mXPath.Replace(cROWINDEX, mIDX.ToString)

                            SetXPATHCreating(cXML, iNSMgr, mXPath, mVal)

                        End If
                    End If
                End If
                mColIDX += 1

            Next
        Next
        'remove any other node which belongs to this datarow
        mIDX += 1

        ' abc.xyz[ROWINDEX] -> abc.xyz[3]

        mXRowPath = mRowTemplate.Substring(0, mRowTemplate.IndexOf("[" & cROWINDEX & "]"))
        ' After the row loop mIDX is one past the last row. Example: two rows and template
        ' data/row[$ROWINDEX]/@a give data/row[3].
        mXRowPath = mXRowPath & "[" & mIDX.ToString & "]"

        ' Each pass removes the node at that position; its following siblings move up one place,
        ' so the loop repeats until no row element beyond the table's row count is left.
        Do While cXML.SelectSingleNode(mXRowPath, iNSMgr) IsNot Nothing
            Dim lRow As XmlNode = cXML.SelectSingleNode(mXRowPath, iNSMgr)
            lRow.ParentNode.RemoveChild(lRow)
        Loop

    End Sub

    ''' <summary>
    ''' method transfers data from xml dom data to a destination "adaptable" datatable.
    ''' </summary>
    ''' <param name="iXML">datasource as XmlNode</param>
    ''' <param name="iDta">destination (DataGrid) DataTable</param>
    ''' <param name="iNSMgr">related xmlnamespacemanager</param>
    Public Shared Sub XMLDoc2DataTable(ByVal iXML As XmlNode, ByVal iDta As DataTable, ByVal iNSMgr As XmlNamespaceManager)

        Dim mColumn As DataColumn

        ' BExDataColumn columns receive the source node and namespace manager before loading, so
        ' they hold the XML context the rows are read from.
        For Each mColumn In iDta.Columns
            If TypeOf (mColumn) Is BExDataColumn Then
                DirectCast(mColumn, BExDataColumn).XmlNode = iXML
                DirectCast(mColumn, BExDataColumn).NSMgr = iNSMgr
            End If
        Next
        ' Clear plus AcceptChanges empties the table without leaving Deleted rows behind;
        ' BeginLoadData suspends notifications, index maintenance and constraints until
        ' EndLoadData.
        iDta.Clear()
        iDta.AcceptChanges()
        iDta.BeginInit()
        iDta.BeginLoadData()

        Dim mXRowPath As String
        Dim mXPath As String
        Dim mXPathColumn As DataColumn
        ' Same row template scan as in DataTable2XMLDoc, so both directions agree on which element
        ' repeats per row.
        For Each mXPathColumn In iDta.Columns
            mXPath = CStr(mXPathColumn.ExtendedProperties("XPATH"))
            If mXPath <> String.Empty Then Exit For
            Dim mItem As Integer
            For mItem = 1 To 100
                Dim mType As String = CStr(mXPathColumn.ExtendedProperties("XPATH" & mItem.ToString & "TYPE"))
                If CStr(mXPathColumn.ExtendedProperties("XPATH" & mItem.ToString)) = String.Empty Then
                    Exit For
                ElseIf mType Is Nothing OrElse mType <> "READONLY" Then
                    mXPath = CStr(mXPathColumn.ExtendedProperties("XPATH" & CStr(mItem)))
                    Exit For
                End If
            Next
            If mXPath <> String.Empty Then Exit For
        Next
#If TRACE Then
        System.Diagnostics.Trace.Assert(mXPath <> String.Empty, "$ no xpath column in grid")
        System.Diagnostics.Trace.Assert(mXPath.IndexOf("[" & cROWINDEX & "]") > 0)
#End If

        ' abc.xyz[ROWINDEX] -> abc.xyz 
        mXRowPath = mXPath.Substring(0, mXPath.IndexOf("[" & cROWINDEX & "]"))

        ' Example: template data/row[$ROWINDEX]/@a is cut to data/row, which selects every row
        ' element; each becomes one DataTable row in document order.
        Dim mXRows As XmlNodeList = iXML.SelectNodes(mXRowPath, iNSMgr)

        ' loop thru all rowinstance to create the rows of the dt

        Dim mIDX As Integer = 1
        Dim mXRow As XmlElement
        Dim mNewRow As DataRow
        Dim mXNode As XmlNode
        For Each mXRow In mXRows

            mNewRow = iDta.NewRow
            For Each mColumn In iDta.Columns
                ' __NR__ receives the running 1-based row number instead of XML data.
                If mColumn.ColumnName = "__NR__" Then
                    mNewRow(mColumn.Ordinal) = mIDX
                Else
                    Dim mXSep As String = CStr(mColumn.ExtendedProperties("XPATHSEPARATOR"))

                    If mXSep <> String.Empty Then
                        Dim maXPath As New ArrayList
                        Dim maXVal As New ArrayList
                        Dim mItem As Integer
                        ' Each non-READONLY XPATHn up to the first empty one contributes one
                        ' value. The text after [$ROWINDEX]/ is evaluated relative to the row
                        ' element, so data/row[$ROWINDEX]/@a becomes @a.
                        For mItem = 1 To 100
                            Dim mXP As String = CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString))
                            Dim mType As String = CStr(mColumn.ExtendedProperties("XPATH" & mItem.ToString & "TYPE"))
                            If mType Is Nothing OrElse mType <> "READONLY" Then
                                Dim mXV As String = "NULL"
                                If mXP = String.Empty Then
                                    Exit For
                                Else
#If TRACE Then
                                    Trace.Assert(mXP.IndexOf("[" & cROWINDEX & "]") > 0)
#End If
                                    Dim mXSubPath As String = mXP.Substring(mXP.IndexOf("[" & cROWINDEX & "]") + ("[" & cROWINDEX & "]/").Length)

                                    mXNode = mXRow.SelectSingleNode(mXSubPath, iNSMgr)

                                    ' An attribute gives its own value and an element gives its
                                    ' value attribute. A missing node keeps the literal text NULL,
                                    ' so the value count stays aligned with the paths.
                                    If Not mXNode Is Nothing Then
                                        If TypeOf (mXNode) Is XmlAttribute Then
                                            mXV = CType(mXNode, XmlAttribute).Value
                                        Else
                                            mXV = CType(mXNode, XmlElement).GetAttribute("value")
                                        End If
                                    End If
                                    maXPath.Add(mXSubPath)
                                    maXVal.Add(mXV)
                                End If
                            End If
                        Next
                        Dim mV As String = ""
                        Dim mX As Integer
                        ' Values are joined with the separator and the trailing one is cut off:
                        ' "1" and "NULL" with ";" give "1;NULL", the form DataTable2XMLDoc splits
                        ' again.
                        For mX = 0 To maXPath.Count - 1
                            mV &= CStr(maXVal(mX)) & mXSep
                        Next
                        If mV.EndsWith(mXSep) Then mV = mV.Substring(0, mV.Length - mXSep.Length)
                        ' With no writable paths mV stays empty; for an Int32 column Integer.Parse
                        ' then fails and ParseType yields DBNull.
                        mNewRow(mColumn.Ordinal) = ParseType(mColumn.DataType, mV)
                    Else ' default
                        Dim mXP As String = CStr(mColumn.ExtendedProperties("XPATH"))
                        ' A column without XPATH is set to DBNull.
                        If mXP = String.Empty Then
                            mNewRow(mColumn.Ordinal) = DBNull.Value
                        Else

#If TRACE Then
                            Trace.Assert(mXP.IndexOf("[" & cROWINDEX & "]") > 0)
#End If

                            Dim mXSubPath As String = mXP.Substring(mXP.IndexOf("[" & cROWINDEX & "]") + ("[" & cROWINDEX & "]/").Length)


                            mXNode = mXRow.SelectSingleNode(mXSubPath, iNSMgr)

                            ' If the node is missing, the cell keeps the default value NewRow gave
                            ' it.
                            If Not mXNode Is Nothing Then
                                Dim mV As String
                                If TypeOf (mXNode) Is XmlAttribute Then
                                    mV = CType(mXNode, XmlAttribute).Value
                                Else
                                    mV = CType(mXNode, XmlElement).GetAttribute("value")
                                End If
                                mNewRow(mColumn.Ordinal) = ParseType(mColumn.DataType, mV)
                            End If

                        End If
                    End If
                End If
            Next
            mIDX += 1

            iDta.Rows.Add(mNewRow)

        Next
        iDta.EndLoadData()
        iDta.EndInit()
        Try
            ' AcceptChanges marks the loaded rows Unchanged; any exception it raises is caught and
            ' ignored, so the method returns with whatever rows were added.
            iDta.AcceptChanges()

        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Nothing maps to DBNull. Int32 text goes through Integer.Parse, so text such as "NULL" or ""
    ''' throws and the catch returns DBNull. Boolean goes to StringToBool, and String is returned
    ''' unchanged, including a literal NULL. Any other column type returns Nothing.
    ''' </summary>
    Public Shared Function ParseType(ByVal iType As Type, ByVal iVal As String) As Object
        Try
            If iVal Is Nothing Then
                Return DBNull.Value
            ElseIf iType Is GetType(System.Int32) Then
                Return Integer.Parse(iVal)
            ElseIf iType Is GetType(System.Boolean) Then
                Return StringToBool(iVal)
            ElseIf iType Is GetType(System.String) Then
                Return iVal
            End If
        Catch ex As Exception
            Return DBNull.Value
        End Try
        Return Nothing
    End Function

End Class
