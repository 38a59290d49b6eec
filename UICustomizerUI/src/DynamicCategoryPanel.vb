' Builds the option controls and edit-record panels for one option category. AddGroups disposes
' whatever the three layout panels already hold, then passes each group to AddGroup, which runs
' AddOptions and then AddEditRecords. AddOptions picks a container and a control type from the
' option count and the group's edit records: group boxes go into OptionsLayoutPanel, and a lone
' option beside edit records goes straight into CheckboxLayoutPanel. Edit records are split by
' ExtraInfo, ignoring case, into one DynamicRecordPanel each inside CenterLayoutPanel. Panels left
' empty are hidden before the base AddGroups runs.
Imports System.Collections.Generic

Public Class DynamicCategoryPanel
    Inherits BaseCategoryPanel

#Region " Inner classes "

    ''' <summary>
    ''' Treats two keys as equal when their invariant lowercase forms match, and hashes that same
    ''' form so equal keys land in the same bucket; "Net" and "NET" therefore share one dictionary
    ''' entry.
    ''' </summary>
    Private Class CaseInsensitiveEqualityComparer
        Implements IEqualityComparer(Of String)

        Public Function Equals1(ByVal x As String, ByVal y As String) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of String).Equals
            Return (x.ToLowerInvariant = y.ToLowerInvariant)
        End Function

        Public Function GetHashCode1(ByVal obj As String) As Integer Implements System.Collections.Generic.IEqualityComparer(Of String).GetHashCode
            Return obj.ToLowerInvariant.GetHashCode
        End Function
    End Class

#End Region

#Region " Public Enumerations "
    ''' <summary>
    ''' DetermineOptionControlType produces only Radio or Checkbox.
    ''' </summary>
    Enum ControlTypes
        Radio
        Checkbox
        Text
    End Enum

    Enum GroupContainerTypes
        None
        GroupBox
        LayoutPanel
    End Enum
#End Region

#Region " Private Methods "

