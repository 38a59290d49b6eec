' Builds an editing grid from a list of edit records and picks one of three layouts by how many
' field labels the records share. It keeps the controls, header labels and column widths in a
' private table model, then copies them into the record list and header panel. FieldInfo wraps one
' cell (a field wrapper's control, a plain label, or the shared spacer), RecordInfo holds one grid
' row plus its record wrapper, and TableInfo owns all rows and lays them out. Field dirty events
' pass from each wrapper through FieldInfo to the panel, which keeps the set of dirty fields and
' reports the panel's state. Assigning Records rebuilds everything; PushChanges, ReadXml and
' WriteXml then act on rows through their record wrappers, and saved rows are matched back by
' search key.
Imports System.ComponentModel
Imports System.Xml
Imports UICustomizer.ShellMgmt
Imports UICustomizer.UI.Interfaces
Imports UICustomizer.UI.Serialization

Public Class DynamicRecordPanel : Inherits BasePanel

#Region "Constructor"
    ''' <summary>
    ''' Starts with no records, so the record list stays hidden until Records is assigned.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal records As List(Of ShellMgmt.EditRecord))
        Me.New(records, Nothing)
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because the Records setter reaches into the record list
    ''' and header panel controls it creates.
    ''' </summary>
    Public Sub New(ByVal records As List(Of ShellMgmt.EditRecord), ByVal parentGroup As ShellMgmt.OptionGroup)
        InitializeComponent()

        Me.Group = parentGroup
        Me.Records = records
    End Sub
#End Region

