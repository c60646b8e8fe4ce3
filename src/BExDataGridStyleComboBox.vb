' Hosts a data-bound combo box as the in-place editor of one DataGrid column. Edit caches the
' row's CurrencyManager and row number, places the combo over the cell and loads the cell value as
' its selected key. The combo's change handlers then write the selected key back into that cached
' row. Commit writes it once more and hides the combo, while Abort hides it without writing.
' Painting never uses the combo; it draws the cell value as text. mSetByMe keeps programmatic
' selection changes from writing back, and RegSetValue saves the current key to the registry and
' to the data table's column default.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports BExColumnGrid
Imports BExControls

#Region "COMBOBOX"

Public Class BExDataGridStyleComboBox
  Inherits System.Windows.Forms.DataGridColumnStyle
  Implements IBExBCRegSetGet
  Implements IFocusCell

#Region "ComboBox"
  ''' <summary>
  ''' Registry key pair and mode recorded by the parameterised RegGetValue; RegSetValue reads them.
  ''' </summary>
  Private mRegKeyAppKey As String
  Private mRegKeyValueKey As String
  ''' <summary>
  ''' Only the parameterised RegGetValue sets this, so setting the properties below alone never
  ''' turns the registry write on.
  ''' </summary>
  Private mRegInit As Boolean = False
  Private mRegMode As BExControlsConst.EnumRegMode
  ''' <summary>
  ''' Raised while this class assigns SelectedKey itself, so the three change handlers skip writing
  ''' to the row.
  ''' </summary>
  Private mSetByMe As Boolean = False
  ''' <summary>
  ''' Gate for the change handlers: Edit and Commit set it, Abort clears it.
  ''' </summary>
  Private mEnableEvents As Boolean = False
  ''' <summary>
  ''' Set by any handled change, then checked and cleared by Commit, so Commit writes the row only
  ''' after a change the handlers saw.
  ''' </summary>
  Private isEditing As Boolean = False

  ''' <summary>
  ''' Does nothing; only the overload taking keys records them.
  ''' </summary>
  Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
  End Sub
  Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.APPDEFAULT) Implements IBExBCRegSetGet.RegGetValue
    mRegKeyAppKey = iRegKeyAppKey
    mRegKeyValueKey = iRegKeyValueKey
    mRegMode = iRegMode
    mRegInit = True
  End Sub

  Public Property RegKeyAppKey() As String Implements IBExBCRegSetGet.RegKeyAppKey
    Set(ByVal Value As String)
      mRegKeyAppKey = Value
    End Set
    Get
      Return mRegKeyAppKey
    End Get
  End Property

  Public Property RegKeyValueKey() As String Implements IBExBCRegSetGet.RegKeyValueKey
    Set(ByVal Value As String)
      mRegKeyValueKey = Value
    End Set
    Get
      Return mRegKeyValueKey
    End Get
  End Property

  Public Property RegMode() As BExControlsConst.EnumRegMode Implements IBExBCRegSetGet.RegMode
    Set(ByVal Value As BExControlsConst.EnumRegMode)
      mRegMode = Value
    End Set
    Get
      Return mRegMode
    End Get
  End Property

  Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
    If mRegInit Then
      If Not mRegKeyAppKey Is Nothing AndAlso mRegKeyAppKey.Length > 0 Then
        If RegMode <> BExControlsConst.EnumRegMode.NO_STORE_NO_READ AndAlso RegMode <> BExControlsConst.EnumRegMode.no_regset Then
          BExRegistryServices.RegistrySet(RegKeyAppKey, mRegKeyValueKey, mComboBox.SelectedKey)
        End If
      End If
    End If
    ' Only a grid whose DataSource is itself a DataTable gets the default; a missing table style
    ' or column throws here and the error is swallowed.
    Try
      'Set DefaultValue in DataTable
      Dim oDataTable As DataTable
      If TypeOf (DataGridTableStyle.DataGrid.DataSource) Is DataTable Then
        oDataTable = DataGridTableStyle.DataGrid.DataSource
        oDataTable.Columns(Me.MappingName).DefaultValue = mComboBox.SelectedKey
      End If
    Catch excpt As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Hides the combo and turns the handlers off without writing the row; values the handlers
  ''' already wrote to the row stay written.
  ''' </summary>
  Protected Overloads Overrides Sub Abort(ByVal rowNum As Integer)
    isEditing = False
    mComboBox.Visible = False
    mEnableEvents = False
    Me.Invalidate()
  End Sub

  ''' <summary>
  ''' The combo shown over the cell being edited; the ComboBox property exposes it to callers as a
  ''' plain ComboBox.
  ''' </summary>
  Private WithEvents mComboBox As BExBCDataBoundComboBox
  Public ReadOnly Property ComboBox() As ComboBox
    Get
      Return mComboBox
    End Get
  End Property

  ''' <summary>
  ''' The combo starts hidden and without a parent; SetDataGridInColumn later adds it to a grid.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    mComboBox = New BExBCDataBoundComboBox
    mComboBox.DropDownStyle = ComboBoxStyle.DropDown
    mComboBox.SelectedIndex = 0
    mComboBox.Visible = False
  End Sub

  ''' <summary>
  ''' Hides the combo and re-enables the handlers, then writes the current SelectedKey only if a
  ''' handler marked the cell edited; write errors are swallowed and the result is True in every
  ''' case.
  ''' </summary>
  Protected Overloads Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
    mComboBox.Visible = False
    'avoid starting edit-mode if a cell is active but not in edit-mode.
    mEnableEvents = True
    If Not isEditing Then
      Return True
    End If
    isEditing = False
    Try
      Dim oKey As String = mComboBox.SelectedKey
      Me.SetColumnValueAtRow(dataSource, rowNum, oKey)
    Catch excpt As Exception
      'nothing here
    End Try
    Me.Invalidate()
    Return True

  End Function

  ''' <summary>
  ''' Row target of the change handlers, replaced by each Edit call, so handlers write to whichever
  ''' row was edited last.
  ''' </summary>
  Dim oCurrMang As CurrencyManager
  Dim oRowNum As Integer
  ''' <summary>
  ''' A DBNull cell loads NullText; any other value is converted to String implicitly before it
  ''' becomes the selected key.
  ''' </summary>
  Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)

    Dim oVal As Object = Me.GetColumnValueAtRow(source, rowNum)
    Dim column_value As String
    If oVal Is DBNull.Value Then
      column_value = Me.NullText
    Else
      column_value = oVal
    End If

    oCurrMang = source
    oRowNum = rowNum

    ' The cell bounds are grid-relative, which places the combo correctly because
    ' SetDataGridInColumn made the grid its parent.
    If cellIsVisible Then
      mComboBox.Bounds = New System.Drawing.Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
      mComboBox.ResumeLayout()
      mComboBox.Visible = True

      ' If Edit runs while this class is already setting the key, the current selection is kept
      ' instead of being reloaded from the cell.
      If mSetByMe = False Then
        mSetByMe = True
        mComboBox.SelectedKey = column_value
        mSetByMe = False
      End If
      '4751940: F4-call not possible when column activated in edit-mode
      'BUG4861366: To keep focus, set visibility before focus.
      mComboBox.Focus()
      mEnableEvents = True

    Else
      ' mSetByMe is raised, so the change events this assignment raises write nothing to the row.
      mSetByMe = True
      mComboBox.SelectedKey = column_value
      mSetByMe = False
      mComboBox.Visible = False
    End If

    ' Repaints the cell area only when the combo was shown.
    If mComboBox.Visible Then
      DataGridTableStyle.DataGrid.Invalidate(bounds)
    End If

  End Sub

  ''' <summary>
  ''' Width is fixed at 100 pixels. The height methods below add one pixel to the combo's preferred
  ''' height, so a combo preferring 21 gives rows of 22.
  ''' </summary>
  Protected Overloads Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal value As Object) As System.Drawing.Size
    Return New Size(100, mComboBox.PreferredHeight)
  End Function

  Protected Overloads Overrides Function GetMinimumHeight() As Integer
    Return mComboBox.PreferredHeight + 1
  End Function

  Protected Overloads Overrides Function GetPreferredHeight(ByVal g As System.Drawing.Graphics, ByVal value As Object) As Integer
    Return mComboBox.PreferredHeight + 1
  End Function

  Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
    Me.Paint(g, bounds, source, rowNum, False)
  End Sub

  Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
    Me.Paint(g, bounds, source, rowNum, Brushes.Red, Brushes.Blue, alignToRight)
  End Sub

  ''' <summary>
  ''' Draws the cell as plain text and never the combo; the four- and five-argument overloads route
  ''' here with a red background brush and a blue text brush.
  ''' </summary>
  Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
    Dim column_value As String
    If Me.GetColumnValueAtRow(source, rowNum) Is DBNull.Value Then
      column_value = Me.NullText
    Else
      column_value = Me.GetColumnValueAtRow(source, rowNum)
    End If

    Dim rect As Rectangle = bounds
    g.FillRectangle(backBrush, rect)

    ' Text sits 2 pixels lower and 2 pixels shorter than the cell: a cell at (0,0,100,20) gets its
    ' text in (0,2,100,18).
    rect.Offset(0, 2)
    rect.Height -= 2
    ' Keeps the combo as wide as the cell just painted.
    mComboBox.Width = bounds.Width

    g.DrawString(column_value, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(rect.X, rect.Y, rect.Right, rect.Bottom))

  End Sub

  ''' <summary>
  ''' Only hides the combo; isEditing is left as it is, so Commit still decides whether to write.
  ''' </summary>
  Protected Overloads Overrides Sub ConcedeFocus()
    mComboBox.Visible = False
  End Sub

  ''' <summary>
  ''' Moves the combo into the controls of the grid that now owns the column and removes it from any
  ''' earlier parent, so it lives in one grid at a time; with Nothing it is left detached.
  ''' </summary>
  Protected Overloads Overrides Sub SetDataGridInColumn(ByVal value As System.Windows.Forms.DataGrid)
    MyBase.SetDataGridInColumn(value)
    If (mComboBox.Parent IsNot Nothing) Then
      mComboBox.Parent.Controls.Remove(mComboBox)
    End If
    If (value IsNot Nothing) Then
      value.Controls.Add(mComboBox)
    End If
  End Sub

  ''' <summary>
  ''' A user selection change marks the cell edited, writes the new key to the cached row and tells
  ''' the grid that editing began. mSetByMe stays raised throughout, so events triggered by the
  ''' write or by reassigning the key do not re-enter.
  ''' </summary>
  Private Sub mComboBoxValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mComboBox.SelectedValueChanged
    If mEnableEvents AndAlso (mSetByMe = False) Then
      isEditing = True
      BExTrace.WriteLine(Me.MappingName + "SELVALCHANGE 1" + mComboBox.Text + "/" + mComboBox.SelectedKey)
      mSetByMe = True
      Dim oKey As String = mComboBox.SelectedKey

      Me.SetColumnValueAtRow(oCurrMang, oRowNum, oKey)
      MyBase.ColumnStartedEditing(mComboBox)
      ' Reapplies the captured key after the write and ColumnStartedEditing, while mSetByMe still
      ' blocks the handlers.
      mComboBox.SelectedKey = oKey

      mSetByMe = False
      mComboBox.Invalidate()
      mComboBox.Focus()
    End If
  End Sub

  ''' <summary>
  ''' Typed text goes through the same write path but stores SelectedKey, not Text, and does not
  ''' refocus the combo.
  ''' </summary>
  Private Sub mComboBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mComboBox.TextChanged
    If mEnableEvents AndAlso (mSetByMe = False) Then
      isEditing = True
      mSetByMe = True

      Me.SetColumnValueAtRow(oCurrMang, oRowNum, mComboBox.SelectedKey)
      MyBase.ColumnStartedEditing(mComboBox)

      mSetByMe = False
      mComboBox.Invalidate()
    End If
  End Sub

  ''' <summary>
  ''' Same write path as the value handler, without reapplying the key.
  ''' </summary>
  Private Sub mComboBoxSelIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mComboBox.SelectedIndexChanged

    If mEnableEvents AndAlso (mSetByMe = False) Then
      isEditing = True
      mSetByMe = True

      Me.SetColumnValueAtRow(oCurrMang, oRowNum, mComboBox.SelectedKey)
      MyBase.ColumnStartedEditing(mComboBox)

      mSetByMe = False
      mComboBox.Invalidate()
      mComboBox.Focus()
    End If
  End Sub

  Private Sub mComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mComboBox.KeyDown
    ' No Return here, so the checks below still run on the same key. Those subtract Keys.Control from
    ' KeyData and compare the remainder, so only one exact combination matches, and e.Control
    ' must also be set.
    If e.Control AndAlso (e.KeyCode = Keys.PageDown) Then
      Me.mComboBox.DroppedDown = True
      e.Handled = True
    End If
    'drop down by keyboard
    If (CInt(e.KeyData) - Keys.Control) = Keys.Space AndAlso e.Control Then
      Me.mComboBox.DroppedDown = True
      e.Handled = True
      Return
    ElseIf (CInt(e.KeyData) - Keys.Control) = Keys.Down AndAlso e.Control Then
      Me.mComboBox.DroppedDown = True
      e.Handled = True
      Return
    ElseIf e.KeyData = Keys.F4 Then
      Me.mComboBox.DroppedDown = True
      e.Handled = True
      Return
    End If
  End Sub

  ''' <summary>
  ''' A focus request from outside is honoured only while Edit has the combo shown.
  ''' </summary>
  Private Sub IFocusCell_SetFocus() Implements IFocusCell.SetFocus
    If mComboBox.Visible Then
      mComboBox.Focus()
    End If
  End Sub

#End Region

  ''' <summary>
  ''' These two overloads only trace the call and leave the work to the base class.
  ''' </summary>
  Protected Overloads Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean)
    BExTrace.WriteLine(Me.MappingName + ": EDIT2!")
    MyBase.Edit(source, rowNum, bounds, [readOnly])
  End Sub

  Protected Overloads Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String)
    BExTrace.WriteLine(Me.MappingName + ": EDIT3!")
    MyBase.Edit(source, rowNum, bounds, [readOnly], instantText)
  End Sub

  ''' <summary>
  ''' Traces before reaching the base; the change handlers call MyBase.ColumnStartedEditing directly
  ''' and so skip this trace.
  ''' </summary>
  Protected Overloads Overrides Sub ColumnStartedEditing(ByVal editingControl As System.Windows.Forms.Control)
    BExTrace.WriteLine(Me.MappingName + ": ColStartedEdit")
    MyBase.ColumnStartedEditing(editingControl)
  End Sub

  Protected Overloads Overrides Sub UpdateUI(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal instantText As String)
    BExTrace.WriteLine(Me.MappingName + ": UpdateUI")
    MyBase.UpdateUI(source, rowNum, instantText)
  End Sub
End Class

#End Region
