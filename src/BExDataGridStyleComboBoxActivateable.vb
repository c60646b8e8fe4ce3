' Hosts a data-bound combo box as the in-place editor of one DataGrid column, together with a
' TextBox that Edit shows and Commit hides again. Edit caches the row target, places the combo
' over a visible cell and loads the cell value as its selected key. The combo's change handlers
' write the selected key back to that cached row, Commit writes it once more when a change was
' made, and Abort hides the combo without writing. Painting draws the cell value as text.
' RegSetValue saves the current key to the registry and to the data table's column default.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports BExColumnGrid
Imports BExControls

#Region "COMBOBOX"

Public Class BExDataGridStyleComboBoxActivateable
  Inherits DataGridColumnStyle
  Implements IBExBCRegSetGet
  Implements IFocusCell

#Region "ComboBox"
  ''' <summary>
  ''' Recorded by the parameterised RegGetValue for RegSetValue to use.
  ''' </summary>
  Private mRegKeyAppKey As String
  Private mRegKeyValueKey As String
  ''' <summary>
  ''' Only the parameterised RegGetValue sets this; setting the properties alone leaves the registry
  ''' write off.
  ''' </summary>
  Private mRegInit As Boolean = False
  Private mRegMode As BExControlsConst.EnumRegMode
  ''' <summary>
  ''' Raised while this class sets SelectedKey itself, so the change handlers do not write to the
  ''' row.
  ''' </summary>
  Private mSetByMe As Boolean = False
  ''' <summary>
  ''' Gate for the change handlers: Edit and Commit set it, Abort clears it.
  ''' </summary>
  Private mEnableEvents As Boolean = False
  ''' <summary>
  ''' Marks a change made through a handler; Commit writes the row only when this is set and then
  ''' clears it.
  ''' </summary>
  Private isEditing As Boolean = False

  ''' <summary>
  ''' Does nothing; the overload below records the keys.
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
    ' The registry write needs recorded keys, a non-empty app key, and a mode other than
    ' NO_STORE_NO_READ or no_regset.
    If mRegInit Then
      If Not mRegKeyAppKey Is Nothing AndAlso mRegKeyAppKey.Length > 0 Then
        If RegMode <> BExControlsConst.EnumRegMode.NO_STORE_NO_READ AndAlso RegMode <> BExControlsConst.EnumRegMode.no_regset Then
          BExRegistryServices.RegistrySet(RegKeyAppKey, mRegKeyValueKey, mComboBox.SelectedKey)
        End If
      End If
    End If
    ' Only a grid whose DataSource is a DataTable gets the default; a missing table style or
    ' column throws and the error is swallowed.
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
  ''' Hides the combo and turns the handlers off; rows the handlers already wrote stay written.
  ''' </summary>
  Protected Overloads Overrides Sub Abort(ByVal rowNum As Integer)
    isEditing = False
    mComboBox.Visible = False
    mEnableEvents = False
    Me.Invalidate()
  End Sub

  Private WithEvents mComboBox As BExBCDataBoundComboBox
  ''' <summary>
  ''' This class never adds it to a control collection; only its Visible flag changes.
  ''' </summary>
  Private WithEvents mF4Text As TextBox


  Public ReadOnly Property ComboBox() As ComboBox
    Get
      Return mComboBox
    End Get
  End Property

  ''' <summary>
  ''' Both controls start hidden; the combo gets a parent from SetDataGridInColumn.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    mF4Text = New System.Windows.Forms.TextBox
    mF4Text.Visible = False

    mComboBox = New BExBCDataBoundComboBox
    mComboBox.DropDownStyle = ComboBoxStyle.DropDown
    mComboBox.SelectedIndex = 0
    mComboBox.Visible = False
  End Sub

  ''' <summary>
  ''' Hides both controls and re-enables the handlers; the row is written only if a handler set
  ''' isEditing, write errors are ignored, and the result is True every time.
  ''' </summary>
  Protected Overloads Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean

    'BUG472744:Avoid misleading red frame from displayed combo
    mComboBox.Bounds = Rectangle.Empty
    mComboBox.Visible = False
    mF4Text.Visible = False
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
  ''' Row the change handlers write to, replaced by each Edit call.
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

    If cellIsVisible Then

      'BUG4917767:Need to change order of commands
      'In the following the mComboBox is left in the top-left
      'corner of the grid 
      mComboBox.SuspendLayout()
      mComboBox.Bounds = New System.Drawing.Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
      mComboBox.ResumeLayout()

      mComboBox.Visible = True

      ' If Edit runs while this class is already setting the key, the current selection is kept
      ' instead of being reloaded.
      If mSetByMe = False Then
        mSetByMe = True
        mComboBox.SelectedKey = column_value

        mSetByMe = False
      End If
      '4751940: F4-call not possible when column activated in edit-mode
      'BUG4861366: To keep focus, set visibility before focus.
      mF4Text.Visible = True
      mEnableEvents = True

    Else
      ' mSetByMe is raised, so the change events this assignment raises write nothing to the row.
      mSetByMe = True
      mComboBox.SelectedKey = column_value
      mSetByMe = False
      mComboBox.Visible = False
      ' The text box is shown in both branches, even when the combo stays hidden.
      mF4Text.Visible = True
    End If

    ' Invalidates only the cell area, and only when the combo is shown.
    If mComboBox.Visible Then
      DataGridTableStyle.DataGrid.Invalidate(bounds)
    End If

  End Sub

  ''' <summary>
  ''' Width is fixed at 100. The height methods below add one pixel to the combo's preferred height,
  ''' so 21 becomes 22.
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
  ''' Paints text only: it fills the cell, then draws the value 2 pixels lower and 2 shorter, so a
  ''' 20-high cell at y=0 gets its text from y=2 to y=20. The shorter overloads supply red and blue
  ''' brushes.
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

    rect.Offset(0, 2)
    rect.Height -= 2
    ' Keeps the combo's width equal to the painted cell's.
    mComboBox.Width = bounds.Width

    g.DrawString(column_value, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(rect.X, rect.Y, rect.Right, rect.Bottom))

  End Sub

  ''' <summary>
  ''' Moves the combo into the controls of the grid that owns the column, so Edit's grid-relative
  ''' bounds place it over the cell; Nothing leaves it detached.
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
  ''' Marks the cell edited, writes the new key to the cached row and tells the grid editing began.
  ''' mSetByMe stays raised, so events caused by the write or by reapplying the key do nothing.
  ''' </summary>
  Private Sub mComboBoxValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mComboBox.SelectedValueChanged
    If mEnableEvents AndAlso (mSetByMe = False) Then
      isEditing = True
      mSetByMe = True
      Dim oKey As String = mComboBox.SelectedKey

      Me.SetColumnValueAtRow(oCurrMang, oRowNum, oKey)
      MyBase.ColumnStartedEditing(mComboBox)
      mComboBox.SelectedKey = oKey

      mSetByMe = False
      mComboBox.Invalidate()
      mComboBox.Focus()
    End If
  End Sub

  ''' <summary>
  ''' Typed text takes the same path but writes SelectedKey, not the typed Text, and leaves focus
  ''' where it is.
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
  ''' Same as the value handler, without reapplying the key.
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

  ''' <summary>
  ''' Hides only the combo; the text box and isEditing are left for Commit.
  ''' </summary>
  Protected Overloads Overrides Sub ConcedeFocus()
    mComboBox.Visible = False
  End Sub

  Private Sub mComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mComboBox.KeyDown
    ' This first branch does not return, so the checks below still run. They subtract Keys.Control
    ' from KeyData and compare the rest, each matching one exact key combination while e.Control
    ' is set.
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
  ''' Focuses the combo only while Edit has it shown.
  ''' </summary>
  Private Sub IFocusCell_SetFocus() Implements IFocusCell.SetFocus
    If mComboBox.Visible Then
      mComboBox.Focus()
    End If
  End Sub

#End Region

End Class

#End Region
