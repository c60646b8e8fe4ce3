''' <summary>
''' Combo box that keeps its text in the registry and, beside it, a history of the texts it was
''' committed with, newest first.
''' </summary>
Public Class BExBCHistTextBox
    Inherits ComboBox
    Implements IBExBCRegSetGet, IBExBCRestriction

    Public Enum EnumHistoryAutoFilter
        None
    End Enum

    Public Enum EnumHistoryRegistryMergeOrder
        Before
    End Enum

    Public Enum EnumHistorySortOrder
        Before
    End Enum

    ''' <summary>
    ''' Suffix of the registry value that holds the history beside the value itself.
    ''' </summary>
    Private Const cHistorySuffix As String = "_HISTORY"

    ''' <summary>
    ''' Kept as the layouts set it; the combo box draws its own border.
    ''' </summary>
    Public Property BorderStyle As BorderStyle
    Public Property Charlist As String = ""
    ''' <summary>
    ''' The marker that RegGetValue with keys gives where nothing is stored; empty for none.
    ''' </summary>
    Public Property InitReg As String = ""
    ''' <summary>
    ''' Entries are kept without aging; the layouts set zero.
    ''' </summary>
    Public Property HistoryAging As TimeSpan
    ''' <summary>
    ''' None: the list is not filtered while the user types.
    ''' </summary>
    Public Property HistoryAutoFilter As EnumHistoryAutoFilter
    Public Property HistoryLength As Integer = 15
    ''' <summary>
    ''' Before: stored entries go before the listed ones.
    ''' </summary>
    Public Property HistoryRegistryMergeOrder As EnumHistoryRegistryMergeOrder
    ''' <summary>
    ''' Before: the newest entry goes first.
    ''' </summary>
    Public Property HistorySortOrder As EnumHistorySortOrder
    Public Property RestrictionMode As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        BExBCTextBox.RestrictKeyPress(e, RestrictionMode, Charlist, Me.SelectionStart)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Puts Text first in the stored history, without duplicates, at most HistoryLength entries.
    ''' </summary>
    Public Sub HistorySaveCurrentValueInHistory()
        If Me.Text = "" Then Exit Sub
        Dim lHistory As List(Of String) = ReadHistory()
        lHistory.Remove(Me.Text)
        lHistory.Insert(0, Me.Text)
        If lHistory.Count > HistoryLength Then lHistory.RemoveRange(HistoryLength, lHistory.Count - HistoryLength)
        BExBCRegSetGet.RegSetValue(RegKeyAppKey, RegKeyValueKey & cHistorySuffix, RegMode, String.Join(vbTab, lHistory.ToArray()))
    End Sub

    ''' <summary>
    ''' Adds the stored history to the list, before the listed entries, without duplicates.
    ''' </summary>
    Public Sub HistoryMergeFromRegistry()
        Dim lPosition As Integer = 0
        For Each lEntry As String In ReadHistory()
            If Not Me.Items.Contains(lEntry) Then
                Me.Items.Insert(lPosition, lEntry)
                lPosition += 1
            End If
        Next
    End Sub

    Private Function ReadHistory() As List(Of String)
        Dim lHistory As New List(Of String)
        Dim lStored As String = BExBCRegSetGet.RegGetValue(RegKeyAppKey, RegKeyValueKey & cHistorySuffix, RegMode, "")
        If lStored <> "" Then lHistory.AddRange(lStored.Split(CChar(vbTab)))
        Return lHistory
    End Function

#Region "IBExBCRegSetGet"
    Public Property RegKeyAppKey As String = "" Implements IBExBCRegSetGet.RegKeyAppKey
    Public Property RegKeyValueKey As String = "" Implements IBExBCRegSetGet.RegKeyValueKey
    Public Property RegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal Implements IBExBCRegSetGet.RegMode

    ''' <summary>
    ''' Puts the stored text back. A list-only box takes a text that is not listed as a new entry.
    ''' </summary>
    Public Sub RegGetValue() Implements IBExBCRegSetGet.RegGetValue
        ShowRegistryValue(Nothing)
    End Sub

    ''' <summary>
    ''' Sets the registry keys up and puts the stored text back, or InitReg where nothing is stored,
    ''' InitReg isn't empty and the list is still an empty DropDownList: FillComboBoxValues reads
    ''' InitReg there as "nothing stored", and a filled box never shows it.
    ''' </summary>
    Public Sub RegGetValue(ByVal iRegKeyAppKey As String, ByVal iRegKeyValueKey As String, Optional ByVal iRegMode As BExControlsConst.EnumRegMode = BExControlsConst.EnumRegMode.Normal) Implements IBExBCRegSetGet.RegGetValue
        RegKeyAppKey = iRegKeyAppKey
        RegKeyValueKey = iRegKeyValueKey
        RegMode = iRegMode
        Dim lUnfilled As Boolean = Me.DropDownStyle = ComboBoxStyle.DropDownList AndAlso Me.Items.Count = 0
        ShowRegistryValue(If(lUnfilled AndAlso InitReg <> "", InitReg, Nothing))
    End Sub

    Private Sub ShowRegistryValue(ByVal iDefault As String)
        Dim lValue As String = BExBCRegSetGet.RegGetValue(RegKeyAppKey, RegKeyValueKey, RegMode, iDefault)
        If lValue Is Nothing Then Exit Sub
        If Me.DropDownStyle = ComboBoxStyle.DropDownList AndAlso Not Me.Items.Contains(lValue) Then Me.Items.Add(lValue)
        Me.Text = lValue
    End Sub

    Public Sub RegSetValue() Implements IBExBCRegSetGet.RegSetValue
        BExBCRegSetGet.RegSetValue(RegKeyAppKey, RegKeyValueKey, RegMode, Me.Text)
    End Sub
#End Region

End Class
