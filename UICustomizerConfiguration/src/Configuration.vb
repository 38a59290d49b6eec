' Defines a typed model of an XML configuration section using System.Configuration, so that the
' section's nested elements can be read as objects. Groups sit at the top and hold option lists,
' field and value-edit definitions, window sets, animation sets and condition sets. Options carry
' sets of save actions, and save actions can add or remove window and animation definitions. When
' the configuration system reads each collection, it builds children through CreateNewElement,
' matches them by ElementName and files them under GetElementKey. After an option list is read,
' any option without a uniqueID gets one built from its label.
Option Explicit On

Imports System.Configuration
Imports System.Xml

#Region "dialogAssets"

''' <summary>
''' Holds two plain string attributes, indicator and text, both empty when absent; the properties
''' are Overridable so a subclass can redirect either attribute.
''' </summary>
Public Class cfgInstructions
    Inherits ConfigurationElement

    <ConfigurationProperty("indicator", DefaultValue:="")> _
    Public Overridable Property Indicator() As String
        Get
            Return Me("indicator")
        End Get
        Set(ByVal Value As String)
            Me("indicator") = Value
        End Set
    End Property

    <ConfigurationProperty("text", DefaultValue:="")> _
    Public Overridable Property Text() As String
        Get
            Return Me("text")
        End Get
        Set(ByVal Value As String)
            Me("text") = Value
        End Set
    End Property

End Class

#End Region

#Region "lists"

