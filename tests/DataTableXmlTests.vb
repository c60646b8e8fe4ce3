''' <summary>
''' BExDTA2XMLDoc: XML rows into the grid's DataTable and back, and ParseType.
''' </summary>
Public Class DataTableXmlTests

    ''' <summary>
    ''' The grid's table has a number column ahead of the four configured ones, which is why every
    ''' row below carries five values. Column S joins its first and third paths with ';', and its
    ''' READONLY second path is skipped both when reading and when writing.
    ''' </summary>
    Private Const cConfig As String = "<grid NAME='G' NRCOL='X'><column NAME='B' TYPE='BOOLEAN' XPATH='bi:r[$ROWINDEX]/@b'/>" &
        "<column NAME='I' TYPE='INTEGER' XPATH='bi:r[$ROWINDEX]/bi:i'/><column NAME='F' TYPE='F4TEXT' XPATH='bi:r[$ROWINDEX]/@f'/>" &
        "<column NAME='S' XPATHSEPARATOR=';' XPATH1='bi:r[$ROWINDEX]/@x' XPATH2='bi:r[$ROWINDEX]/@ro' XPATH2TYPE='READONLY' XPATH3='bi:r[$ROWINDEX]/@y'/></grid>"

    ''' <summary>
    ''' Loads a fresh grid from cConfig and returns its DataTable, so each test starts with the
    ''' configured columns and no rows of its own.
    ''' </summary>
    Private Shared Function Table() As DataTable
        Dim lGrid As New BExColumnGrid
        lGrid.ConfigNode = Xml(cConfig).DocumentElement
        lGrid.ExecLoad()
        Return lGrid.DataTable
    End Function

    ''' <summary>
    ''' DBNull is shown as "null", so a missing value can be told apart from an empty string in the
    ''' joined text.
    ''' </summary>
    Private Shared Function Values(ByVal iRow As DataRow) As String
        Return String.Join("|", iRow.ItemArray.Select(Function(v) If(v Is DBNull.Value, "null", v.ToString())))
    End Function

    <Fact>
    Public Sub XmlRowsBecomeTableRows()
        Dim lData = Xml("<d xmlns:bi='" & BiNamespace & "'><bi:r b='X' f='F1' x='1' ro='skip' y='2'><bi:i value='7'/></bi:r>" &
                        "<bi:r b='' x='3'><bi:i value='seven'/></bi:r><other/></d>")
        Dim lTable = Table()
        ' A stray row is added before loading. The count of two afterwards shows that loading does
        ' not keep it alongside the two bi:r rows.
        lTable.Rows.Add()
        BExDTA2XMLDoc.XMLDoc2DataTable(lData.DocumentElement, lTable, NSMgr(lData))
        Assert.Equal(2, lTable.Rows.Count)
        ' In row 0, b='X' reads as True, and the value attribute of bi:i gives 7. For S, x and y
        ' are joined as "1;2", and ro is passed over.
        Assert.Equal("1|True|7|F1|1;2", Values(lTable.Rows(0)))
        Assert.Equal("2|False|null|null|3;NULL", Values(lTable.Rows(1)))
        ' Loading leaves the rows unchanged, so freshly read data does not count as an edit.
        Assert.Equal(DataRowState.Unchanged, lTable.Rows(1).RowState)
        ' During load, the F4TEXT column is given the node passed in and a namespace manager.
        Assert.Same(lData.DocumentElement, CType(lTable.Columns("F"), BExDataColumn).XmlNode)
        Assert.NotNull(CType(lTable.Columns("F"), BExDataColumn).NSMgr)
    End Sub

    <Fact>
    Public Sub TableRowsBecomeXmlRowsAndSurplusGoes()
        Dim lData = Xml("<d xmlns:bi='" & BiNamespace & "'><bi:r b='X' f='keep' ro='r1'/><bi:r/><bi:r/><bi:r/></d>")
        Dim lTable = Table()
        ' The values are: number (left to the table), B, I, F and S. S carries three parts for two
        ' writable paths.
        lTable.Rows.Add(Nothing, False, 4, DBNull.Value, "a;b;c")
        lTable.Rows.Add(Nothing, True, DBNull.Value, "f2", "z")
        lTable.Rows.Add(Nothing, True, 9, "gone", "")
        lTable.AcceptChanges()
        ' The row is deleted after AcceptChanges. It is therefore not written, and the two surplus
        ' bi:r elements are removed as well.
        lTable.Rows(2).Delete()
        BExDTA2XMLDoc.DataTable2XMLDoc(lTable, lData.DocumentElement, NSMgr(lData))
        Dim lRows = lData.DocumentElement.ChildNodes.Cast(Of XmlElement).ToArray()
        Assert.Equal(2, lRows.Length)
        Assert.Equal("<bi:r b="""" f=""keep"" ro=""r1"" x=""a"" y=""b"" xmlns:bi=""" & BiNamespace & """><bi:i value=""4"" /></bi:r>", lRows(0).OuterXml)
        Assert.Equal("<bi:r b=""X"" f=""f2"" x=""z"" xmlns:bi=""" & BiNamespace & """ />", lRows(1).OuterXml)
    End Sub

    <Fact>
    Public Sub SeparatedColumnBeforeAPathlessOneGivesTheRowPath()
        Dim lGrid As New BExColumnGrid
        ' The separator has two characters. Column N has no path, yet the rows are still found
        ' through S's r[$ROWINDEX].
        lGrid.ConfigNode = Xml("<grid NAME='G'><column NAME='S' XPATHSEPARATOR='; ' XPATH1='r[$ROWINDEX]/@x' XPATH2='r[$ROWINDEX]/@y'/><column NAME='N'/></grid>").DocumentElement
        lGrid.ExecLoad()
        Dim lData = Xml("<d><r x='1' y='2'/><r x='3' y='4'/></d>")
        ' No namespace manager is needed because no path uses a prefix.
        BExDTA2XMLDoc.XMLDoc2DataTable(lData.DocumentElement, lGrid.DataTable, Nothing)
        Assert.Equal("1; 2|null", Values(lGrid.DataTable.Rows(0)))
        lGrid.DataTable.Rows(0)("S") = "5; 6"
        lGrid.DataTable.Rows(1).Delete()
        BExDTA2XMLDoc.DataTable2XMLDoc(lGrid.DataTable, lData.DocumentElement, Nothing)
        ' Deleting row 1 removes its r element, and "5; 6" is split back into x and y.
        Assert.Equal("<d><r x=""5"" y=""6"" /></d>", lData.OuterXml)
    End Sub

    <Theory>
    <InlineData(GetType(Integer), "12", 12)>
    <InlineData(GetType(Integer), "NULL", Nothing)>
    <InlineData(GetType(Integer), Nothing, Nothing)>
    <InlineData(GetType(Boolean), "X", True)>
    <InlineData(GetType(Boolean), "", False)>
    <InlineData(GetType(String), "text", "text")>
    Public Sub ParseTypeConvertsOrGivesNull(ByVal iType As Type, ByVal iValue As String, ByVal iExpected As Object)
        ' For Integer, both "NULL" and Nothing give DBNull. For Boolean, "X" gives True and ""
        ' gives False.
        Assert.Equal(If(iExpected, DBNull.Value), BExDTA2XMLDoc.ParseType(iType, iValue))
    End Sub

    <Fact>
    Public Sub ParseTypeOfAnotherTypeGivesNothing()
        ' A type outside those handled gives Nothing, not DBNull.
        Assert.Null(BExDTA2XMLDoc.ParseType(GetType(Date), "2026-01-01"))
    End Sub
End Class
