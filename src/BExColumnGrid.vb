' Builds a data-bound grid from an XML configuration element. InitializeGrid reads the table-level
' attributes, creates a DataTable and one table style, and calls MakeColumnStyle for each child
' element, so every column gets a matching DataColumn and column style. ConfigNode, and Args for
' the XPath evaluation, must be set before the Load event or ExecLoad, because InitializeGrid does
' nothing without a config node. When NRCOL is present, the RowChanged and RowDeleted handlers
' keep a read-only number column in step with row order, and MAXROW caps how many undeleted rows
' the table keeps. The nested DTG grid filters some keyboard messages, and IFocusCell lets a
' column style take focus when Space is pressed.
Imports System.Xml
Imports com.sap.bi.et.common.BExControls

Public Class BExColumnGrid
    ''' <summary>
    ''' Column name used for both the DataColumn and the style mapping of the row-number column;
    ''' Renumber and the row handlers index rows by it.
    ''' </summary>
    Public Const cNumberColName As String = "__NR__"

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        DataGrid1.CaptionVisible = False
    End Sub

    ''' <summary>
    ''' Table configuration whose attributes and child elements InitializeGrid reads; without it no
    ''' grid is built.
    ''' </summary>
    Dim mConfigNode As XmlElement
    Public WriteOnly Property ConfigNode() As XmlElement
        Set(ByVal Value As XmlElement)
            mConfigNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed to EvalXPATH for every XPATH attribute of every column, so it must hold its values
    ''' before the grid is initialized.
    ''' </summary>
    Dim mArgs As Hashtable
    Public WriteOnly Property Args() As Hashtable
        Set(ByVal Value As Hashtable)
            mArgs = Value

        End Set
    End Property
    ''' <summary>
    ''' The only table style in DataGrid1; DataGrid1_KeyDown reaches it as TableStyles(0).
    ''' </summary>
    Dim mDTS As DataGridTableStyle
    ''' <summary>
    ''' Declared WithEvents, so each new table assigned in InitializeGrid takes over the row event
    ''' handlers below.
    ''' </summary>
    Private WithEvents mDta As DataTable
    Public ReadOnly Property DataTable() As DataTable
        Get
            Return mDta
        End Get
    End Property
    ''' <summary>
    ''' Set from the NRCOL attribute; every numbering step is skipped while it is False.
    ''' </summary>
    Dim mNumbercol As Boolean = False
    Dim mdcoNumberCol As DataColumn
    ''' <summary>
    ''' Taken from MAXROW; 0 means there is no cap on the number of rows.
    ''' </summary>
    Dim mMaxRows As Integer = 0
    ''' <summary>
    ''' Compared with mMaxRows in CheckFixRowSize; the grid is locked only when both are equal and
    ''' the cap has been reached.
    ''' </summary>
    Dim mMinRows As Integer = 0

    ''' <summary>
    ''' Builds the grid again even if Load already did, replacing the previous table and style.
    ''' </summary>
    Public Sub ExecLoad()
        InitializeGrid()
    End Sub
    Dim mGridInitialized As Boolean = False
    Private Sub BExColumnGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Skips the build when ExecLoad has already run it before the control was loaded.
        If mGridInitialized Then Exit Sub
        InitializeGrid()
    End Sub


    Private Sub InitializeGrid()
        If (mConfigNode Is Nothing) Then
            Exit Sub
        End If
        mDTS = New DataGridTableStyle(False)

        Dim inode As XmlElement
        Dim lTableName As String = mConfigNode.GetAttribute("NAME")


        ' Named from NAME, as the style mapping is at the end; a fresh table on each build drops
        ' all earlier rows.
        mDta = New DataTable(mConfigNode.GetAttribute("NAME"))
        ' BeginInit and EndInit bracket the rebuild so the grid applies the style and its columns
        ' together; columns are added to mDta after it is bound.
        DataGrid1.BeginInit()
        DataGrid1.DataSource = mDta
        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(mDTS)


        mMaxRows = 0
        If mConfigNode.HasAttribute("MAXROW") Then
            mMaxRows = System.Int32.Parse(mConfigNode.GetAttribute("MAXROW"))
        End If

        mNumbercol = False
        ' Only the presence of NRCOL counts, not its value. Sorting is turned off so the numbers
        ' keep matching row order, and the number column is made before the configured ones so it
        ' comes first.
        If mConfigNode.HasAttribute("NRCOL") Then
            mNumbercol = True
            mDTS.AllowSorting = False
            MakeNumberColumn(mDTS.GridColumnStyles)
        End If

        Dim tChildNode As XmlNode
        ' Non-element children such as comments or text are skipped; each element becomes one
        ' column, in document order.
        For Each tChildNode In mConfigNode.ChildNodes
            If TypeOf tChildNode Is XmlElement Then
                inode = CType(tChildNode, XmlElement)
                MakeColumnStyle(inode, mDTS.GridColumnStyles, mArgs)
            End If
        Next
        ' Matches the style to the DataTable, which carries the same NAME, so the grid uses this
        ' style for it.
        mDTS.MappingName = lTableName
        DataGrid1.EndInit()
        mGridInitialized = True
    End Sub
    ''' <summary>
    ''' Each TYPE picks a column style and a DataColumn data type. DEFAULT, RESTRICTIONMODE and
    ''' MAXLENGTH are read per type, and a value that fails to parse is traced and ignored, leaving
    ''' the style's own setting.
    ''' </summary>
    Private Sub MakeColumnStyle(ByVal el As XmlElement, ByVal iDTSStyleColl As GridColumnStylesCollection, ByVal iArgs As Hashtable)
        Dim cDGS As DataGridColumnStyle
        Dim cDCO As DataColumn
        Dim cColName As String = el.GetAttribute("NAME")
        Select Case el.GetAttribute("TYPE")
            Case "DROPDOWN"
                cDGS = New BExDataGridStyleDropDown()
                cDCO = New DataColumn(cColName, GetType(String))
                BExConfigurableControl.FillDropDownValues(CType(cDGS, BExDataGridStyleDropDown).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            Case "COMBOBOX"
                cDGS = New BExDataGridStyleComboBox()
                cDCO = New DataColumn(cColName, GetType(String))
                BExConfigurableControl.FillDropDownValues(CType(cDGS, BExDataGridStyleComboBox).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            ' Builds the same style and column as COMBOBOX; like DROPDOWN, both get their list
            ' items from FillDropDownValues.
            Case "COMBOBOXKEYVALUE"
                cDGS = New BExDataGridStyleComboBox()
                cDCO = New DataColumn(cColName, GetType(String))
                BExConfigurableControl.FillDropDownValues(CType(cDGS, BExDataGridStyleComboBox).ComboBox, el)
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            Case "BOOLEAN"
                cDGS = New DataGridBoolColumn()
                ' A fixed 20 pixels for the check box column, which a WIDTH attribute can still
                ' replace further down.
                cDGS.Width = 20
                cDCO = New DataColumn(cColName, GetType(Boolean))
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = BExTypeConversions.StringToBool(el.GetAttribute("DEFAULT"))
                End If

            Case "INTEGER"
                cDGS = New BExDataGridStyleBCIntBox()
                cDCO = New DataColumn(cColName, GetType(Integer))
                ' Numeric is the starting restriction for INTEGER; a valid RESTRICTIONMODE
                ' replaces it, and an unknown one leaves it in place.
                CType(cDGS, BExDataGridStyleBCTextBox).RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.Numeric
                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        CType(cDGS, BExDataGridStyleBCTextBox).RestrictionMode = [Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE"))
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Dim ipMaxLength As Integer
                    Try
                        ipMaxLength = Integer.Parse(el.GetAttribute("MAXLENGTH"))
                        ' A MAXLENGTH of 0 or less leaves the style's own limit.
                        If ipMaxLength > 0 Then
                            CType(cDGS, BExDataGridStyleBCTextBox).MaxLength = ipMaxLength
                        End If
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex)
                    End Try
                End If
                Try
                    If el.HasAttribute("DEFAULT") Then
                        ' The default is stored as an Integer to match the column type; a
                        ' non-numeric DEFAULT leaves the column with no default.
                        cDCO.DefaultValue = System.Int32.Parse(el.GetAttribute("DEFAULT"))
                    End If
                Catch ex As Exception
                    BExTrace.WriteExceptionADMIN("$ Bad input for default : " & el.OuterXml, ex)
                End Try
            Case "TEXTOLD"
                cDGS = New BExDataGridStyleBCTextBox()
                cDCO = New DataColumn(cColName, GetType(String))
                CType(cDGS, BExDataGridStyleBCTextBox).RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.Text
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            Case "F4TEXT"
                cDGS = New BExDataGridStyleF4Help()
                'add F4-dialog call
                ' CType lets Nothing through but throws if the returned service has another type.
                CType(cDGS, BExDataGridStyleF4Help).F4DialogRequest = CType(F4Service.F4DefaultServiceProvider.DefInstance.ObtainF4Service(el, GetType(F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)), F4Service.IF_F4StandardInterfaces.F4DialogReturnValueService)
                ' A BExDataColumn rather than a plain DataColumn, and the style keeps a reference
                ' to it through its Column property.
                cDCO = New BExDataColumn(cColName, GetType(String))
                CType(cDGS, BExDataGridStyleF4Help).Column = cDCO

                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        CType(cDGS, BExDataGridStyleF4Help).RestrictionMode = [Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE"))
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Dim ipMaxLength As Integer
                    Try
                        ipMaxLength = Integer.Parse(el.GetAttribute("MAXLENGTH"))
                        If ipMaxLength > 0 Then
                            CType(cDGS, BExDataGridStyleF4Help).MaxLength = ipMaxLength
                        End If
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex)
                    End Try
                End If

                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
            ' Any other or missing TYPE gives a text column with the same RESTRICTIONMODE and
            ' MAXLENGTH handling as F4TEXT, but with no starting restriction set here.
            Case Else
                BExTrace.WriteLineADMIN("Unknown/Unspecified Type in BExColumnGrid, defaulting to Text ", el.GetAttribute("TYPE"))
                cDGS = New BExDataGridStyleBCTextBox()
                cDCO = New DataColumn(cColName, GetType(String))
                If el.HasAttribute("RESTRICTIONMODE") Then
                    Try
                        CType(cDGS, BExDataGridStyleBCTextBox).RestrictionMode = [Enum].Parse(GetType(IBExBCRestriction.BExBCRestrictionMode), el.GetAttribute("RESTRICTIONMODE"))
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Unknown Restrictiomode : " & el.OuterXml, ex)
                    End Try
                End If
                If el.HasAttribute("MAXLENGTH") Then
                    Dim ipMaxLength As Integer
                    Try
                        ipMaxLength = Integer.Parse(el.GetAttribute("MAXLENGTH"))
                        If ipMaxLength > 0 Then
                            CType(cDGS, BExDataGridStyleBCTextBox).MaxLength = ipMaxLength
                        End If
                    Catch ex As Exception
                        BExTrace.WriteExceptionADMIN("$ Failed to parse MaxLength " & el.OuterXml, ex)
                    End Try
                End If
                If el.HasAttribute("DEFAULT") Then
                    cDCO.DefaultValue = el.GetAttribute("DEFAULT")
                End If
        End Select
        ' Mapping name, data column and style all share the column name so the grid can bind them;
        ' the column goes into mDta before the style is added.
        cDGS.MappingName = cColName
        mDta.Columns.Add(cDCO)
        iDTSStyleColl.Add(cDGS)
        ' Runs after DEFAULT has been applied, so a stored value found by SetRegEdit replaces the
        ' configured default.
        SetRegEdit(cDGS, cDCO, el)
        ' WIDTH and READONLY override anything set above; a value that does not parse is traced
        ' and the earlier setting stays.
        If el.GetAttribute("WIDTH") <> String.Empty Then
            Try
                cDGS.Width = System.Int32.Parse(el.GetAttribute("WIDTH"))
            Catch ex As Exception
                BExTrace.WriteException("$ ", ex)
            End Try
        End If
        If el.GetAttribute("READONLY") <> String.Empty Then
            Try
                cDGS.ReadOnly = System.Boolean.Parse(el.GetAttribute("READONLY"))
            Catch ex As Exception
                BExTrace.WriteException("$ ", ex)
            End Try
        End If
        ' Add Xpath for later use in Value-Routines. Has to be evaluated to cope with globals.
        cDCO.ExtendedProperties.Add("XPATHSEPARATOR", BExXMLServices.BExXMLShared.EvalXPATH(el.GetAttribute("XPATHSEPARATOR"), iArgs))
        cDCO.ExtendedProperties.Add("XPATH", BExXMLServices.BExXMLShared.EvalXPATH(el.GetAttribute("XPATH"), iArgs))
        ' Numbered XPATH1, XPATH2 and so on are read in order up to 100 and the loop stops at the
        ' first one missing; for example, with XPATH1, XPATH2 and XPATH4 set, only the first two
        ' are stored. Each may carry an XPATHnTYPE, stored only when it is not empty.
        Dim ci As Integer
        For ci = 1 To 100
            Dim fldXPATHnStr As String = el.GetAttribute("XPATH" & ci.ToString)
            If fldXPATHnStr = String.Empty Then Exit For
            cDCO.ExtendedProperties.Add("XPATH" & ci.ToString, BExXMLServices.BExXMLShared.EvalXPATH(fldXPATHnStr, iArgs))
            Dim fldXPATHntype As String = el.GetAttribute("XPATH" & ci.ToString & "TYPE")
            If fldXPATHntype <> String.Empty Then
                cDCO.ExtendedProperties.Add("XPATH" & ci.ToString & "TYPE", fldXPATHntype)
            End If

        Next
        Try
            ' A missing CAPTION falls back to the column name.
            If el.HasAttribute("CAPTION") Then cDGS.HeaderText = el.GetAttribute("CAPTION") Else cDGS.HeaderText = cColName
        Catch ex As Exception
            cDGS.HeaderText = cColName
        End Try
    End Sub

    ''' <summary>
    ''' Builds the read-only "#" column and keeps its DataColumn in mdcoNumberCol so the row
    ''' handlers can move its DefaultValue on as rows change; the default starts at 1 for the first
    ''' row.
    ''' </summary>
    Private Sub MakeNumberColumn(ByVal iDTSStyleColl As GridColumnStylesCollection)
        Dim cDCO As DataColumn
        Dim cDGS As DataGridColumnStyle
        cDGS = New DataGridTextBoxColumn()
        cDGS.ReadOnly = True
        cDGS.HeaderText = "#"
        cDCO = New DataColumn(cNumberColName, GetType(Integer))
        cDCO.DefaultValue = 1
        cDGS.MappingName = cNumberColName
        mDta.Columns.Add(cDCO)
        mdcoNumberCol = cDCO
        iDTSStyleColl.Add(cDGS)
        cDGS.Width = 30
    End Sub
    ''' <summary>
    ''' Acts only when SETGETID is present. A style implementing IBExBCRegSetGet loads its stored
    ''' value itself. In both branches, a stored value, when one exists, is parsed to the column's
    ''' data type and becomes the column default.
    ''' </summary>
    Private Sub SetRegEdit(ByVal cStyle As DataGridColumnStyle, ByVal cDCO As DataColumn, ByVal iEl As XmlElement)
        If iEl.HasAttribute("SETGETID") Then
            If (TypeOf cStyle Is BExControls.IBExBCRegSetGet) Then
                CType(cStyle, BExControls.IBExBCRegSetGet).RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControls.BExControlsConst.EnumRegMode.getAllways)
                'BACKUP check for value
                ' but only if a default value has been set here
                Dim tval As String = BExControls.BExBCRegSetGet.RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControls.BExControlsConst.EnumRegMode.getIfDefaultNotSet, "--/\--")
                ' The sentinel string comes back when no stored value was found, so the DEFAULT
                ' from the configuration stays.
                If tval <> "--/\--" Then
                    cDCO.DefaultValue = BExDTA2XMLDoc.ParseType(cDCO.DataType, tval)
                End If
            Else
                Dim tval As String = BExControls.BExBCRegSetGet.RegGetValue(BExTrace.APPPrefix, iEl.GetAttribute("SETGETID"), BExControls.BExControlsConst.EnumRegMode.getIfDefaultNotSet, "--/\--")
                If tval <> "--/\--" Then
                    cDCO.DefaultValue = BExDTA2XMLDoc.ParseType(cDCO.DataType, tval)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Space, with or without modifiers, hands focus to the current cell's column style when that
    ''' style implements IFocusCell.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If e.KeyData = Windows.Forms.Keys.Space OrElse e.KeyCode = Windows.Forms.Keys.Space OrElse e.KeyValue = Windows.Forms.Keys.Space Then
            If DataGrid1.CurrentCell.ColumnNumber >= 0 Then
                ' TableStyles(0) is mDTS, the one style added in InitializeGrid, so the current
                ' column number indexes its column styles.
                If TypeOf (DataGrid1.TableStyles(0).GridColumnStyles(DataGrid1.CurrentCell.ColumnNumber)) Is IFocusCell Then
                    BExTrace.WriteLine(" DGRID SETFOCUS!")
                    CType(DataGrid1.TableStyles(0).GridColumnStyles(DataGrid1.CurrentCell.ColumnNumber), IFocusCell).SetFocus()
                End If
            End If
        End If
    End Sub