''' <summary>
''' One selectable entry in an option list; its label, unique ID and the save actions to run for it
''' are all taken from attributes and child elements of an Option tag.
''' </summary>
Public Class cfgOption
    Inherits ConfigurationElement

    Public Sub New()

    End Sub

    Public Sub New(ByVal uniqueID As String)

        uniqueID = Guid.NewGuid.ToString

    End Sub

    ''' <summary>
    ''' Marked as a key attribute but not required; when it is empty after reading or before Add,
    ''' cfgOptionCollection fills it from the label, so code that reads it afterwards always sees a
    ''' value unless label and Guid generation both yield nothing.
    ''' </summary>
    <ConfigurationProperty("uniqueID", DefaultValue:="", IsKey:=True, IsRequired:=False)> _
    Public Property UniqueID() As String
        Get
            Return Me("uniqueID")
        End Get
        Set(ByVal Value As String)
            Me("uniqueID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the display text also overwrites the label, so a caller that wants a label different
    ''' from the display text must set LabelText after DisplayText, not before.
    ''' </summary>
    <ConfigurationProperty("displayText", DefaultValue:="", IsKey:=False)> _
    Public Property DisplayText() As String
        Get
            Return Me("displayText")
        End Get
        Set(ByVal Value As String)
            Me("displayText") = Value

            Me.LabelText = Value

        End Set
    End Property

    <ConfigurationProperty("labelText", DefaultValue:="", IsKey:=False)> _
    Public Property LabelText() As String
        Get
            ' An empty or missing labelText falls back to DisplayText, so an option written with
            ' only displayText="Yes" reports "Yes" as its label and that label also drives the
            ' generated uniqueID.
            If String.IsNullOrEmpty(Me("labelText")) Then
                Return DisplayText
            Else
                Return Me("labelText")
            End If
        End Get
        Set(ByVal Value As String)
            Me("labelText") = Value
        End Set
    End Property

    <ConfigurationProperty("useWhen", DefaultValue:="")> _
    Public Property UseWhen() As String
        Get
            Return Me("useWhen")
        End Get
        Set(ByVal Value As String)
            Me("useWhen") = Value
        End Set
    End Property

    ''' <summary>
    ''' The unnamed default collection lets SaveActions elements sit directly inside the Option tag
    ''' without a wrapping element.
    ''' </summary>
    <ConfigurationProperty("", IsDefaultCollection:=True)> _
    Public ReadOnly Property SaveActionSets() As cfgSaveActionsSets
        Get
            Return Me("")
        End Get
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

End Class
''' <summary>
''' Reads the Option children of an option list, along with the WhenNoneSelected option and the
''' LoadSelections choices nested in the same element, and makes sure that every option has a
''' uniqueID once reading is done.
''' </summary>
<ConfigurationCollection(GetType(cfgOption))> _
Public Class cfgOptionCollection
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("unique", DefaultValue:=True)> _
    Public Property Unique() As Boolean
        Get
            Return Me("unique")
        End Get
        Set(ByVal value As Boolean)
            Me("unique") = value
        End Set
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    ''' <summary>
    ''' A single nested Option element kept apart from the list itself, read with the same cfgOption
    ''' rules as the listed options.
    ''' </summary>
    <ConfigurationProperty("WhenNoneSelected")> _
    Public ReadOnly Property WhenNoneSelected() As cfgOption
        Get
            Return Me("WhenNoneSelected")
        End Get
    End Property


    <ConfigurationProperty("LoadSelections")> _
    Public ReadOnly Property LoadSelections() As cfgLoadSelectionChoices
        Get
            Return Me("LoadSelections")
        End Get
    End Property


    ''' <summary>
    ''' Runs after the whole list has been read, so BuildUniqueID can count labels across every
    ''' option and number duplicates by their position in the file rather than by the order in which
    ''' they were parsed.
    ''' </summary>
    Protected Overrides Sub PostDeserialize()

        Dim anOption As cfgOption
        For Each anOption In Me

            If String.IsNullOrEmpty(anOption.UniqueID) Then
                anOption.UniqueID = BuildUniqueID(anOption)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Positional access; BaseGet throws for an index outside the list, and the TryCast only gives
    ''' Nothing if an element that is not a cfgOption was placed in the collection.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgOption
        Get
            Return TryCast(Me.BaseGet(index), cfgOption)
        End Get
    End Property

    ''' <summary>
    ''' BasicMap means children appear directly under their ElementName tag with no add, remove or
    ''' clear directives; every collection in this file uses the same mode.
    ''' </summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Option"
        End Get
    End Property

    ''' <summary>
    ''' Gives each new option an ID argument from a fresh Guid; the uniqueID attribute itself is
    ''' still settled in PostDeserialize or Add.
    ''' </summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgOption(Guid.NewGuid.ToString)
    End Function

    ''' <summary>
    ''' The collection files options under their GetHashCode result rather than under UniqueID, so
    ''' changing UniqueID later does not change how the option is stored.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return element.GetHashCode
    End Function

    ''' <summary>
    ''' Fills in a missing ID before the element joins the collection. At that moment the element is
    ''' not yet in Me, so BuildUniqueID never finds it and returns the plain label with no numeric
    ''' suffix.
    ''' </summary>
    Public Overloads Sub Add(ByVal element As cfgOption)

        If String.IsNullOrEmpty(element.UniqueID) Then
            element.UniqueID = BuildUniqueID(element)
        End If

        MyBase.BaseAdd(element)
    End Sub

    ''' <summary>
    ''' Builds an ID from the label, adding "_n" when earlier options share the same label ignoring
    ''' case. For example, with labels "Yes", "yes", "YES", the third option reaches itself with
    ''' duplicateCount 3 and gets "YES_3", while the first keeps "Yes".
    ''' </summary>
    Private Function BuildUniqueID(ByVal element As cfgOption) As String

        Dim candidate As String = element.LabelText

        Dim duplicateCount As Integer = 1
        Dim elementCount As Integer

        ' With no label to build on, a random Guid string becomes the ID, so such options get no
        ' readable or repeatable ID across loads.
        If String.IsNullOrEmpty(candidate) Then
            candidate = Guid.NewGuid.ToString
        Else
            Dim anElement As cfgOption
            For Each anElement In Me
                ' Records how many same-label options, counting this one, came before it; matches
                ' found after this point still raise duplicateCount but no longer affect the
                ' result.
                If anElement Is element Then
                    elementCount = duplicateCount
                ElseIf anElement.LabelText.ToLower = element.LabelText.ToLower Then
                    duplicateCount += 1
                End If
            Next

            ' An elementCount of 1 marks the first holder of a label, which keeps the bare label.
            ' An elementCount of 0 means the element was not found in the collection, and it also
            ' keeps the bare label.
            If elementCount > 1 Then
                candidate = candidate & "_" & elementCount.ToString
            End If
        End If

        Return candidate

    End Function

End Class

#End Region

#Region "saveActions"

''' <summary>
''' One action inside a SaveActions block; perform is required, so reading fails when an Action tag
''' lacks it, and fileName defaults to empty.
''' </summary>
Public Class cfgSaveAction
    Inherits ConfigurationElement

    <ConfigurationProperty("fileName", DefaultValue:="")> _
    Public Property FileName() As String
        Get
            Return Me("fileName")
        End Get
        Set(ByVal Value As String)
            Me("fileName") = Value
        End Set
    End Property

    <ConfigurationProperty("perform", DefaultValue:="", IsRequired:=True)> _
    Public Property Perform() As String
        Get
            Return Me("perform")
        End Get
        Set(ByVal Value As String)
            Me("perform") = Value
        End Set
    End Property

End Class

''' <summary>
''' A block of Action elements run for an option, plus nested AddWindows, RemoveWindows,
''' AddAnimations and RemoveAnimations lists that name window and animation definitions to add or
''' remove.
''' </summary>
<ConfigurationCollection(GetType(cfgSaveAction))> _
Public Class cfgSaveActions
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("AddWindows")> _
    Public ReadOnly Property AddWindows() As cfgWindowDefCollection
        Get
            Return Me("AddWindows")
        End Get
    End Property

    <ConfigurationProperty("RemoveWindows")> _
    Public ReadOnly Property RemoveWindows() As cfgWindowDefCollection
        Get
            Return Me("RemoveWindows")
        End Get
    End Property

    <ConfigurationProperty("AddAnimations")> _
    Public ReadOnly Property AddAnimations() As cfgAnimationDefCollection
        Get
            Return Me("AddAnimations")
        End Get
    End Property

    <ConfigurationProperty("RemoveAnimations")> _
    Public ReadOnly Property RemoveAnimations() As cfgAnimationDefCollection
        Get
            Return Me("RemoveAnimations")
        End Get
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to True when the attribute is absent; the value is only stored here and is read by
    ''' the code that consumes these settings.
    ''' </summary>
    <ConfigurationProperty("whenSelected", DefaultValue:=True)> _
    Public Property WhenSelected() As Boolean
        Get
            Return Me("whenSelected")
        End Get
        Set(ByVal Value As Boolean)
            Me("whenSelected") = Value
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgSaveAction
        Get
            Return TryCast(Me.BaseGet(index), cfgSaveAction)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Action"
        End Get
    End Property

    ''' <summary>
    ''' Each Action tag read becomes a fresh cfgSaveAction whose attributes are then filled from the
    ''' XML.
    ''' </summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgSaveAction
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Keyed by hash code, so no single attribute of an action has to be unique within the
        ' block.
        Return element.GetHashCode
    End Function

    Public Overloads Sub Add(ByVal element As cfgSaveAction)
        MyBase.BaseAdd(element)

    End Sub