#Region "Inner Classes and Enums"
    ''' <summary>
    ''' Table puts each record on one row under shared headers; Mixed puts shared-label fields under
    ''' headers and the rest in label/control pairs; Form uses only label/control pairs and builds
    ''' no header row.
    ''' </summary>
    Public Enum TableLayouts
        [Table]
        Form
        Mixed
    End Enum

    ''' <summary>
    ''' One grid cell. It wraps either a field wrapper, whose control is shown and whose dirty
    ''' changes are forwarded, or a plain control such as a label; the shared Spacer has neither and
    ''' marks an empty cell.
    ''' </summary>
    Private Class FieldInfo : Implements IDisposable
        ''' <summary>
        ''' Shared by many rows, so code that disposes or places cells compares against it by
        ''' reference and skips it.
        ''' </summary>
        Public Shared Spacer As New FieldInfo
        Public Event IsDirtyChanged(ByVal sender As FieldInfo, ByVal dirty As Boolean)

        Private alreadyDisposed As Boolean = False

        ''' <summary>
        ''' Requested width in characters; zero or less means no character-based sizing.
        ''' </summary>
        Private _charWidth As Integer

        Private _wrapper As UICEditFieldWrapper
        Private _control As Control

        Public Sub New()
            Me.New(CType(Nothing, UICEditFieldWrapper), 0)
        End Sub

        ''' <summary>
        ''' Goes through the Wrapper property so the dirty handler is attached.
        ''' </summary>
        Public Sub New(ByVal wrapper As UICEditFieldWrapper, ByVal charWidth As Integer)
            MyBase.New()
            _charWidth = charWidth
            Me.Wrapper = wrapper
        End Sub

        ''' <summary>
        ''' A plain control has no wrapper, so it never reports dirty and reads or writes no XML.
        ''' </summary>
        Public Sub New(ByVal control As Control, ByVal charWidth As Integer)
            MyBase.New()
            _control = control
            _charWidth = charWidth
        End Sub

#Region "IDisposable members"
        ''' <summary>
        ''' Detaches from the wrapper before dropping it and disposes the displayed control, which
        ''' for a wrapped field is the wrapper's control. The flag makes repeat calls do nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not alreadyDisposed Then
                If disposing Then
                    RemoveHandlers(_wrapper)
                    If Control IsNot Nothing Then Control.Dispose()
                    _control = Nothing
                    _wrapper = Nothing
                End If
            End If
            alreadyDisposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader)
            If Wrapper IsNot Nothing Then Wrapper.ReadXml(reader)
        End Sub

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
            If Wrapper IsNot Nothing Then Wrapper.WriteXml(writer)
        End Sub

        Private Sub AddHandlers(ByVal wrapper As UICEditFieldWrapper)
            If wrapper IsNot Nothing Then
                AddHandler wrapper.IsDirtyChanged, AddressOf Wrapper_IsDirtyChanged
            End If
        End Sub

        Private Sub RemoveHandlers(ByVal wrapper As UICEditFieldWrapper)
            If wrapper IsNot Nothing Then
                RemoveHandler wrapper.IsDirtyChanged, AddressOf Wrapper_IsDirtyChanged
            End If
        End Sub

        ''' <summary>
        ''' Re-raises with this FieldInfo as sender so the panel can track which cell changed.
        ''' </summary>
        Private Sub Wrapper_IsDirtyChanged(ByVal sender As Interfaces.IUICElement, ByVal dirty As Boolean)
            RaiseEvent IsDirtyChanged(Me, dirty)
        End Sub

        Public ReadOnly Property IsDirty() As Boolean
            Get
                If Wrapper Is Nothing Then Return False
                Return Wrapper.IsDirty
            End Get
        End Property

        Public ReadOnly Property SearchKey() As String
            Get
                If Wrapper Is Nothing Then
                    Return String.Empty
                Else
                    Return Wrapper.SearchKey
                End If
            End Get
        End Property

        ''' <summary>
        ''' Swapping wrappers moves the dirty handler from the old wrapper to the new one, so a cell
        ''' listens only to the wrapper it currently holds.
        ''' </summary>
        Public Property Wrapper() As UICEditFieldWrapper
            Get
                Return _wrapper
            End Get
            Set(ByVal value As UICEditFieldWrapper)
                RemoveHandlers(_wrapper)
                _wrapper = value
                AddHandlers(_wrapper)
            End Set
        End Property

        ''' <summary>
        ''' A wrapped field shows the wrapper's control; the stored control is used only when there
        ''' is no wrapper.
        ''' </summary>
        Public ReadOnly Property Control() As Control
            Get
                If _wrapper Is Nothing Then Return _control
                Return _wrapper.Control
            End Get
        End Property

        Public Property CharWidth() As Integer
            Get
                Return _charWidth
            End Get
            Set(ByVal value As Integer)
                _charWidth = value
            End Set
        End Property

        ''' <summary>
        ''' A set character width wins; otherwise the control optionally takes its preferred width,
        ''' or keeps its current width.
        ''' </summary>
        Public Sub SetWidthToCharWidth(ByVal defaultToPreferredWidth As Boolean)
            If Control Is Nothing Then Exit Sub
            If CharWidth > 0 Then
                AdjustClientSizeToCharWidth()
            ElseIf defaultToPreferredWidth Then
                Control.Width = Control.PreferredSize.Width
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the other overload, but the fallback is a fixed pixel width, used only when
        ''' positive; PopulateRecordList passes the column width here for text boxes.
        ''' </summary>
        Public Sub SetWidthToCharWidth(ByVal defaultWidth As Integer)
            If Control Is Nothing Then Exit Sub
            If CharWidth > 0 Then
                AdjustClientSizeToCharWidth()
            ElseIf defaultWidth > 0 Then
                Control.Width = defaultWidth
            End If
        End Sub

        ''' <summary>
        ''' Sizes the client area to fit CharWidth characters in the control's font, measured with
        ''' the control's own graphics; the client height is kept.
        ''' </summary>
        Private Sub AdjustClientSizeToCharWidth()
            Using g As Graphics = Control.CreateGraphics
                If TypeOf Control Is NumericUpDown Then
                    ' NOTE: Numeric text box has inherent spacing (for the up/down arrows)
                    '       we cannot strip so must adjust using only the numeric portion.
                    Dim nud As NumericUpDown = CType(Control, NumericUpDown)
                    Dim preferredWidth = nud.PreferredSize.Width
                    Dim numericMaxLen As String = nud.Maximum.ToString

                    ' Example: with Maximum 100 the text is "100", so CharWidth 5 gives deltaChars
                    ' 2 and the text is padded with two of the widest digit, while CharWidth 2
                    ' gives -2 and LSet cuts it to "10".
                    Dim deltaChars = CharWidth - numericMaxLen.Length

                    If deltaChars <> 0 Then
                        Dim numericMaxFullLen As String
                        Dim numericMaxPixelLen As Integer = CInt(g.MeasureString(numericMaxLen, nud.Font).Width)

                        If deltaChars > 0 Then
                            numericMaxFullLen = numericMaxLen.PadRight(CharWidth, GetMaxWidthDigit(nud.Font).ToString)
                        Else
                            numericMaxFullLen = LSet(numericMaxLen, CharWidth)
                        End If

                        ' ensure the numeric maximum fits in the number of characters specified...
                        Dim numericMaxFullPixelLen As Integer = CInt(g.MeasureString(numericMaxFullLen, nud.Font).Width)
                        ' Only the pixel difference between the padded or cut text and the
                        ' maximum's own text is added, so the arrow area already in the preferred
                        ' width is kept; with deltaChars 0 the preferred width is used unchanged.
                        preferredWidth += (numericMaxFullPixelLen - numericMaxPixelLen)
                    End If
                    nud.ClientSize = New Point(preferredWidth, nud.ClientSize.Height)
                Else
                    ' Other controls get the width of CharWidth 'x' characters.
                    Control.ClientSize = New Point(CInt(g.MeasureString("".PadRight(CharWidth, "x"c), Control.Font).Width), _
                                                   Control.ClientSize.Height)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Returns the digit 0 to 9 that renders widest in the font, so padding reserves room for
        ''' the worst case; on a tie the lower digit stays because only a strictly wider digit
        ''' replaces it.
        ''' </summary>
        Private Function GetMaxWidthDigit(ByVal font As Font) As Integer
            Dim maxPixels As Integer = -1
            Dim maxDigit As Integer = 0

            For n As Integer = 0 To 9
                Dim size As Size = TextRenderer.MeasureText(n.ToString, font)
                If size.Width > maxPixels Then
                    maxPixels = size.Width
                    maxDigit = n
                End If
            Next

            Return maxDigit
        End Function
    End Class

    ''' <summary>
    ''' One grid row: its cells in column order and, for a row that starts a record, the record
    ''' wrapper used for XML, pushing changes and key matching. Overflow and separator rows built
    ''' for a record have no wrapper.
    ''' </summary>
    Private Class RecordInfo : Inherits List(Of FieldInfo) : Implements IDisposable
        Public Shared Spacer As New RecordInfo
        Private alreadyDisposed As Boolean = False

        Private _wrapper As UICEditRecordWrapper

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal wrapper As UICEditRecordWrapper)
            MyBase.New()
            Me.Wrapper = wrapper
        End Sub

#Region "IDisposable members"
        ''' <summary>
        ''' Disposes each cell except the shared spacer, which other rows still hold, then empties
        ''' the list.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not alreadyDisposed Then
                If disposing Then
                    For Each fld As FieldInfo In Me
                        If fld IsNot FieldInfo.Spacer Then fld.Dispose()
                    Next
                    Me.Clear()
                End If
            End If
            alreadyDisposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader)
            If Wrapper IsNot Nothing Then Wrapper.ReadXml(reader)
        End Sub

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
            If Wrapper IsNot Nothing Then Wrapper.WriteXml(writer)
        End Sub

        Public Property Wrapper() As UICEditRecordWrapper
            Get
                Return _wrapper
            End Get
            Set(ByVal value As UICEditRecordWrapper)
                _wrapper = value
            End Set
        End Property

        ''' <summary>
        ''' Appends one cell per field wrapper in the wrapper's order, each sized by the field's
        ''' display width; pass False to keep cells already added, such as a record label.
        ''' </summary>
        Public Sub LoadFromWrapper(ByVal clearCurrentFields As Boolean)
            If clearCurrentFields Then Me.Clear()
            If Wrapper IsNot Nothing Then
                For Each fld As UICEditFieldWrapper In Wrapper
                    Add(New FieldInfo(fld, fld.Field.CharDisplayWidth))
                Next
            End If
        End Sub

        Public ReadOnly Property SearchKey() As String
            Get
                If Wrapper Is Nothing Then
                    Return String.Empty
                Else
                    Return Wrapper.SearchKey
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Layout model for the whole grid: header labels by column, rows of cells, and column widths
    ''' computed from both before the cells are copied into the panel.
    ''' </summary>
    Private Class TableInfo
        Private _headerRow As New List(Of Label)
        Private _table As New List(Of RecordInfo)
        Private _columnWidths As New List(Of Integer)
        Private matchKey As String

        Public Property HeaderRow() As List(Of Label)
            Get
                Return _headerRow
            End Get
            Set(ByVal value As List(Of Label))
                ' Stores a copy, so later changes to the caller's list do not alter the header
                ' row.
                _headerRow = New List(Of Label)(value)
            End Set
        End Property

        Public ReadOnly Property Table() As ObjectModel.ReadOnlyCollection(Of RecordInfo)
            Get
                Return _table.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property RowCount() As Integer
            Get
                Return _table.Count
            End Get
        End Property

        Public ReadOnly Property ColumnCount() As Integer
            Get
                Return GetColumnCount()
            End Get
        End Property

        Public ReadOnly Property ColumnWidths() As List(Of Integer)
            Get
                Return _columnWidths
            End Get
        End Property

        ''' <summary>
        ''' The longest row sets the column count; an empty table gives zero.
        ''' </summary>
        Private Function GetColumnCount() As Integer
            Dim count As Integer = 0
            For Each record As List(Of FieldInfo) In Table
                count = Math.Max(count, record.Count)
            Next
            Return count
        End Function

        ''' <summary>
        ''' List.Find takes a one-argument predicate, so the key is parked in a field for
        ''' MatchRecordByKey to read; the result is Nothing when no row matches.
        ''' </summary>
        Public Function GetTableRow(ByVal key As String) As RecordInfo
            matchKey = key

            Return _table.Find(AddressOf MatchRecordByKey)
        End Function

        Private Function MatchRecordByKey(ByVal record As RecordInfo) As Boolean
            ' Comparison ignores case; rows without a wrapper have an empty key and so match only
            ' an empty key.
            Return record.SearchKey.ToLower = matchKey.ToLower
        End Function

        ''' <summary>
        ''' Disposes the header labels and every row, and through the rows their cells' controls,
        ''' before clearing, so a reload starts from an empty model.
        ''' </summary>
        Public Sub Reset()
            For Each label As Label In _headerRow
                If label IsNot Nothing Then label.Dispose()
            Next
            _headerRow.Clear()
            _columnWidths.Clear()

            For Each row As RecordInfo In Table
                row.Dispose()
            Next
            _table.Clear()
        End Sub

        Public Sub AddTableRow(ByVal row As RecordInfo)
            _table.Add(row)
        End Sub

        ''' <summary>
        ''' Widths must be computed before the cells are placed, because text boxes are sized from
        ''' them. Cells must be placed before the header labels, which are positioned from the
        ''' screen X of each column's controls. The header panel is hidden when no header label was
        ''' added.
        ''' </summary>
        Public Sub CopyToPanel(ByVal panel As DynamicRecordPanel)
            panel.SuspendLayout()

            panel.headerPanel.Controls.Clear()
            panel.RecordList.Controls.Clear()
            panel.RecordList.ColumnCount = ColumnCount
            panel.RecordList.RowCount = RowCount


            Me.ComputeColumnWidths()
            PopulateRecordList(panel.RecordList)
            SetHeaderLabels(panel.headerPanel)

            panel.headerPanel.Visible = (panel.headerPanel.Controls.Count > 0)

            panel.ResumeLayout()
        End Sub

        ''' <summary>
        ''' Takes, for each column, the largest preferred width among the header label and every
        ''' non-spacer cell in that column.
        ''' </summary>
        Private Sub ComputeColumnWidths()
            Me.ColumnWidths.Clear()

            For c As Integer = 0 To HeaderRow.Count - 1
                Dim label As Label = HeaderRow(c)

                ' A column with no header label still takes its place, with width 0.
                Dim width As Integer = 0
                If label IsNot Nothing Then width = label.PreferredSize.Width
                If c >= _columnWidths.Count Then
                    Me.ColumnWidths.Add(width)
                Else
                    Me.ColumnWidths(c) = Math.Max(Me.ColumnWidths(c), width)
                End If
            Next

            ' Spacer cells add no width but still advance the column index, so later cells stay in
            ' their own column.
            Dim rowCol As Integer
            For Each row As List(Of FieldInfo) In Table
                rowCol = 0
                For Each fld As FieldInfo In row
                    If fld IsNot FieldInfo.Spacer Then
                        Dim width As Integer = fld.Control.PreferredSize.Width
                        If rowCol >= _columnWidths.Count Then
                            Me.ColumnWidths.Add(width)
                        Else
                            Me.ColumnWidths(rowCol) = Math.Max(Me.ColumnWidths(rowCol), width)
                        End If
                    End If
                    rowCol += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' Each label is sized to its text and placed at its column's left edge, converted to
        ''' header panel coordinates, plus its margin.
        ''' </summary>
        Private Sub SetHeaderLabels(ByVal headerPanel As Control)
            For col As Integer = 0 To HeaderRow.Count - 1
                Dim label As Label = HeaderRow(col)

                If label IsNot Nothing Then
                    label.Size = label.PreferredSize
                    label.Left = headerPanel.PointToClient(New Point(GetColumnScreenX(col), 0)).X + label.Margin.Left
                    label.Top = headerPanel.Padding.Top + label.Margin.Top
                    headerPanel.Controls.Add(label)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Leftmost screen X of the controls in the column across all rows; Integer.MaxValue is
        ''' returned when no row has a cell there.
        ''' </summary>
        Private Function GetColumnScreenX(ByVal col As Integer) As Integer
            Dim screenX As Integer = Integer.MaxValue

            For Each row As List(Of FieldInfo) In Table
                If col < row.Count Then
                    Dim fld As FieldInfo = row(col)

                    If fld IsNot Nothing Then
                        With fld.Control
                            screenX = Math.Min(screenX, .PointToScreen(.ClientRectangle.Location).X)
                        End With
                    End If
                End If
            Next

            Return screenX
        End Function

        ''' <summary>
        ''' Text boxes are sized to their column width unless a character width is set; other
        ''' controls fall back to their preferred width. Spacers leave their cell empty, but every
        ''' column and row still gets an AutoSize style.
        ''' </summary>
        Private Sub PopulateRecordList(ByVal recordList As TableLayoutPanel)
            recordList.SuspendLayout()
            recordList.ColumnStyles.Clear()
            recordList.RowStyles.Clear()
            For row As Integer = 0 To Table.Count - 1
                For col As Integer = 0 To Table(row).Count - 1
                    Dim fld As FieldInfo = Table(row)(col)

                    If fld IsNot FieldInfo.Spacer Then
                        If TypeOf fld.Control Is TextBox Then
                            fld.SetWidthToCharWidth(Me.ColumnWidths(col))
                        Else
                            fld.SetWidthToCharWidth(True)
                        End If
                        recordList.Controls.Add(fld.Control, col, row)
                    End If

                    If col >= recordList.ColumnStyles.Count Then _
                        recordList.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize, 0))
                Next

                recordList.RowStyles.Add(New RowStyle(SizeType.AutoSize, 0))
            Next
            recordList.ResumeLayout()
        End Sub
    End Class
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Layout chosen by the last LoadRecords call.
    ''' </summary>
    Private tableLayout As TableLayouts
    Private tableData As New TableInfo
    Private recordFilter As String
    Private _group As ShellMgmt.OptionGroup
#End Region

#Region "Dirty Management"
    ''' <summary>
    ''' Fields currently reporting dirty, without duplicates; the panel is dirty exactly when this
    ''' list is non-empty.
    ''' </summary>
    Private dirtyFields As New List(Of FieldInfo)

    Private Sub AddHandlers(ByVal data As TableInfo)
        If data IsNot Nothing Then
            For Each record As RecordInfo In data.Table
                For Each fld As FieldInfo In record
                    AddHandler fld.IsDirtyChanged, AddressOf FieldInfo_IsDirtyChanged
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Also forgets the dirty fields, so a reloaded panel starts out clean.
    ''' </summary>
    Private Sub RemoveHandlers(ByVal data As TableInfo)
        dirtyFields.Clear()
        If data IsNot Nothing Then
            For Each record As RecordInfo In data.Table
                For Each fld As FieldInfo In record
                    RemoveHandler fld.IsDirtyChanged, AddressOf FieldInfo_IsDirtyChanged
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps dirtyFields in step with each field's state, then reports the whole panel's state,
    ''' which stays dirty while any other field is still dirty.
    ''' </summary>
    Private Sub FieldInfo_IsDirtyChanged(ByVal sender As FieldInfo, ByVal dirty As Boolean)
        If dirty Then
            AddDirtyField(sender)
        Else
            RemoveDirtyField(sender)
        End If
        RaiseDirtyChanged(Me, Me.IsDirty)
    End Sub

    Private Sub AddDirtyField(ByVal field As FieldInfo)
        If field IsNot Nothing AndAlso Not dirtyFields.Contains(field) Then dirtyFields.Add(field)
    End Sub

    Private Sub RemoveDirtyField(ByVal field As FieldInfo)
        If dirtyFields.Contains(field) Then dirtyFields.Remove(field)
    End Sub

    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            Return dirtyFields.Count > 0
        End Get
    End Property

