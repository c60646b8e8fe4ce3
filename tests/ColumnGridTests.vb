''' <summary>
''' The column grid from its column config, its row numbers and cap, and the column styles that the
''' grid and its callers use.
''' </summary>
Public Class ColumnGridTests

    ''' <summary>
    ''' ExecLoad after setting ConfigNode builds the table and the column styles from the config.
    ''' Styles reads the first table style of the inner data grid.
    ''' </summary>
    Private Shared Function Grid(ByVal iConfig As String) As BExBCXPathBoundColumnGrid
        Dim lGrid As New BExBCXPathBoundColumnGrid
        lGrid.ConfigNode = Xml(iConfig).DocumentElement
        lGrid.ExecLoad()
        Return lGrid
    End Function

    Private Shared Function Styles(ByVal iGrid As Control) As GridColumnStylesCollection
        Return DataGridOf(iGrid).TableStyles(0).GridColumnStyles
    End Function

    <Fact>
    Public Sub ColumnConfigBuildsColumnsAndStyles()
        ' NRCOL='X' puts a read-only number column __NR__, headed #, in front of the configured
        ' columns, which follow in config order.
        Dim lGrid = Grid("<grid NAME='G' NRCOL='X'>" &
            "<column NAME='D' TYPE='dropdown' DEFAULT='k2'><valuehelpentry VALUEKEY='k1' CAPTION='One'/><valuehelpentry VALUEKEY='k2' CAPTION='Two'/></column>" &
            "<column NAME='C' TYPE='COMBOBOX'><valuehelpentry VALUEKEY='a'/></column><column NAME='CK' TYPE='COMBOBOXKEYVALUE'/>" &
            "<column NAME='B' TYPE='BOOLEAN' DEFAULT='X'/><column NAME='I' TYPE='INTEGER' DEFAULT='5' MAXLENGTH='3' RESTRICTIONMODE='Integer'/>" &
            "<column NAME='BadI' TYPE='INTEGER' DEFAULT='five' RESTRICTIONMODE='NoSuchMode'/>" &
            "<column NAME='O' TYPE='TEXTOLD' DEFAULT='old' READONLY='true'/><column NAME='F' TYPE='F4TEXT' MAXLENGTH='4' RESTRICTIONMODE='UPPERCASE_IQ_REF_DB'/>" &
            "<column NAME='T' CAPTION='Text' WIDTH='77' MAXLENGTH='0' RESTRICTIONMODE='PDLNoApostroph'/></grid>")
        Dim lStyles = Styles(lGrid)
        Dim lColumns = lGrid.DataTable.Columns
        Assert.Equal(New String() {"__NR__", "D", "C", "CK", "B", "I", "BadI", "O", "F", "T"}, lColumns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("#", lStyles(0).HeaderText)
        Assert.True(lStyles(0).ReadOnly)
        ' TYPE is matched without regard to case ('dropdown' here, 'DROPDOWN' below). The
        ' drop-down style lists one item per valuehelpentry, and DEFAULT becomes the column
        ' default.
        Assert.IsType(Of BExDataGridStyleDropDown)(lStyles("D"))
        Assert.Equal("k2", lColumns("D").DefaultValue)
        Assert.Equal(2, CType(lStyles("D"), BExDataGridStyleDropDown).ComboBox.Items.Count)
        Assert.IsType(Of BExDataGridStyleComboBox)(lStyles("C"))
        ' COMBOBOX and COMBOBOXKEYVALUE both give the combo box style, even when there are no
        ' entries.
        Assert.IsType(Of BExDataGridStyleComboBox)(lStyles("CK"))
        Assert.IsType(Of DataGridBoolColumn)(lStyles("B"))
        ' For a BOOLEAN column, DEFAULT='X' becomes the Boolean True.
        Assert.Equal(True, lColumns("B").DefaultValue)
        Assert.IsType(Of BExDataGridStyleBCIntBox)(lStyles("I"))
        ' INTEGER types the column as Integer and parses DEFAULT (5). MAXLENGTH and
        ' RESTRICTIONMODE pass to the text box style.
        Assert.Equal(GetType(Integer), lColumns("I").DataType)
        Assert.Equal(5, lColumns("I").DefaultValue)
        Assert.Equal(3, CType(lStyles("I"), BExDataGridStyleBCTextBox).MaxLength)
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.Integer, CType(lStyles("I"), BExDataGridStyleBCTextBox).RestrictionMode)
        ' An unparsable DEFAULT ('five') leaves DBNull. An unknown restriction mode falls back to
        ' Numeric for this integer column.
        Assert.Equal(DBNull.Value, lColumns("BadI").DefaultValue)
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.Numeric, CType(lStyles("BadI"), BExDataGridStyleBCTextBox).RestrictionMode)
        ' TEXTOLD gets PDLNoApostroph without it being configured, and READONLY='true' makes its
        ' style read-only.
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.PDLNoApostroph, CType(lStyles("O"), BExDataGridStyleBCTextBox).RestrictionMode)
        Assert.True(lStyles("O").ReadOnly)
        ' F4TEXT uses a BExDataColumn and the F4 help style, which takes both MAXLENGTH and the
        ' restriction mode.
        Assert.IsType(Of BExDataColumn)(lColumns("F"))
        Assert.Equal(4, CType(lStyles("F"), BExDataGridStyleF4Help).MaxLength)
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.UPPERCASE_IQ_REF_DB, CType(lStyles("F"), BExDataGridStyleF4Help).RestrictionMode)
        ' A column without TYPE gets the plain text box style. CAPTION becomes its header and
        ' WIDTH its width, here 77.
        Assert.IsType(Of BExDataGridStyleBCTextBox)(lStyles("T"))
        Assert.Equal("Text", lStyles("T").HeaderText)
        Assert.Equal(77, lStyles("T").Width)
        Assert.Equal(IBExBCRestriction.BExBCRestrictionMode.PDLNoApostroph, CType(lStyles("T"), BExDataGridStyleBCTextBox).RestrictionMode)
    End Sub

    <Fact>
    Public Sub NumbersFollowAddsAndDeletes()
        Dim lGrid = Grid("<grid NAME='G' NRCOL='X'><column NAME='A'/></grid>")
        Dim lTable = lGrid.DataTable
        For Each lValue In {"a", "b", "c"}
            ' Nothing in the first cell lets the grid fill in the number.
            lTable.Rows.Add(Nothing, lValue)
        Next
        ' Numbers count from 1, so three adds give 1, 2, 3.
        Assert.Equal(New Object() {1, 2, 3}, lTable.Rows.Cast(Of DataRow).Select(Function(r) r("__NR__")).ToArray())
        lTable.Rows(1).Delete()
        lTable.AcceptChanges()
        ' After the middle row is deleted and the changes are accepted, the rest are renumbered 1,
        ' 2. A fresh row is already numbered 3, one past the count.
        Assert.Equal(New Object() {1, 2}, lTable.Rows.Cast(Of DataRow).Select(Function(r) r("__NR__")).ToArray())
        Assert.Equal(3, lTable.NewRow()("__NR__"))
    End Sub

    <Fact>
    Public Sub RowPastMaxRowIsTakenBack()
        ' MAXROW='3' caps both loading and adding. Only three of the four r elements are read, and
        ' a fourth row added in the table is taken back.
        Dim lGrid = Grid("<grid NAME='G' MAXROW='3' NRCOL='X'><column NAME='A' XPATH='r[$ROWINDEX]/@a'/></grid>")
        Dim lData = Xml("<d><r a='1'/><r a='2'/><r a='3'/><r a='4'/></d>")
        CType(lGrid, IBExBCXPathBoundControl).XPathSetXPathRetrieving("", lData.DocumentElement, Nothing)
        Assert.Equal(3, lGrid.DataTable.Rows.Count)
        lGrid.DataTable.Rows.Add(Nothing, "5")
        Assert.Equal(New Object() {1, 2, 3}, lGrid.DataTable.Rows.Cast(Of DataRow).Select(Function(r) r("__NR__")).ToArray())
        CType(lGrid, IBExBCXPathBoundControl).XPathCommitValue()
        ' The commit leaves three r elements, so the fourth, which was never loaded, is removed
        ' from the data.
        Assert.Equal("<d><r a=""1"" /><r a=""2"" /><r a=""3"" /></d>", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub CellsAreTypedUnderTheColumnsRule()
        Dim lData = Xml("<d><r i='1' o='x'/></d>")
        ' Typing goes through each column's rule. The integer cell drops the letter, so '2a3'
        ' becomes 23, and the TEXTOLD cell drops the apostrophe.
        Dim lGrid = ShownGrid("<grid NAME='G'><column NAME='I' TYPE='INTEGER' XPATH='r[$ROWINDEX]/@i'/><column NAME='O' TYPE='TEXTOLD' XPATH='r[$ROWINDEX]/@o'/></grid>", lData)
        Dim lDataGrid = DataGridOf(lGrid)
        lDataGrid.CurrentCell = New DataGridCell(0, 1)
        TypeInto(CType(Styles(lGrid)("O"), DataGridTextBoxColumn).TextBox, "it's")
        lDataGrid.CurrentCell = New DataGridCell(0, 0)
        TypeInto(CType(Styles(lGrid)("I"), DataGridTextBoxColumn).TextBox, "2a3")
        ' Moving the current cell ends the integer edit, so it reaches the table before the
        ' commit.
        lDataGrid.CurrentCell = New DataGridCell(0, 1)
        CType(lGrid, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("<d><r i=""23"" o=""its"" /></d>", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub DropDownColumnPicksKeyForRowAndDefault()
        Dim lData = Xml("<d><r d='k1' c='a'/><r c='a'/></d>")
        Dim lGrid = ShownGrid("<grid NAME='G'><column NAME='D' TYPE='DROPDOWN' XPATH='r[$ROWINDEX]/@d'><valuehelpentry VALUEKEY='k1' CAPTION='One'/><valuehelpentry VALUEKEY='k2' CAPTION='Two'/></column>" &
                              "<column NAME='C' TYPE='COMBOBOX' XPATH='r[$ROWINDEX]/@c'><valuehelpentry VALUEKEY='a'/><valuehelpentry VALUEKEY='b'/></column></grid>", lData)
        Dim lDataGrid = DataGridOf(lGrid)
        lDataGrid.CurrentCell = New DataGridCell(0, 0)
        ' Entering a drop-down cell shows its combo box with the caption of the row's key (k1
        ' shows One).
        Dim lDropDown = CType(Styles(lGrid)("D"), BExDataGridStyleDropDown).ComboBox
        Assert.True(lDropDown.Visible)
        Assert.Equal("One", lDropDown.Text)
        ' Picking index 1 stores k2 for the row and is also expected to make k2 the column
        ' default.
        lDropDown.SelectedIndex = 1
        lDataGrid.CurrentCell = New DataGridCell(0, 1)
        Assert.Equal("k2", lGrid.DataTable.Columns("D").DefaultValue)
        ' The combo box column stores the entry itself, so index 1 writes b.
        CType(Styles(lGrid)("C"), BExDataGridStyleComboBox).ComboBox.SelectedIndex = 1
        lDataGrid.CurrentCell = New DataGridCell(0, 0)
        ' Opening an empty cell after a commit leaves it empty.
        lDataGrid.CurrentCell = New DataGridCell(1, 0)
        lDataGrid.CurrentCell = New DataGridCell(1, 1)
        CType(lGrid, IBExBCXPathBoundControl).XPathCommitValue()
        Assert.Equal("<d><r d=""k2"" c=""b"" /><r c=""a"" /></d>", lData.OuterXml)
    End Sub

    <Fact>
    Public Sub ActivateableComboBoxStyleEditsTheRow()
        Dim lTable As New DataTable("T")
        lTable.Columns.Add("A")
        lTable.Rows.Add("x")
        Dim lStyle As New BExDataGridStyleComboBoxActivateable With {.MappingName = "A"}
        lStyle.ComboBox.Items.AddRange(New Object() {"x", "y"})
        Dim lDataGrid = ShownDataGrid(lTable, lStyle)
        lDataGrid.CurrentCell = New DataGridCell(0, 0)
        Assert.Equal("x", lStyle.ComboBox.Text)
        lStyle.ComboBox.SelectedIndex = 1
        Assert.Equal("y", lTable.Rows(0)("A"))
    End Sub

    ''' <summary>
    ''' Paint draws the image at the row's integer index: 1 gives the second image (blue), 0 the
    ''' first (red), and 7, outside the list, gives GhostWhite. The pixel at 8,8 falls inside the 16
    ''' by 16 image.
    ''' </summary>
    <Fact>
    Public Sub ImageColumnDrawsTheRowsImage()
        Dim lImages As New ImageList With {.ImageSize = New Size(16, 16)}
        For Each lColor In {Color.Red, Color.Blue}
            Dim lBitmap As New Bitmap(16, 16)
            Graphics.FromImage(lBitmap).Clear(lColor)
            lImages.Images.Add(lBitmap)
        Next
        Dim lTable As New DataTable("T")
        lTable.Columns.Add("I", GetType(Integer))
        lTable.Rows.Add(1)
        lTable.Rows.Add(0)
        lTable.Rows.Add(7)
        lTable.Rows.Add(DBNull.Value)
        Dim lStyle As New BExDataGridStyleImage With {.MappingName = "I", .ImageList = lImages}
        Dim lDataGrid = ShownDataGrid(lTable, lStyle)
        Dim lSource = CType(lDataGrid.BindingContext(lTable), CurrencyManager)
        ' Paint is not public, so it is called by reflection, with the grid's currency manager for
        ' the table as its source.
        Dim lPaint = GetType(BExDataGridStyleImage).GetMethod("Paint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing,
                                                                New Type() {GetType(Graphics), GetType(Rectangle), GetType(CurrencyManager), GetType(Integer)}, Nothing)
        Dim lCell As New Bitmap(20, 20)
        For Each lDrawn In {New With {.Row = 0, .Expected = Color.Blue}, New With {.Row = 1, .Expected = Color.Red}, New With {.Row = 2, .Expected = Color.GhostWhite}}
            lPaint.Invoke(lStyle, New Object() {Graphics.FromImage(lCell), New Rectangle(0, 0, 20, 20), lSource, lDrawn.Row})
            Assert.Equal(lDrawn.Expected.ToArgb(), lCell.GetPixel(8, 8).ToArgb())
        Next
        ' An empty cell can be entered.
        lDataGrid.CurrentCell = New DataGridCell(3, 0)
    End Sub
End Class