#Region "Renumbering"
    ''' <summary>
    ''' Set while RowChanged handles an added row.
    ''' </summary>
    Dim mWorking As Boolean = False
    ''' <summary>
    ''' Keeps Renumber from starting again while it writes numbers into rows.
    ''' </summary>
    Dim mRenumbering As Boolean
    ''' <summary>
    ''' Only added rows are handled here: the new row is numbered, the row cap is enforced, and the
    ''' read-only state is checked.
    ''' </summary>
    Private Sub mDta_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowChanged
        If e.Action <> DataRowAction.Add Then Exit Sub
        BExTrace.WriteLine("Row Changed : Action is : " & e.Action.ToString)
        If mWorking And Not e.Action = DataRowAction.Add Then Exit Sub
        mWorking = True
        If mNumbercol Then
            If e.Row(cNumberColName) Is DBNull.Value Then
                BExTrace.WriteLine("NULL")
            Else
                BExTrace.WriteLine("ROWNO: " & CType(e.Row(cNumberColName), Integer).ToString())
            End If
        End If
        If e.Action = DataRowAction.Add Then
            If (mNumbercol) Then
                ' The row just added is already counted. The default is set one ahead of the
                ' number given to this row, so the next row added through the grid already shows
                ' the following number. For example, a VisibleRowCount() of 4 gives a default of 5,
                ' and this row gets 4.
                mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
                BExTrace.WriteLine("Action Add: Set Default to " & CType(mdcoNumberCol.DefaultValue, Integer).ToString())
                e.Row(cNumberColName) = VisibleRowCount()
                BExTrace.WriteLine("Action Add: Set Col to " & CType(e.Row(cNumberColName), Integer).ToString())
            End If
            ' Row cap: once the visible count passes MAXROW, the row just added is deleted again.
            ' That raises RowDeleted, which renumbers before the call below.
            If mMaxRows > 0 AndAlso VisibleRowCount() > mMaxRows Then
                Try
                    BExTrace.WriteLine("RowChanged:Add: Pre Deleteline")
                    e.Row.Delete()
                    BExTrace.WriteLine("RowChanged:Add: Post DeleteLine")
                    DataGrid1.Invalidate()
                    ' Runs after the delete, so the lock state reflects the count once it is back
                    ' at the cap.
                    CheckFixRowSize()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                ' e.Action is still Add here, so Renumber skips no row by identity and counts
                ' every row that is neither Deleted nor Detached.
                Renumber(e.Row, e.Action)
                mWorking = False
            Else
                CheckFixRowSize()
                mWorking = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Renumbers the remaining rows, moves the number default to one past the new count, and
    ''' unlocks the grid when the count drops below the cap.
    ''' </summary>
    Private Sub mDta_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowDeleted
        BExTrace.WriteLine(" ROW DELETED ! ")
        If e.Action = DataRowAction.Delete Then
            Renumber(e.Row, e.Action)
            If mNumbercol Then
                mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
                BExTrace.WriteLine("RowDeleted: Set default to " & CType(mdcoNumberCol.DefaultValue, Integer).ToString())
            End If
            CheckFixRowSize()
        End If
    End Sub

    ''' <summary>
    ''' Walks the rows in table order and gives each undeleted row its position, starting at 1. For
    ''' a delete, the deleted row is left out of the count, so with rows numbered 1, 2 and 3 and the
    ''' second deleted, the others become 1 and 2. An exception ends the pass without a message.
    ''' </summary>
    Private Sub Renumber(ByVal iRow As DataRow, ByVal iAction As DataRowAction)
        If Not mNumbercol Then Exit Sub
        If mRenumbering Then Exit Sub
        mRenumbering = True
        Dim lRow As DataRow
        Dim ivrc As Integer = 0
        Try
            mdcoNumberCol.DefaultValue = VisibleRowCount() + 1
            BExTrace.WriteLine("Renumber: Set Default to " & CType(mdcoNumberCol.DefaultValue, Integer).ToString())
            For Each lRow In mDta.Rows
                If iAction = DataRowAction.Delete AndAlso lRow Is iRow Then
                Else
                    If lRow.RowState <> DataRowState.Deleted AndAlso lRow.RowState <> DataRowState.Detached Then ivrc += 1
                End If
                ' Writing a number changes the row, but RowChanged acts only on Add, so these
                ' writes do not start another renumbering.
                If lRow.RowState <> DataRowState.Deleted AndAlso lRow.RowState <> DataRowState.Detached Then lRow(cNumberColName) = ivrc
            Next
        Catch ex As Exception
        End Try
        mRenumbering = False
    End Sub

    ''' <summary>
    ''' Counts rows that are neither Deleted nor Detached, because deleted rows can stay in
    ''' mDta.Rows in the Deleted state and Rows.Count alone would include them.
    ''' </summary>
    Private Function VisibleRowCount() As Integer
        Dim ivrc As Integer = 0
        Try
            Dim lRow As DataRow
            For Each lRow In mDta.Rows
                If Not lRow.RowState = DataRowState.Deleted And Not lRow.RowState = DataRowState.Detached Then ivrc += 1
            Next
            Return ivrc
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' With a cap set, a count below it makes the grid and style editable; at or above it, they
    ''' become read-only only when the cap equals mMinRows. For example, MAXROW 3 with 2 rows leaves
    ''' the grid editable.
    ''' </summary>
    Private Sub CheckFixRowSize()
        If mMaxRows > 0 Then
            If VisibleRowCount() >= mMaxRows Then
                If mMaxRows = mMinRows Then
                    mDTS.ReadOnly = True
                    DataGrid1.ReadOnly = True
                End If
            Else
                mDTS.ReadOnly = False
                DataGrid1.ReadOnly = False
            End If
        End If
    End Sub

    Private Sub mDta_RowChanging(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mDta.RowChanging
        BExTrace.Write("Row Changing " & e.Action.ToString())
    End Sub
#End Region
#Region "Richtig dumm galueht"
    ''' <summary>
    ''' DataGrid subclass that overrides key preview, command-key and dialog-key processing; while
    ''' mMode is True, it returns False for certain keyboard messages and keys so the base grid does
    ''' not process them at that stage.
    ''' </summary>
    Friend Class DTG
        Inherits DataGrid
        Public mMode As Boolean = True ' Setting this to False allows trapping of ALT-Enter
        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
            ' This key-up check runs whatever mMode is: when the LParam bits under the &HFF0000
            ' mask equal &HF0000, the message is reported as handled and goes no further.
            If m.Msg = 257 Then ' WM_KEYUP
                If (m.LParam.ToInt32 And &HFF0000) = &HF0000 Then
                    Return True
                End If
            End If

            ' Two exact LParam values for messages 260 and 261 are returned as not handled instead
            ' of reaching the base preview.
            If Me.mMode Then
                If m.Msg = 260 Or m.Msg = 261 Then
                    If m.LParam.ToInt32 = &H21500001 Or m.LParam.ToInt32 = &HE1500001 Then
                        Return False
                    End If
                End If
            End If
            ' The same applies to these four messages when the masked LParam matches either value
            ' and Control is held.
            If Me.mMode AndAlso (m.Msg = 256 Or m.Msg = 257 Or m.Msg = 260 Or m.Msg = 261) Then
                If (m.LParam.ToInt32 And &HFF0000) = &H500000 Or (m.LParam.ToInt32 And &HFF0000) = &H480000 Then
                    If (Control.ModifierKeys And Keys.Control) <> 0 Then
                        Return False
                    End If
                End If

            End If
            Return MyBase.ProcessKeyPreview(m)
        End Function

        ''' <summary>
        ''' Returning False here skips the base command-key handling for the matched messages: 256
        ''' and 257 only with Control in keyData, 260 and 261 regardless of modifiers.
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If Me.mMode AndAlso (msg.Msg = 257 Or msg.Msg = 256) Then
                If (msg.LParam.ToInt32 And &HFF0000) = &H500000 Then
                    If (keyData And Keys.Control) <> 0 Then
                        Return False
                    End If

                End If

            End If
            If Me.mMode AndAlso (msg.Msg = 260 Or msg.Msg = 261) Then
                If (msg.LParam.ToInt32 And &HFF0000) = &H500000 Then
                    Return False
                End If

            End If

            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>
        ''' Any key combined with Alt is left unprocessed as a dialog key while mMode is True.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If Me.mMode Then
                If ((keyData And Keys.Alt) <> 0) Then
                    Return False
                End If
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

    End Class

#End Region
    ''' <summary>
    ''' Implemented by column styles that should take focus when Space is pressed in their cell;
    ''' DataGrid1_KeyDown checks for it.
    ''' </summary>
    Friend Interface IFocusCell
        Sub SetFocus()
    End Interface
End Class