#Region " Add new Option(s) "
    ''' <summary>
    ''' Copying the controls into an array before clearing lets them be disposed after they are
    ''' detached from their panels.
    ''' </summary>
    Protected Overrides Sub AddGroups(ByVal category As UICustomizer.ShellMgmt.OptionCategory)
        ' Clearing first lets this run again for another category without keeping controls
        ' from the previous one, which are disposed.
        Dim oldControls As Control() = Me.OptionsLayoutPanel.Controls.Cast(Of Control).Concat(Me.CheckboxLayoutPanel.Controls.Cast(Of Control)).Concat(Me.CenterLayoutPanel.Controls.Cast(Of Control)).ToArray
        Me.OptionsLayoutPanel.Controls.Clear()
        Me.CheckboxLayoutPanel.Controls.Clear()
        Me.CenterLayoutPanel.Controls.Clear()
        For Each c As Control In oldControls
            c.Dispose()
        Next
        If category IsNot Nothing AndAlso category.OptionGroups.Count > 0 Then
            For Each group As ShellMgmt.OptionGroup In category.OptionGroups
                AddGroup(group)
            Next
        End If
        ' Each panel is shown only if this pass added at least one control to it.
        Me.OptionsLayoutPanel.Visible = (Me.OptionsLayoutPanel.Controls.Count > 0)
        Me.CheckboxLayoutPanel.Visible = (Me.CheckboxLayoutPanel.Controls.Count > 0)
        Me.CenterLayoutPanel.Visible = (Me.CenterLayoutPanel.Controls.Count > 0)
        ' The base runs last, after every control for the category exists.
        MyBase.AddGroups(category)
    End Sub

    Private Sub AddGroup(ByVal group As ShellMgmt.OptionGroup)
        Me.AddOptions(group.Options)
        Me.AddEditRecords(group)
        ' Passing True makes any pending layout be performed right away.
        Me.ResumeLayout(True)
    End Sub

    Private Sub AddOptions(ByVal options As ShellMgmt.OptionCollection)
        Dim containerType As GroupContainerTypes = DetermineContainerType(options)
        Dim optionControlType As ControlTypes = DetermineOptionControlType(options)
        If containerType = GroupContainerTypes.GroupBox Then
            ' The caption falls back to the group's Name when its LabelText is empty.
            Dim groupBox As Control = BuildContainer(containerType, optionControlType, If(String.IsNullOrEmpty(options.Parent.LabelText), options.Parent.Name, options.Parent.LabelText))
            If groupBox IsNot Nothing Then
                Utilities.SetProperty(groupBox, "Group", options.Parent)
                Utilities.SetProperty(groupBox, "OptionsManager", Me.OptionsManager)
                Utilities.SetProperty(groupBox, "AutoSize", True)
                ' GrowOnly lets the box enlarge to fit its options but never shrink below its set
                ' size.
                Utilities.SetProperty(groupBox, "AutoSizeMode", AutoSizeMode.GrowOnly)
                Me.OptionsLayoutPanel.Controls.Add(groupBox)
            End If
        ElseIf containerType = GroupContainerTypes.LayoutPanel Then
            ' Reached only for exactly one option, so optionControlType is Checkbox here and the
            ' option gets its own control outside any box.
            For Each [option] As ShellMgmt.Option In options
                Me.CheckboxLayoutPanel.Controls.Add(BuildOptionControl(optionControlType, [option]))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Examples: three options give GroupBox; one option whose group has two edit records gives
    ''' LayoutPanel; one option with no records gives GroupBox; zero options give None, and
    ''' AddOptions then adds nothing.
    ''' </summary>
    Private Function DetermineContainerType(ByVal options As ShellMgmt.OptionCollection) As GroupContainerTypes
        Dim retValue As GroupContainerTypes
        If options.Count > 0 Then
            If options.Count > 1 Then
                retValue = GroupContainerTypes.GroupBox
            Else
                If options.ParentGroup.ValueEdits.Records.Count > 0 Then
                    retValue = GroupContainerTypes.LayoutPanel
                Else
                    retValue = GroupContainerTypes.GroupBox
                End If
            End If
        Else
            retValue = GroupContainerTypes.None
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Radio needs both UniqueSelection and more than one option, so a single option stays a
    ''' checkbox even under unique selection.
    ''' </summary>
    Private Function DetermineOptionControlType(ByVal options As ShellMgmt.OptionCollection) As ControlTypes
        Dim retValue As ControlTypes
        If options.UniqueSelection AndAlso options.Count > 1 Then
            retValue = ControlTypes.Radio
        Else
            retValue = ControlTypes.Checkbox
        End If
        Return retValue
    End Function

    Private Function BuildContainer(ByVal containerType As GroupContainerTypes, ByVal subType As ControlTypes, ByVal caption As String) As Control
        Dim retValue As Control = Nothing
        Select Case containerType
            Case GroupContainerTypes.GroupBox
                retValue = New BaseGroupBox
                ' Checkbox maps to CheckBox and any other subtype maps to RadioButton.
                DirectCast(retValue, BaseGroupBox).ControlType = If(subType = ControlTypes.Checkbox, GetType(CheckBox), GetType(RadioButton))
            Case GroupContainerTypes.LayoutPanel
                retValue = New BaseFlowLayoutPanel
        End Select
        If retValue IsNot Nothing Then
            retValue.Text = caption
            If TypeOf retValue Is BaseGroupBox Then
                With DirectCast(retValue, BaseGroupBox)
                    .HideDisabledOptions = True
                    .HideWhenNoEnabledControls = True
                End With
            End If
        End If
        Return retValue
    End Function

    Private Function BuildOptionControl(ByVal controlType As ControlTypes, ByVal [option] As ShellMgmt.Option) As Control
        Dim retValue As Control = Nothing
        Select Case controlType
            Case ControlTypes.Checkbox
                retValue = New BaseCheckBox
            Case ControlTypes.Radio
                retValue = New BaseRadioButton
        End Select
        If retValue IsNot Nothing Then
            retValue.Text = [option].LabelText
            retValue.AutoSize = True
            ' Text and AutoSize are set on any control, but the option itself is attached only
            ' when the control implements IUICOptionControl.
            If TypeOf retValue Is Interfaces.IUICOptionControl Then
                DirectCast(retValue, Interfaces.IUICOptionControl).UICOptionElement = [option]
            End If
        End If
        Return retValue
    End Function

#End Region

#Region " Add group editrecords to form "

    ''' <summary>
    ''' Nothing is added when the group has no edit records.
    ''' </summary>
    Private Sub AddEditRecords(ByVal group As ShellMgmt.OptionGroup)
        Dim editRecordPanel As DynamicRecordPanel
        Dim groupText As String = If(String.IsNullOrEmpty(group.LabelText), group.Name, group.LabelText)
        If group.ValueEdits.Records.Count > 0 Then
            Dim subGroups As Dictionary(Of String, List(Of ShellMgmt.EditRecord)) = GetSubGroups(group.ValueEdits.Records)
            Dim singleGroup As Boolean = (subGroups.Count = 1)
            For Each g As KeyValuePair(Of String, List(Of ShellMgmt.EditRecord)) In subGroups
                editRecordPanel = New DynamicRecordPanel(g.Value, group)
                editRecordPanel.DrawFrame = group.ShowFrame
                ' Records with an empty ExtraInfo share one panel, which is named after the panel
                ' type.
                If String.IsNullOrEmpty(g.Key) Then
                    editRecordPanel.Name = editRecordPanel.GetType.Name
                Else
                    editRecordPanel.Name = g.Key
                End If
                ' With a single subgroup the panel always shows the group text. With subgroups
                ' "Net" and "" the captions are "Net" and the group text.
                editRecordPanel.Text = If(singleGroup, groupText, If(String.IsNullOrEmpty(g.Key), groupText, g.Key))
                Me.CenterLayoutPanel.Controls.Add(editRecordPanel)
            Next
        End If
    End Sub

    Private Function GetSubGroups(ByVal records As List(Of ShellMgmt.EditRecord)) As Dictionary(Of String, List(Of ShellMgmt.EditRecord))
        ' Grouping uses the case-insensitive comparer, so records differing only in the case of
        ' ExtraInfo fall in one list.
        Dim retValue As New Dictionary(Of String, List(Of ShellMgmt.EditRecord))(New CaseInsensitiveEqualityComparer)
        Dim group As List(Of ShellMgmt.EditRecord) = Nothing
        Dim subGroups As New List(Of String)
        For Each record As ShellMgmt.EditRecord In records
            ' Example: ExtraInfo values "Net", "net", "" give two entries, "Net" with two records,
            ' keyed by the first spelling seen, and "" with one. Records keep their input order
            ' within each list.
            If Not retValue.TryGetValue(record.ExtraInfo, group) Then
                group = New List(Of ShellMgmt.EditRecord)
                retValue.Add(record.ExtraInfo, group)
            End If
            group.Add(record)
        Next
        Return retValue
    End Function

#End Region

#End Region

End Class