#End Region

#Region "Properties"
    Private _records As List(Of ShellMgmt.EditRecord)

    Public Property Records() As List(Of ShellMgmt.EditRecord)
        Get
            Return _records
        End Get
        Set(ByVal value As List(Of ShellMgmt.EditRecord))
            ' Handlers come off the old cells before LoadRecords resets and disposes them, and go
            ' onto the new cells only after they exist. Assigning Nothing hides the record list.
            RemoveHandlers(tableData)
            ' _records must be set before LoadRecords runs, because LoadRecords passes this field
            ' to DetermineTableLayout.
            _records = value

            If value Is Nothing Then
                Me.RecordList.Visible = False
            Else
                LoadRecords(value)
                AddHandlers(tableData)
                Me.RecordList.Visible = True
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Rebuilds the model: records become rows for the chosen layout, then, for Table and Mixed, a
    ''' header row is added whose first label sits in the column where the shared fields begin. With
    ''' an empty list the model is only reset and nothing is copied to the panel.
    ''' </summary>
    Private Sub LoadRecords(ByVal records As List(Of ShellMgmt.EditRecord))
        Dim commonLabels As New List(Of String)
        Dim displayRecordLabel As Boolean
        Dim firstLabelCol As Integer = 0

        tableData.Reset()
        If records.Count > 0 Then
            displayRecordLabel = HasRecordsWithLabelText(records)
            tableLayout = DetermineTableLayout(_records, commonLabels)
            AddRecords(tableLayout, records, commonLabels, displayRecordLabel)

            If tableLayout <> TableLayouts.Form Then
                ' NOTE: Always have the fields in the same column as the headers by bumping the label-column index...
                If displayRecordLabel Then firstLabelCol += 1
                ' Example: with a record label column and Mixed layout firstLabelCol is 3, the
                ' same column where AddMixedOrFormLayoutRow puts the first shared field, after the
                ' record label and the label/control pair.
                If tableLayout = TableLayouts.Mixed Then firstLabelCol += 2 ' takes both the record label column and the field label column...
                AddHeaders(commonLabels, firstLabelCol)
            End If

            tableData.CopyToPanel(Me)
        End If
    End Sub

    ''' <summary>
    ''' Table when every record has exactly the first record's labels; Mixed when the shared labels
    ''' are at least half the largest field count; otherwise Form, which clears commonLabels so no
    ''' header is built.
    ''' </summary>
    Private Function DetermineTableLayout(ByVal _records As List(Of EditRecord), ByVal commonLabels As List(Of String)) As TableLayouts
        Dim allRecordsHaveSameFields As Boolean

        ' Adds labels (from the first record) that are common to all records
        commonLabels.AddRange(GetCommonLabels(_records, allRecordsHaveSameFields))

        ' Determine type of layout based on how much commonality exists in the labels

        If allRecordsHaveSameFields Then Return TableLayouts.Table

        ' Example: labels Name, Size and Name, Size, Color share two labels and the largest record
        ' has three fields, so 2 >= 1.5 gives Mixed; with Name, Size and Color, Size, Weight, X
        ' only Size is shared and 1 < 2 gives Form. Field counts include unlabeled fields.
        If commonLabels.Count >= (GetMaxFieldCount(_records) * 0.5) Then Return TableLayouts.Mixed

        commonLabels.Clear()
        Return TableLayouts.Form
    End Function

    Private Function GetMaxFieldCount(ByVal records As List(Of EditRecord)) As Integer
        Dim fieldCount As Integer = 0
        For Each record As EditRecord In records
            fieldCount = Math.Max(fieldCount, record.Fields.Count)
        Next

        Return fieldCount
    End Function

    ''' <summary>
    ''' Returns, in the first record's order, the first record's labels that every record contains.
    ''' allTheSame stays True only if each record has as many labels as the first and all of the
    ''' first record's labels are shared. Requires at least one record.
    ''' </summary>
    Private Function GetCommonLabels(ByVal records As List(Of EditRecord), ByRef allTheSame As Boolean) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        Dim matchesAtIndex As Boolean    'loop variant 
        Dim labelsAtIndex As List(Of String)
        Dim inner As Integer

        Dim firstRecordLabels = GetLabels(records(0))
        allTheSame = True

        ' loop the outer set
        For outer As Integer = 0 To firstRecordLabels.Count - 1
            matchesAtIndex = True ' reset the variant
            ' loop the secondary sets looking for match, stopping on a mismatch.
            inner = 0
            ' Stops at the first record that lacks the label; record 0 is included, so it is
            ' compared with itself.
            While inner < records.Count And matchesAtIndex
                ' get the next set 
                labelsAtIndex = GetLabels(records(inner))

                allTheSame = allTheSame And (labelsAtIndex.Count = firstRecordLabels.Count)

                ' Test for equivalence of the 'inner' set to the 'outer' set
                matchesAtIndex = matchesAtIndex And labelsAtIndex.Contains(firstRecordLabels(outer))
                inner += 1
            End While
            ' add if match was made.
            If matchesAtIndex Then
                result.Add(firstRecordLabels(outer))
            End If
        Next
        allTheSame = allTheSame And (result.Count = firstRecordLabels.Count)
        Return result
    End Function

    ''' <summary>
    ''' Labels of a record's fields in field order, skipping null or empty ones, so unlabeled fields
    ''' never count as shared.
    ''' </summary>
    Private Function GetLabels(ByVal record As EditRecord) As List(Of String)
        Dim labels As New List(Of String)
        For Each fld As EditRecordField In record.Fields
            If Not String.IsNullOrEmpty(fld.LabelText) Then labels.Add(fld.LabelText)
        Next
        Return labels
    End Function

    ''' <summary>
    ''' True as soon as any record has a label, so the label column is added to every row, even for
    ''' records whose label is empty.
    ''' </summary>
    Private Function HasRecordsWithLabelText(ByVal records As List(Of EditRecord)) As Boolean
        For Each record As EditRecord In records
            If Not String.IsNullOrEmpty(record.LabelText) Then Return True
        Next

        Return False
    End Function

    Private Sub AddRecords(ByVal tableLayout As TableLayouts, ByVal records As List(Of EditRecord), ByVal commonLabels As List(Of String), ByVal displayRecordLabel As Boolean)
        For Each record As EditRecord In records
            If tableLayout = TableLayouts.Table Then
                AddTableLayoutRow(record, displayRecordLabel)
            Else
                AddMixedOrFormLayoutRow(record, commonLabels, displayRecordLabel)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Table layout row: an optional record label cell, then one cell per field in the record
    ''' wrapper's order, so columns follow field order.
    ''' </summary>
    Private Sub AddTableLayoutRow(ByVal record As EditRecord, ByVal displayRecordLabel As Boolean)
        Dim row As New RecordInfo(New UICEditRecordWrapper(record))
        If (displayRecordLabel) Then
            Dim label As New Label
            label.TextAlign = ContentAlignment.MiddleLeft
            label.AutoSize = False
            label.Text = record.LabelText
            row.Add(New FieldInfo(label, 0))
        End If
        row.LoadFromWrapper(False)
        tableData.AddTableRow(row)
    End Sub

    ''' <summary>
    ''' Columns are the optional record label, one non-shared label and its control, then each
    ''' shared field at firstCommonCol plus its index in commonLabels. The row starts filled with
    ''' spacers so any column can be set by index.
    ''' </summary>
    Private Sub AddMixedOrFormLayoutRow(ByVal record As EditRecord, ByVal commonLabels As List(Of String), ByVal displayRecordLabel As Boolean)
        Dim indent As Integer = 0
        Dim firstCommonCol As Integer = 2
        ' Example: with a record label, commonLabels Name, Size and fields Name, Color, Size,
        ' Weight, the row gets 2 + 1 + max(2, 4) = 7 cells, indent 1 and firstCommonCol 3.
        Dim maxColCount As Integer = firstCommonCol + If(displayRecordLabel, 1, 0) + Math.Max(commonLabels.Count, record.Fields.Count)
        Dim rowInfo As New RecordInfo(New UICEditRecordWrapper(record))
        Dim indentedRowInfos As New List(Of RecordInfo)
        Dim lbl As Label
        Dim commonLabelCol As Integer

        For col As Integer = 1 To maxColCount
            rowInfo.Add(FieldInfo.Spacer)
        Next

        If displayRecordLabel Then
            indent += 1
            firstCommonCol += 1

            lbl = New Label
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = record.LabelText
            rowInfo(0) = New FieldInfo(lbl, 0)
        End If

        Dim labelCount As Integer = 0

        ' Continuing the example: Name goes to column 3 and Size to 4, Color takes columns 1 and
        ' 2, and Weight, the second non-shared field, goes to a new row of one spacer, its label
        ' and its control.
        For Each wrapper As UICEditFieldWrapper In rowInfo.Wrapper
            commonLabelCol = commonLabels.IndexOf(wrapper.Field.LabelText)

            If commonLabelCol >= 0 Then
                rowInfo(firstCommonCol + commonLabelCol) = New FieldInfo(wrapper, wrapper.Field.CharDisplayWidth)
            Else
                lbl = New Label
                lbl.Text = wrapper.Field.LabelText
                lbl.TextAlign = ContentAlignment.MiddleLeft

                If labelCount > 0 Then
                    Dim indentedRowInfo As New RecordInfo
                    For col As Integer = 0 To indent - 1
                        indentedRowInfo.Add(FieldInfo.Spacer)
                    Next
                    indentedRowInfo.Add(New FieldInfo(lbl, 0))
                    indentedRowInfo.Add(New FieldInfo(wrapper, wrapper.Field.CharDisplayWidth))
                    indentedRowInfos.Add(indentedRowInfo)
                Else
                    rowInfo(indent) = New FieldInfo(lbl, 0)
                    rowInfo(indent + 1) = New FieldInfo(wrapper, wrapper.Field.CharDisplayWidth)
                End If

                labelCount += 1
            End If
        Next

        ' Overflow rows follow their record's row; when there are any, a row with an empty label
        ' is added after them to separate the next record.
        tableData.AddTableRow(rowInfo)
        If labelCount > 1 Then
            For Each indentedRowInfo As RecordInfo In indentedRowInfos
                tableData.AddTableRow(indentedRowInfo)
            Next

            lbl = New Label
            lbl.Text = ""
            rowInfo = New RecordInfo
            rowInfo.Add(New FieldInfo(lbl, 0))
            tableData.AddTableRow(rowInfo)
        End If

    End Sub

    ''' <summary>
    ''' Header row with a null slot for each column before firstLabelCol, so the labels line up with
    ''' the shared-field columns; null slots still count as zero-width columns.
    ''' </summary>
    Private Sub AddHeaders(ByVal labels As List(Of String), ByVal firstLabelCol As Integer)
        Dim lbl As Label

        Dim headers As New List(Of Label)
        For col As Integer = 1 To firstLabelCol + labels.Count
            headers.Add(Nothing)
        Next

        ' add specific labels to the right column
        For col As Integer = 0 To labels.Count - 1
            lbl = New Label
            lbl.Text = labels(col)
            headers(firstLabelCol + col) = lbl
        Next

        tableData.HeaderRow = headers

    End Sub

    ''' <summary>
    ''' Only rows with a record wrapper push; overflow and separator rows have none, and their field
    ''' wrappers belong to their record's wrapper.
    ''' </summary>
    Public Overrides Sub PushChanges()
        For Each record As RecordInfo In tableData.Table
            If record.Wrapper IsNot Nothing Then record.Wrapper.PushChanges()
        Next
        helper.ResetDirtyElements()
    End Sub

    ''' <summary>
    ''' The panel's name is also written as the key attribute in WriteXml.
    ''' </summary>
    Public Overrides ReadOnly Property SearchKey() As String
        Get
            Return Me.Name
        End Get
    End Property

    ''' <summary>
    ''' Reads the panel's attributes, then hands each Element child, one subtree at a time, to the
    ''' row with the matching key; afterwards the table is copied to the panel again.
    ''' </summary>
    Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        If reader.MoveToContent = XmlNodeType.Element Then
            SettingsSerializer.DeserializeAttributes(Me, reader)

            If reader.ReadToDescendant("Element") Then
                ' ReadSubtree keeps each row's reading inside its own element and leaves the outer
                ' reader at that element's end, so ReadToNextSibling can move on.
                Using subtree As XmlReader = reader.ReadSubtree
                    DeserializeRecord(Me, subtree)
                End Using
                While reader.ReadToNextSibling("Element")
                    Using subtree As XmlReader = reader.ReadSubtree
                        DeserializeRecord(Me, subtree)
                    End Using
                End While
            End If

            tableData.CopyToPanel(Me)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Elements without a key, or whose key matches no row, are skipped.
    ''' </summary>
    Private Sub DeserializeRecord(ByVal parent As Control, ByVal reader As XmlReader)
        If reader.MoveToContent = XmlNodeType.Element AndAlso Not String.IsNullOrEmpty(reader("key")) Then
            Dim row As RecordInfo = tableData.GetTableRow(reader("key"))
            If row IsNot Nothing Then
                Using subtree As XmlReader = reader.ReadSubtree
                    row.ReadXml(subtree)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one Element keyed by the panel name, with its visible and enabled flags as True or
    ''' False text, and nests each row's own XML inside; rows without a wrapper write nothing.
    ''' </summary>
    Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        writer.WriteStartElement("Element")
        writer.WriteAttributeString("key", Me.Name)
        writer.WriteAttributeString("visible", Me.Visible)
        writer.WriteAttributeString("enabled", Me.Enabled)
        For Each row As RecordInfo In tableData.Table
            row.WriteXml(writer)
        Next
        writer.WriteEndElement()  ' close Element tag
    End Sub
#End Region

End Class
