Imports System.Reflection
Imports com.sap.bi.et.common.F4Service

Public Class GridTests
    ''' <summary>
    ''' NRCOL='X' adds a row-number column and MAXROW='3' limits the rows. Each path uses $ROWINDEX
    ''' for the row, and the columns cover every cell type under test: text, old text, integer,
    ''' boolean, drop-down, combo boxes, F4 help, read-only and a two-path pair.
    ''' </summary>
    Private Const cLayout As String = "<layout><grid NAME='g' NRCOL='X' MAXROW='3'>" &
        "<column NAME='name' CAPTION='Name' WIDTH='80' DEFAULT='n' XPATH='/doc/rows/row[$ROWINDEX]/@name'/>" &
        "<column NAME='old' TYPE='TEXTOLD' XPATH='/doc/rows/row[$ROWINDEX]/@old'/>" &
        "<column NAME='count' TYPE='INTEGER' DEFAULT='1' XPATH='/doc/rows/row[$ROWINDEX]/@count'/>" &
        "<column NAME='flag' TYPE='BOOLEAN' DEFAULT='X' XPATH='/doc/rows/row[$ROWINDEX]/@flag'/>" &
        "<column NAME='unit' TYPE='DROPDOWN' DEFAULT='PC' XPATH='/doc/rows/row[$ROWINDEX]/@unit'><valuehelpentry VALUEKEY='PC' CAPTION='Piece'/><valuehelpentry VALUEKEY='KG' CAPTION='Kilogram'/></column>" &
        "<column NAME='combo' TYPE='COMBOBOX' XPATH='/doc/rows/row[$ROWINDEX]/@combo'><valuehelpentry VALUEKEY='a'/></column>" &
        "<column NAME='kv' TYPE='COMBOBOXKEYVALUE' XPATH='/doc/rows/row[$ROWINDEX]/@kv'><valuehelpentry VALUEKEY='k' CAPTION='Key'/></column>" &
        "<column NAME='f4' TYPE='F4TEXT' F4='F4:GRIDTEST' XPATH='/doc/rows/row[$ROWINDEX]/@f4'/>" &
        "<column NAME='ro' READONLY='true' XPATH='/doc/rows/row[$ROWINDEX]/@ro'/>" &
        "<column NAME='pair' XPATHSEPARATOR=';' XPATH1='/doc/rows/row[$ROWINDEX]/a' XPATH2='/doc/rows/row[$ROWINDEX]/b'/>" &
        "</grid></layout>"
    ''' <summary>
    ''' Only the first row fills most columns. It has an empty flag, and its a and b children keep
    ''' their data in "value" attributes.
    ''' </summary>
    Private Const cData As String = "<doc><rows><row name='first' count='5' flag='' unit='KG'><a value='1'/><b value='2'/></row>" &
        "<row name='second' unit='PC'/><row name='third'/></rows></doc>"

    ''' <summary>
    ''' Column styles are looked up by mapping name in the grid's first table style.
    ''' </summary>
    Private Shared Function Column(ByVal iGrid As DataGrid, ByVal iName As String) As DataGridColumnStyle
        Return iGrid.TableStyles(0).GridColumnStyles(iName)
    End Function

    <Fact>
    Public Sub GridLoadsNumbersLimitsAndWritesBackItsRows()
        Dim lPanel As New Panel(cLayout, cData)
        Dim lTable As DataTable = CType(lPanel.Find("g"), BExColumnGrid).DataTable
        Assert.Equal(3, lTable.Rows.Count)
        ' Row 0 loads as: number 1, name first, old null, count 5 as an integer, the empty flag as
        ' False, unit KG, four nulls for combo, kv, f4 and ro, and the pair read from a and b and
        ' joined as "1;2".
        Assert.Equal(New Object() {1, "first", DBNull.Value, 5, False, "KG", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, "1;2"}, lTable.Rows(0).ItemArray)
        Assert.Equal(3, lTable.Rows(2)(BExColumnGrid.cNumberColName))

        lTable.Rows(0).Delete()
        ' Deleting row 0 renumbers the live rows to 1 and 2. The deleted row keeps its index, so
        ' Rows(1) and Rows(2) still address the second and third rows.
        Assert.Equal(1, lTable.Rows(1)(BExColumnGrid.cNumberColName))
        Assert.Equal(2, lTable.Rows(2)(BExColumnGrid.cNumberColName))
        lTable.Rows.Add(lTable.NewRow())
        ' The new row becomes number 3 and takes the column defaults: name n, count 1, flag X as
        ' True and unit PC.
        Assert.Equal(New Object() {3, "n", DBNull.Value, 1, True, "PC"}, lTable.Rows(3).ItemArray.Take(6).ToArray)
        lTable.Rows.Add(lTable.NewRow())
        ' With MAXROW='3' and three live rows, the second added row is not kept. The count stays
        ' four, the deleted row included.
        Assert.Equal(4, lTable.Rows.Count)
        lTable.Rows(1).Delete()
        ' The pair "x;y" is split at ';' into the a and b paths of the row that becomes the first
        ' written.
        lTable.Rows(2)("pair") = "x;y"

        Assert.True(lPanel.Control.ValidateInput())
        ' Cells whose node is missing load their column's default; a null cell writes nothing.
        Assert.Equal("<doc><rows><row name=""third"" count=""1"" flag=""X"" unit=""PC""><a value=""x"" /><b value=""y"" /></row>" &
                     "<row name=""n"" unit=""PC"" count=""1"" flag=""X""><a value=""NULL"" /><b value=""NULL"" /></row></rows></doc>", lPanel.Data.OuterXml)

        ' Rows may come from numbered paths alone, joined by a separator of more than one character.
        Dim lNumbered As New Panel("<layout><grid NAME='g'><column NAME='pair' XPATHSEPARATOR=', ' XPATH1='/doc/rows/row[$ROWINDEX]/a' " &
                                   "XPATH2='/doc/rows/row[$ROWINDEX]/b'/><column NAME='note'/></grid></layout>", cData)
        lTable = CType(lNumbered.Find("g"), BExColumnGrid).DataTable
        ' The numbered paths are joined with the two-character separator ", ", and the text
        ' written back is split at the same separator.
        Assert.Equal("1, 2", lTable.Rows(0)("pair"))
        lTable.Rows(0)("pair") = "x, y"
        lTable.Rows(2).Delete()
        Assert.True(lNumbered.Control.ValidateInput())
        ' Only two rows remain live, so the third row node is dropped. The second row, which had
        ' no a or b, gets both nodes created holding NULL.
        Assert.Equal("<doc><rows><row name=""first"" count=""5"" flag="""" unit=""KG""><a value=""x"" /><b value=""y"" /></row>" &
                     "<row name=""second"" unit=""PC""><a value=""NULL"" /><b value=""NULL"" /></row></rows></doc>", lNumbered.Data.OuterXml)
    End Sub

    Private Shared Sub Press(ByVal iControl As Control, ByVal iKey As Keys)
        ' OnKeyDown is protected, so it is invoked by reflection to simulate a key press on the
        ' control.
        iControl.GetType.GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(iControl, New Object() {New KeyEventArgs(iKey)})
    End Sub

    <Fact>
    Public Sub SpaceDropsTheListDownAndF4FillsTheCell()
        ' The grid's F4 column asks this service, which appends "+help" to the value it receives.
        ' The service is unregistered after the test.
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:GRIDTEST", New IF_F4StandardInterfaces.F4DialogReturnValueService(Function(iValue, iOwner) iValue & "+help"))
        Dim lPanel As New Panel(cLayout, cData)
        Using lForm As New Form
            lForm.Controls.Add(lPanel.Control)
            lForm.Show()
            Dim lGrid As DataGrid = lPanel.Find("g").Controls(0)
            Dim lTable As DataTable = CType(lPanel.Find("g"), BExColumnGrid).DataTable

            ' DataGridCell takes the row, then the column. The number column sits at 0, so column
            ' 5 is unit and column 8 is f4.
            lGrid.CurrentCell = New DataGridCell(1, 5)
            Press(lGrid, Keys.Space)
            ' Space on a drop-down cell opens that column's list.
            Assert.True(CType(Column(lGrid, "unit"), BExDataGridStyleDropDown).ComboBox.DroppedDown)

            lGrid.CurrentCell = New DataGridCell(1, 8)
            Press(CType(Column(lGrid, "f4"), BExDataGridStyleF4Help).TextBox, Keys.F4)
            ' Row 1's f4 cell was null, and the answer "+help" shows that it reached the service
            ' as empty text.
            Assert.Equal("+help", lTable.Rows(1)("f4"))
        End Using
        F4DefaultServiceProvider.DefInstance.RegisterF4Service("F4:GRIDTEST", Nothing)
    End Sub

    <Fact>
    Public Sub ImageColumnDrawsTheImageOfTheCellsIndex()
        Dim lImages As New ImageList
        Dim lRed As New Bitmap(8, 8)
        Graphics.FromImage(lRed).Clear(Color.Red)
        lImages.Images.Add(lRed)
        Dim lTable As New DataTable("t")
        lTable.Columns.Add("img", GetType(Integer))
        ' The integer in the cell is the index into the ImageList, so 0 picks the red image.
        lTable.Rows.Add(0)
        Dim lStyle As New BExDataGridStyleImage
        lStyle.MappingName = "img"
        lStyle.ImageList = lImages
        Dim lTableStyle As New DataGridTableStyle
        lTableStyle.MappingName = "t"
        lTableStyle.GridColumnStyles.Add(lStyle)
        Using lForm As New Form
            Dim lGrid As New DataGrid
            lGrid.TableStyles.Add(lTableStyle)
            lForm.Controls.Add(lGrid)
            lGrid.DataSource = lTable
            lForm.Show()
            Dim lCanvas As New Bitmap(20, 20)
            ' DataGridColumnStyle has several Paint overloads, so the one taking Graphics,
            ' Rectangle, CurrencyManager and row number is selected by its exact signature. The
            ' grid's BindingContext supplies the CurrencyManager for row 0.
            GetType(BExDataGridStyleImage).GetMethod("Paint", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(Graphics), GetType(Rectangle), GetType(CurrencyManager), GetType(Integer)}, Nothing).Invoke(lStyle,
                New Object() {Graphics.FromImage(lCanvas), New Rectangle(0, 0, 20, 20), lGrid.BindingContext(lTable), 0})
            ' The 8x8 image is expected in the top-left corner of the bounds, so (4,4) is red,
            ' while (18,18) lies outside it and shows the GhostWhite background.
            Assert.Equal(Color.Red.ToArgb, lCanvas.GetPixel(4, 4).ToArgb)
            Assert.Equal(Color.GhostWhite.ToArgb, lCanvas.GetPixel(18, 18).ToArgb)
        End Using
    End Sub
End Class