End Class

''' <summary>
''' Holds the SaveActions blocks that appear directly inside an Option, one cfgSaveActions per block
''' and in file order.
''' </summary>
<ConfigurationCollection(GetType(cfgSaveActions))> _
Public Class cfgSaveActionsSets
    Inherits ConfigurationElementCollection

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgSaveActions
        Get
            Return TryCast(Me.BaseGet(index), cfgSaveActions)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgSaveActions
    End Function

    ''' <summary>
    ''' A new Guid is returned on every call, so no two blocks share a key and a repeated block is
    ''' never merged with an earlier one; looking a block up by key is not possible, only by index.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return Guid.NewGuid
    End Function

    Public Overloads Sub Add(ByVal element As cfgSaveActions)
        MyBase.BaseAdd(element)

    End Sub

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "SaveActions"
        End Get
    End Property

End Class


#End Region

#Region "groups"

''' <summary>
''' A named group that bundles options, field definitions, field sets, value edits, window,
''' animation and condition sets; name is required and serves as the group's key in
''' cfgGroupCollection.
''' </summary>
Public Class cfgGroup
    Inherits ConfigurationElement

    ''' <summary>
    ''' Set during deserialization and read through ShowFrameSpecified; it stays False for groups
    ''' built in code.
    ''' </summary>
    Private _showFrameSpecified As Boolean
    <ConfigurationProperty("name", _
        DefaultValue:="", IsKey:=True, IsRequired:=True)> _
    Public ReadOnly Property Name() As String
        Get
            Return MyBase.Item("name")
        End Get
    End Property

    ''' <summary>
    ''' The label is read-only here and defaults to empty; unlike cfgOption, it has no fallback to
    ''' another attribute.
    ''' </summary>
    <ConfigurationProperty("labelText", _
        DefaultValue:="", IsKey:=False, IsRequired:=False)> _
    Public ReadOnly Property LabelText() As String
        Get
            Return MyBase.Item("labelText")
        End Get
    End Property

    ''' <summary>
    ''' Has no declared default, so a missing showFrame attribute reads as False, just like an
    ''' explicit showFrame="false"; ShowFrameSpecified tells the two apart.
    ''' </summary>
    <ConfigurationProperty("showFrame")> _
    Public Property ShowFrame() As Boolean
        Get
            Return MyBase.Item("showFrame")
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Item("showFrame") = Value
        End Set
    End Property

    ''' <summary>
    ''' True only when the source XML carried a showFrame attribute, letting callers apply their own
    ''' default instead of False.
    ''' </summary>
    Public ReadOnly Property ShowFrameSpecified() As Boolean
        Get
            Return _showFrameSpecified
        End Get
    End Property

    <ConfigurationProperty("Options")> _
    Public ReadOnly Property Options() As cfgOptionCollection
        Get
            Return Me("Options")
        End Get
    End Property

    <ConfigurationProperty("FieldDefinitions")> _
    Public ReadOnly Property FieldDefinitions() As cfgFieldDefCollection
        Get
            Return Me("FieldDefinitions")
        End Get
    End Property

    <ConfigurationProperty("FieldSets")> _
    Public ReadOnly Property FieldSets() As cfgFieldSetCollection
        Get
            Return Me("FieldSets")
        End Get
    End Property

    <ConfigurationProperty("ValueEdits")> _
    Public ReadOnly Property ValueEdits() As cfgValueEdits
        Get
            Return Me("ValueEdits")
        End Get
    End Property

    <ConfigurationProperty("WindowSets")> _
    Public ReadOnly Property WindowSets() As cfgWindowSetCollection
        Get
            Return Me("WindowSets")
        End Get
    End Property

    <ConfigurationProperty("AnimationSets")> _
    Public ReadOnly Property AnimationSets() As cfgAnimationSetCollection
        Get
            Return Me("AnimationSets")
        End Get
    End Property

    <ConfigurationProperty("ConditionSets")> _
    Public ReadOnly Property ConditionSets() As cfgConditionSetCollection
        Get
            Return Me("ConditionSets")
        End Get
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    ''' <summary>
    ''' The attribute must be checked before calling the base method, because base deserialization
    ''' consumes the element from the reader. A presence check is used rather than the value, so
    ''' showFrame="false" still counts as specified.
    ''' </summary>
    Protected Overrides Sub DeserializeElement(ByVal reader As System.Xml.XmlReader, ByVal serializeCollectionKey As Boolean)
        If reader.GetAttribute("showFrame") Is Nothing Then
            _showFrameSpecified = False
        Else
            _showFrameSpecified = True
        End If

        MyBase.DeserializeElement(reader, serializeCollectionKey)
    End Sub
End Class

''' <summary>
''' Top-level list of Group elements; unlike most lists here, it is keyed by an attribute rather
''' than by hash code.
''' </summary>
<ConfigurationCollection(GetType(cfgGroup))> _
Public Class cfgGroupCollection
    Inherits ConfigurationElementCollection

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgGroup
        Get
            Return TryCast(MyBase.BaseGet(index), cfgGroup)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Group"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgGroup
    End Function

    ''' <summary>
    ''' Uses the group's name as its key, so groups are looked up and told apart by name; the name
    ''' must already be set when the element is added.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return DirectCast(element, cfgGroup).Name
    End Function

    Public Overloads Sub Add(ByVal element As cfgGroup)
        MyBase.BaseAdd(element)
    End Sub

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

End Class

#End Region

#Region "Conditional Select"

''' <summary>
''' One Select entry naming an option value through the required option attribute, optionally
''' pulling in a named condition set, with When conditions nested directly inside.
''' </summary>
Public Class cfgLoadSelectionChoice
    Inherits ConfigurationElement

    <ConfigurationProperty("option", DefaultValue:="", IsRequired:=True)> _
    Public Property [Option]() As String
        Get
            Return Me("option")
        End Get
        Set(ByVal Value As String)
            Me("option") = Value
        End Set
    End Property

    <ConfigurationProperty("includeConditionSet", DefaultValue:="")> _
    Public Property IncludeConditionSet() As String
        Get
            Return Me("includeConditionSet")
        End Get
        Set(ByVal Value As String)
            Me("includeConditionSet") = Value
        End Set
    End Property

    ''' <summary>
    ''' Unnamed default collection, so When elements sit directly inside the Select tag.
    ''' </summary>
    <ConfigurationProperty("", IsDefaultCollection:=True)> _
    Public ReadOnly Property SelectConditions() As cfgLoadSelectConditions
        Get
            Return Me("")
        End Get
    End Property

End Class

''' <summary>
''' The When conditions of a Select entry, keyed by hash code so that conditions need no distinct
''' name.
''' </summary>
<ConfigurationCollection(GetType(cfgCondition))> _
Public Class cfgLoadSelectConditions
    Inherits ConfigurationElementCollection

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgCondition
        Get
            Return TryCast(MyBase.BaseGet(index), cfgCondition)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "When"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgCondition
    End Function

    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return element.GetHashCode
    End Function

    Public Overloads Sub Add(ByVal element As cfgCondition)
        MyBase.BaseAdd(element)
    End Sub

End Class

''' <summary>
''' The LoadSelections block of an option list: Select entries keyed by their option value, plus one
''' nested Default element.
''' </summary>
<ConfigurationCollection(GetType(cfgLoadSelectionChoice))> _
Public Class cfgLoadSelectionChoices
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("Default")> _
    Public ReadOnly Property [Default]() As cfgDefaultSelect
        Get
            Return Me("Default")
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Select"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgLoadSelectionChoice
    End Function

    ''' <summary>
    ''' The option attribute is the key, so each option value gets one Select entry in the map.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return DirectCast(element, cfgLoadSelectionChoice).Option
    End Function

    Public Overloads Sub Add(ByVal element As cfgLoadSelectionChoice)
        MyBase.BaseAdd(element)
    End Sub

End Class

#End Region

#Region "valueEdits"

''' <summary>
''' Wraps the Records list of a group together with an extraInfo attribute.
''' </summary>
Public Class cfgValueEdits
    Inherits ConfigurationElement

    <ConfigurationProperty("Records")> _
    Public ReadOnly Property Records() As cfgValueRecordCollection
        Get
            Return Me("Records")
        End Get
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

End Class

''' <summary>
''' A list of Edit elements read as cfgBaseField and keyed by each field's Name.
''' </summary>
<ConfigurationCollection(GetType(cfgBaseField))> _
Public Class cfgValueEditCollection
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgBaseField
        Get
            Return TryCast(MyBase.BaseGet(index), cfgBaseField)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As System.Configuration.ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Edit"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgBaseField
    End Function

    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return DirectCast(element, cfgBaseField).Name
    End Function

    Overloads Sub Add(ByVal element As cfgBaseField)
        MyBase.BaseAdd(element)
    End Sub

End Class

''' <summary>
''' The Record list inside ValueEdits; its own srcFile attribute sits beside the per-record srcFile,
''' and records are keyed by hash code since record names are optional.
''' </summary>
<ConfigurationCollection(GetType(cfgValueRecord))> _
Public Class cfgValueRecordCollection
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("srcFile", DefaultValue:="")> _
    Public Property SrcFile() As String
        Get
            Return Me("srcFile")
        End Get
        Set(ByVal Value As String)
            Me("srcFile") = Value
        End Set
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgValueRecord
        Get
            Return TryCast(MyBase.BaseGet(index), cfgValueRecord)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As System.Configuration.ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Record"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgValueRecord
    End Function

    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return element.GetHashCode
    End Function

    Overloads Sub Add(ByVal element As cfgValueRecord)
        MyBase.BaseAdd(element)
    End Sub

End Class

''' <summary>
''' A value record built on cfgFieldSet. It reads values through srcXPath, optionally from srcFile,
''' and carries its own Fields list and SaveActions block.
''' </summary>
Public Class cfgValueRecord
    Inherits cfgFieldSet

    ''' <summary>
    ''' Overrides the inherited name so that it is neither required nor a key, allowing records to
    ''' be written without a name.
    ''' </summary>
    <ConfigurationProperty("name", _
        IsRequired:=False, IsKey:=False)> _
    Public Overrides Property Name() As String
        Get
            Return MyBase.Item("name")
        End Get
        Set(ByVal Value As String)
            MyBase.Item("name") = Value
        End Set
    End Property

    <ConfigurationProperty("labelText", _
        IsRequired:=False, IsKey:=False)> _
    Public Property LabelText() As String
        Get
            Return MyBase.Item("labelText")
        End Get
        Set(ByVal Value As String)
            MyBase.Item("labelText") = Value
        End Set
    End Property

    <ConfigurationProperty("srcFile", DefaultValue:="")> _
    Public Property SrcFile() As String
        Get
            Return Me("srcFile")
        End Get
        Set(ByVal Value As String)
            Me("srcFile") = Value
        End Set
    End Property

    ''' <summary>
    ''' Required, so a Record without srcXPath fails when the section is read even though the
    ''' declared default is empty.
    ''' </summary>
    <ConfigurationProperty("srcXPath", DefaultValue:="", IsRequired:=True)> _
    Public Property SrcXPath() As String
        Get
            Return Me("srcXPath")
        End Get
        Set(ByVal Value As String)
            Me("srcXPath") = Value
        End Set
    End Property

    <ConfigurationProperty("Fields")> _
    Public ReadOnly Property Fields() As cfgValueRecordFieldCollection
        Get
            Return Me("Fields")
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other child elements, this one is settable, so code can swap a record's whole
    ''' SaveActions block.
    ''' </summary>
    <ConfigurationProperty("SaveActions")> _
    Public Property SaveActions() As cfgSaveActions
        Get
            Return Me("SaveActions")
        End Get
        Set(ByVal value As cfgSaveActions)
            Me("SaveActions") = value
        End Set
    End Property

End Class

''' <summary>
''' The Field elements of a record, read as cfgBaseField and keyed by Name; the fieldSet attribute
''' is kept as plain text and is not resolved here.
''' </summary>
<ConfigurationCollection(GetType(cfgBaseField))> _
Public Class cfgValueRecordFieldCollection
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    <ConfigurationProperty("fieldSet")> _
    Public Property FieldSet() As String
        Get
            Return Me("fieldSet")
        End Get
        Set(ByVal Value As String)
            Me("fieldSet") = Value
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As cfgBaseField
        Get
            Return TryCast(MyBase.BaseGet(index), cfgBaseField)
        End Get
    End Property

    Public Overrides ReadOnly Property CollectionType() As System.Configuration.ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "Field"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New cfgBaseField
    End Function

    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return DirectCast(element, cfgBaseField).Name
    End Function

    Overloads Sub Add(ByVal element As cfgBaseField)
        MyBase.BaseAdd(element)
    End Sub

End Class

#End Region

#Region "windowSets"

''' <summary>
''' A named set of window definitions, read from window child elements, that cfgWindowSetCollection
''' files under its required name.
''' </summary>
<ConfigurationCollection(GetType(cfgWindowDefinition))> _
Public Class cfgWindowSet
    Inherits ConfigurationElementCollection

    ''' <summary>
    ''' Overridable so that cfgWindowDefCollection can drop the required flag while reusing the rest
    ''' of the set's behavior.
    ''' </summary>
    <ConfigurationProperty("name", IsRequired:=True, DefaultValue:="")> _
    Public Overridable Property Name() As String
        Get
            Return MyBase.Item("name")
        End Get
        Set(ByVal value As String)
            MyBase.Item("name") = value
        End Set
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "window"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgWindowDefinition
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return element.GetHashCode
    End Function


    Public Overloads Sub Add(ByVal element As cfgWindowDefinition)
        MyBase.BaseAdd(element)
    End Sub

End Class

''' <summary>
''' The WindowSets list of a group, keyed by each set's name.
''' </summary>
<ConfigurationCollection(GetType(cfgWindowSet))> _
Public Class cfgWindowSetCollection
    Inherits ConfigurationElementCollection

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property


    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "WindowSet"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgWindowSet
    End Function

    ''' <summary>
    ''' A window set whose name is still empty at the time it is added gets an empty key.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return DirectCast(element, cfgWindowSet).Name
    End Function


    Public Overloads Sub Add(ByVal element As cfgWindowSet)
        MyBase.BaseAdd(element)
    End Sub

End Class

''' <summary>
''' A window list used inside save actions. It reuses cfgWindowSet but makes name optional and adds
''' includeWindowSet to pull in a named set.
''' </summary>
<ConfigurationCollection(GetType(cfgWindowDefinition))> _
Public Class cfgWindowDefCollection
    Inherits cfgWindowSet

    <ConfigurationProperty("name", IsRequired:=False, DefaultValue:="")> _
    Public Overrides Property Name() As String
        Get
            Return Me("name")
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    <ConfigurationProperty("includeWindowSet", DefaultValue:="")> _
    Public Property IncludeWindowSet() As String
        Get
            Return Me("includeWindowSet")
        End Get
        Set(ByVal value As String)
            Me("includeWindowSet") = value
        End Set
    End Property

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "window"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgWindowDefinition
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return element.GetHashCode
    End Function


End Class

''' <summary>
''' Describes one window by its section name, section directory, window file and index file; the
''' section name and window file are required attributes.
''' </summary>
Public Class cfgWindowDefinition
    Inherits ConfigurationElement

    ''' <summary>
    ''' Seeds the same values as the declared defaults, with empty strings for the two required
    ''' attributes; attributes read from XML then replace these values.
    ''' </summary>
    Public Sub New()
        IndexFileName = "index.xml"
        WindowSectionName = ""
        WindowSectionDirectory = "Xml"
        WindowFileName = ""
    End Sub

    <ConfigurationProperty("indexFileName", IsRequired:=False, _
        DefaultValue:="index.xml")> _
    Public Property IndexFileName() As String
        Get
            Return Me("indexFileName")
        End Get
        Set(ByVal Value As String)
            Me("indexFileName") = Value
        End Set
    End Property


    <ConfigurationProperty("windowSectionName", IsRequired:=True)> _
    Public Property WindowSectionName() As String
        Get
            Return Me("windowSectionName")
        End Get
        Set(ByVal Value As String)
            Me("windowSectionName") = Value
        End Set
    End Property


    <ConfigurationProperty("windowSectionDirectory", IsRequired:=False, _
         DefaultValue:="Xml")> _
    Public Property WindowSectionDirectory() As String
        Get
            Return Me("windowSectionDirectory")
        End Get
        Set(ByVal Value As String)
            Me("windowSectionDirectory") = Value
        End Set
    End Property


    <ConfigurationProperty("windowFileName", IsRequired:=True)> _
    Public Property WindowFileName() As String
        Get
            Return Me("windowFileName")
        End Get
        Set(ByVal Value As String)
            Me("windowFileName") = Value
        End Set
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return Me("extraInfo")
        End Get
        Set(ByVal Value As String)
            Me("extraInfo") = Value
        End Set
    End Property

End Class


#End Region
