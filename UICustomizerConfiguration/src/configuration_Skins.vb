' Maps an XML skin and UI configuration section onto typed objects through System.Configuration,
' so the rest of the program reads attributes as properties instead of parsing markup. Each
' collection class tells the runtime three things: the tag name of its children (ElementName), how
' to build one child (CreateNewElement), and how to key it (GetElementKey). Every collection is a
' BasicMap, so children appear as bare repeated tags with no add, remove or clear wrappers.
' Animation definitions and conditions have no key attribute and are keyed by their hash code,
' while sets, fields, categories and files are keyed by their name or path. After loading,
' categories get a label filled in from their display text or name.
Imports System.Configuration

''' <summary>Collection of animation definitions</summary>
<ConfigurationCollection(GetType(cfgAnimationDefinition))> _
Public Class cfgAnimationDefCollection
    Inherits cfgAnimationSet

    ''' <summary>Name (or other key) for this set (optional)</summary>
    <ConfigurationProperty("name", DefaultValue:="", IsRequired:=False)> _
    Public Overrides Property Name() As String
        Get
            ' Overrides the base Name with IsRequired set to False, so a collection of this type
            ' may carry no name at all, while a plain cfgAnimationSet needs one. ExtraInfo and Add
            ' are inherited from cfgAnimationSet.
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    ''' <summary>Include additional information from another Animation Set</summary>
    <ConfigurationProperty("includeAnimationSet", DefaultValue:="")> _
    Public Property IncludeAnimationSet() As String
        Get
            ' Only stores the name of another set. Nothing in this class looks that set up or
            ' merges its definitions, and an empty value is the default.
            Return CStr(Me("includeAnimationSet"))
        End Get
        Set(ByVal value As String)
            Me("includeAnimationSet") = value
        End Set
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            ' As a BasicMap, each child is written directly as its own AnimationDefinition tag
            ' rather than inside add or remove wrappers.
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' Matches the tag name used by cfgAnimationSet, so both classes read the same markup.
            Return "AnimationDefinition"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        ' The runtime calls this once per child tag it meets, then fills the new object's
        ' properties from that tag's attributes.
        Return New cfgAnimationDefinition
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey( _
        ByVal element As ConfigurationElement) As Object
        ' cfgAnimationDefinition declares no IsKey attribute, so the element's own hash code
        ' serves as its key instead of any single attribute.
        Return element.GetHashCode
    End Function

End Class

''' <summary>Animation definition</summary>
Public Class cfgAnimationDefinition
    Inherits ConfigurationElement

    ''' <summary>The skinInfo.xml file (optional - defaults to SkinInfo.xml)</summary>
    <ConfigurationProperty("skinFileName", DefaultValue:="SkinInfo.xml", IsRequired:=False)> _
    Public Property SkinFileName() As String
        Get
            ' When the attribute is omitted, the declared default SkinInfo.xml is returned, not an
            ' empty string.
            Return CStr(Me("skinFileName"))
        End Get
        Set(ByVal value As String)
            Me("skinFileName") = value
        End Set
    End Property

    ''' <summary>Directory containing the file (optional - defaults to Textures)</summary>
    <ConfigurationProperty("directory", DefaultValue:="Textures", IsRequired:=False)> _
    Public Property Directory() As String
        Get
            ' Defaults to Textures when absent. It is kept separate from SkinFileName, so the two
            ' combine into a location only where a caller joins them.
            Return CStr(Me("directory"))
        End Get
        Set(ByVal value As String)
            Me("directory") = value
        End Set
    End Property

    ''' <summary>Animation fileName (required)</summary>
    <ConfigurationProperty("fileName", IsRequired:=True)> _
    Public Property FileName() As String
        Get
            ' Required: a definition tag without a fileName attribute fails to load with a
            ' configuration error, instead of reading back as empty.
            Return CStr(Me("fileName"))
        End Get
        Set(ByVal value As String)
            Me("fileName") = value
        End Set
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

End Class

''' <summary>Base collection of animation definitions</summary>
<ConfigurationCollection(GetType(cfgAnimationDefinition))> _
Public Class cfgAnimationSet
    Inherits ConfigurationElementCollection

    ''' <summary>Name (or other key) for this set (required)</summary>
    <ConfigurationProperty("name", IsRequired:=True, DefaultValue:="")> _
    Public Overridable Property Name() As String
        Get
            ' Required, and it is also the lookup key that cfgAnimationSetCollection uses for this
            ' set. Sets within one collection therefore need distinct names to be told apart.
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            ' BasicMap layout again: definitions sit as bare child tags inside the set's own tag.
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "AnimationDefinition"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        ' Each AnimationDefinition child becomes a cfgAnimationDefinition, whose required fileName
        ' is then checked as it loads.
        Return New cfgAnimationDefinition
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey( _
        ByVal element As ConfigurationElement) As Object
        ' Keys on the hash code because a definition has no key attribute of its own.
        Return element.GetHashCode
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgAnimationDefinition)
        ' Wraps the protected BaseAdd. Because the parameter type is narrowed, passing anything
        ' other than a definition is rejected at compile time.
        BaseAdd(element)
    End Sub

End Class

''' <summary>Collection of animation sets</summary>
<ConfigurationCollection(GetType(cfgAnimationSet))> _
Public Class cfgAnimationSetCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' Each AnimationSet tag becomes a cfgAnimationSet, whose own children are
            ' AnimationDefinition tags. That gives two levels of nesting under this collection.
            Return "AnimationSet"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        ' Always builds the base cfgAnimationSet, so sets read from markup through this collection
        ' have a required name.
        Return New cfgAnimationSet
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey( _
        ByVal element As ConfigurationElement) As Object
        ' The CType succeeds for cfgAnimationSet and for its subclass cfgAnimationDefCollection,
        ' and throws InvalidCastException for any other element type.
        Return CType(element, cfgAnimationSet).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgAnimationSet)
        BaseAdd(element)
    End Sub

End Class

'''<summary>Base Field</summary>
Public Class cfgBaseField
    Inherits cfgFieldDefinition

    ''' <summary>Field Definition</summary>
    <ConfigurationProperty("fieldDef", DefaultValue:="")> Public Property FieldDef() As String
        Get
            ' Adds these two string attributes on top of everything inherited from
            ' cfgFieldDefinition, including its name key, value range and XPath settings.
            Return CStr(Me("fieldDef"))
        End Get
        Set(ByVal value As String)
            Me("fieldDef") = value
        End Set
    End Property

    ''' <summary>Source File</summary>
    <ConfigurationProperty("srcFile", DefaultValue:="")> Public Property SrcFile() As String
        Get
            Return CStr(Me("srcFile"))
        End Get
        Set(ByVal value As String)
            Me("srcFile") = value
        End Set
    End Property
End Class

''' <summary>
''' Holds Field tags keyed by their inherited name. It is the default collection of cfgFieldSet, so
''' these tags sit directly inside a FieldSet tag.
''' </summary>
<ConfigurationCollection(GetType(cfgBaseField))> Public Class cfgBaseFieldCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            ' MyBase.Item is needed because the Default Item(Integer) below shadows the string
            ' indexer. Me("extraInfo") would bind to the integer overload instead of the attribute
            ' lookup.
            Return CStr(MyBase.Item("extraInfo"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("extraInfo") = value
        End Set
    End Property

    ''' <summary>Access by index!</summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As cfgBaseField
        Get
            ' TryCast yields Nothing instead of throwing if the entry at that position is not a
            ' cfgBaseField.
            Return TryCast(BaseGet(index), cfgBaseField)
        End Get
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' Children must be written as Field tags; any other tag name inside this collection is
            ' not read as a field.
            Return "Field"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgBaseField()
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Uses the Name inherited from cfgFieldDefinition, which that class marks as IsKey and
        ' required.
        Return CType(element, cfgBaseField).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgBaseField)
        BaseAdd(element)
    End Sub

End Class

''' <summary>View Category</summary>
Public Class cfgCategory
    Inherits ConfigurationElement

    ''' <summary>Name of the category</summary>
    <ConfigurationProperty("name", DefaultValue:="", IsKey:=True, IsRequired:=True)> _
    Public ReadOnly Property Name As String
        Get
            ' Read-only, so the name comes only from the markup's name attribute. Because it is
            ' the collection key, no setter exists to change it after loading.
            Return CStr(Me.Item("name"))
        End Get
    End Property

    ''' <summary>Alternate display name for the category</summary>
    <ConfigurationProperty("displayText", DefaultValue:="", IsKey:=False, IsRequired:=False)> _
    Public Property DisplayText() As String
        Get
            ' May be empty. cfgCategoryCollection then uses this value as the fallback for
            ' LabelText when no labelText was given.
            Return CStr(Me.Item("displayText"))
        End Get
        Set(ByVal value As String)
            Me.Item("displayText") = value
        End Set
    End Property

    ''' <summary>Drawbox text</summary>
    <ConfigurationProperty("labelText", DefaultValue:="", IsKey:=False, IsRequired:=False)> _
    Public Property LabelText() As String
        Get
            ' Empty here is filled after loading by cfgCategoryCollection, first from DisplayText
            ' and then from Name.
            Return CStr(Me.Item("labelText"))
        End Get
        Set(ByVal value As String)
            Me.Item("labelText") = value
        End Set
    End Property

    ''' <summary>Category can be nested within another category</summary>
    <ConfigurationProperty("parentCategory", DefaultValue:="", IsKey:=False, IsRequired:=False)> _
    Public Property ParentCategory As String
        Get
            ' Only stores a parent category's name. Nothing here checks that it names an existing
            ' category or that the nesting has no cycle.
            Return CStr(Me.Item("parentCategory"))
        End Get
        Set(ByVal value As String)
            Me.Item("parentCategory") = value
        End Set
    End Property

    ''' <summary>Flag to determine if we start expanded or collapsed?</summary>
    <ConfigurationProperty("startExpanded", DefaultValue:=True, IsKey:=False, IsRequired:=False)> _
    Public Property StartExpanded As Boolean
        Get
            ' When the attribute is absent the default True applies, so categories start expanded
            ' unless told otherwise.
            Return CBool(Me.Item("startExpanded"))
        End Get
        Set(ByVal value As Boolean)
            Me.Item("startExpanded") = value
        End Set
    End Property

    ''' <summary>We are a codified collection.</summary>
    <ConfigurationProperty("", IsDefaultCollection:=True)> _
    Public ReadOnly Property Groups() As cfgGroupCollection
        Get
            ' Declared as the default collection under an empty property name, so group tags are
            ' written directly inside the Category tag with no wrapping element.
            Return CType(Me(""), cfgGroupCollection)
        End Get
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

End Class

<ConfigurationCollection(GetType(cfgCategory))> _
Public Class cfgCategoryCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Process finished collection</summary>
    Protected Overrides Sub PostDeserialize()
        ' The runtime calls this after the whole collection has been read. Each category with no
        ' labelText then gets one, so readers of LabelText never see an empty value from markup.
        For Each cat As cfgCategory In Me
            ' Example: a Category tag with only name="Colors" ends with LabelText "Colors". If it
            ' also has displayText="Color Options", LabelText becomes "Color Options". An explicit
            ' labelText is left untouched.
            If String.IsNullOrEmpty(cat.LabelText) Then
                If String.IsNullOrEmpty(cat.DisplayText) Then
                    cat.LabelText = cat.Name
                Else
                    cat.LabelText = cat.DisplayText
                End If
            End If
        Next
    End Sub

    ''' <summary>Access by index!</summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As cfgCategory
        Get
            ' Positional access; TryCast returns Nothing rather than throwing if the stored entry
            ' is not a cfgCategory.
            Return TryCast(BaseGet(index), cfgCategory)
        End Get
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' Child tags must be named Category to be read into this collection.
            Return "Category"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgCategory()
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Keys each category by its read-only name, so a ParentCategory value is meant to match
        ' one of these keys.
        Return CType(element, cfgCategory).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Overloads Sub Add(ByVal element As cfgCategory)
        ' Applies the same LabelText fallback as PostDeserialize, so categories added in code end
        ' up labelled just like those read from markup.
        If String.IsNullOrEmpty(element.LabelText) Then
            If String.IsNullOrEmpty(element.DisplayText) Then
                element.LabelText = element.Name
            Else
                element.LabelText = element.DisplayText
            End If
        End If

        ' The label is settled before the element is stored, so it is already filled when the
        ' category is read back from the collection.
        BaseAdd(element)
    End Sub

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            ' Goes through MyBase because the Integer Item indexer above shadows the string-keyed
            ' attribute lookup.
            Return CStr(MyBase.Item("extraInfo"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("extraInfo") = value
        End Set
    End Property

End Class

''' <summary>Condition Sets</summary>
Public Class cfgCondition
    Inherits ConfigurationElement

    ''' <summary>fileName to test</summary>
    <ConfigurationProperty("fileName", DefaultValue:="")> Public Property FileName() As String
        Get
            ' Holds five plain string attributes, each defaulting to empty. This class only stores
            ' them and does not evaluate any of them.
            Return CStr(Me("fileName"))
        End Get
        Set(ByVal value As String)
            Me("fileName") = value
        End Set
    End Property

    ''' <summary>isTrue?</summary>
    <ConfigurationProperty("isTrue", DefaultValue:="")> Public Property IsTrue() As String
        Get
            Return CStr(Me("isTrue"))
        End Get
        Set(ByVal value As String)
            Me("isTrue") = value
        End Set
    End Property

    ''' <summary>isFalse</summary>
    <ConfigurationProperty("isFalse", DefaultValue:="")> Public Property IsFalse() As String
        Get
            Return CStr(Me("isFalse"))
        End Get
        Set(ByVal value As String)
            Me("isFalse") = value
        End Set
    End Property

    ''' <summary>Exists</summary>
    <ConfigurationProperty("exists", DefaultValue:="")> Public Property Exists() As String
        Get
            Return CStr(Me("exists"))
        End Get
        Set(ByVal value As String)
            Me("exists") = value
        End Set
    End Property

    ''' <summary>Not exists</summary>
    <ConfigurationProperty("notExists", DefaultValue:="")> Public Property NotExists() As String
        Get
            Return CStr(Me("notExists"))
        End Get
        Set(ByVal value As String)
            Me("notExists") = value
        End Set
    End Property

End Class

''' <summary>
''' A named group of When tags. Because it is keyed by hash code, several When tags in one set need
''' no name of their own.
''' </summary>
<ConfigurationCollection(GetType(cfgCondition))> _
Public Class cfgConditionSet
    Inherits ConfigurationElementCollection

    ''' <summary>Name (or other key) for this set (required)</summary>
    <ConfigurationProperty("name", IsRequired:=True, DefaultValue:="")> _
    Public Overridable Property Name() As String
        Get
            ' Required, and used by cfgConditionSetCollection as the key for the whole set.
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' Each condition inside a set is written as a When tag.
            Return "When"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgCondition
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey( _
        ByVal element As ConfigurationElement) As Object
        ' cfgCondition has no key attribute, so its hash code serves as the key.
        Return element.GetHashCode
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgCondition)
        BaseAdd(element)
    End Sub

End Class

''' <summary>Collection of condition sets</summary>
<ConfigurationCollection(GetType(cfgConditionSet))> _
Public Class cfgConditionSetCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' ConditionSet tags each become a cfgConditionSet holding their When children.
            Return "ConditionSet"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgConditionSet
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey( _
        ByVal element As ConfigurationElement) As Object
        ' CType throws InvalidCastException for any element that is not a cfgConditionSet.
        ' CreateNewElement and Add only supply that type.
        Return CType(element, cfgConditionSet).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgConditionSet)
        BaseAdd(element)
    End Sub
End Class

''' <summary>Default selected value</summary>
Public Class cfgDefaultSelect
    Inherits ConfigurationElement

    ''' <summary>Option name (required)</summary>
    <ConfigurationProperty("option", DefaultValue:="", IsRequired:=True)> _
    Public Property [Option]() As String
        Get
            ' Brackets are needed because Option is a Visual Basic keyword. IsRequired means the
            ' option attribute must be present in the markup even though an empty default is
            ' declared.
            Return CStr(Me("option"))
        End Get
        Set(ByVal value As String)
            Me("option") = value
        End Set
    End Property
End Class

''' <summary>
''' Holds FieldDef tags keyed by name, for definitions that are not grouped into a FieldSet.
''' </summary>
<ConfigurationCollection(GetType(cfgFieldDefinition))> Public Class cfgFieldDefCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Access by index!</summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As cfgFieldDefinition
        Get
            ' TryCast gives Nothing instead of an exception when the entry is not a
            ' cfgFieldDefinition.
            Return TryCast(BaseGet(index), cfgFieldDefinition)
        End Get
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "FieldDef"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgFieldDefinition()
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Keys on Name, which cfgFieldDefinition marks as IsKey and required.
        Return CType(element, cfgFieldDefinition).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgFieldDefinition)
        BaseAdd(element)
    End Sub

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            ' MyBase.Item reaches the attribute lookup that the Default Item(Integer) property
            ' hides.
            Return CStr(MyBase.Item("extraInfo"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("extraInfo") = value
        End Set
    End Property

End Class

''' <summary>Base Field Definitions</summary>
Public Class cfgFieldDefinition
    Inherits ConfigurationElement

    ''' <summary>Name (or other key) for this field (required)</summary>
    <ConfigurationProperty("name", DefaultValue:="", IsKey:=True, IsRequired:=True)> _
    Public Property Name() As String
        Get
            ' Serves as the key in both cfgFieldDefCollection and cfgBaseFieldCollection, since
            ' cfgBaseField inherits it.
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    ''' <summary>Text to display in the label (optional)</summary>
    <ConfigurationProperty("labelText")> _
    Public Property LabelText() As String
        Get
            ' Unlike the other string attributes, this one declares no DefaultValue.
            Return CStr(Me("labelText"))
        End Get
        Set(ByVal value As String)
            Me("labelText") = value
        End Set
    End Property

    ''' <summary>Minimum allowed value</summary>
    <ConfigurationProperty("minValue", DefaultValue:=Integer.MinValue)> Public Property MinValue() As Integer
        Get
            ' With no minValue attribute the lower bound is Integer.MinValue. Together with
            ' maxValue's default of Integer.MaxValue, an unbounded field spans the full Integer
            ' range, so these defaults set no limit.
            Return CInt(Me("minValue"))
        End Get
        Set(ByVal value As Integer)
            Me("minValue") = value
        End Set
    End Property

    ''' <summary>Maximum allowed value</summary>
    <ConfigurationProperty("maxValue", DefaultValue:=Integer.MaxValue)> Public Property MaxValue() As Integer
        Get
            Return CInt(Me("maxValue"))
        End Get
        Set(ByVal value As Integer)
            Me("maxValue") = value
        End Set
    End Property

    ''' <summary>Character length of longest item</summary>
    <ConfigurationProperty("charDisplayWidth", DefaultValue:=0)> Public Property CharDisplayWidth() As Integer
        Get
            ' Defaults to 0 when the attribute is absent.
            Return CInt(Me("charDisplayWidth"))
        End Get
        Set(ByVal value As Integer)
            Me("charDisplayWidth") = value
        End Set
    End Property

    ''' <summary>Load translate code</summary>
    <ConfigurationProperty("loadValue", DefaultValue:="")> _
    Public Property LoadValue() As String
        Get
            ' Stored as text only; this class neither parses nor runs it.
            Return CStr(Me("loadValue"))
        End Get
        Set(ByVal value As String)
            Me("loadValue") = value
        End Set
    End Property

    ''' <summary>Save translate code</summary>
    <ConfigurationProperty("saveValue", DefaultValue:="")> _
    Public Property SaveValue() As String
        Get
            Return CStr(Me("saveValue"))
        End Get
        Set(ByVal value As String)
            Me("saveValue") = value
        End Set
    End Property

    ''' <summary>XPath to node that contains value</summary>
    <ConfigurationProperty("srcXPath", DefaultValue:="")> _
    Public Property SrcXPath() As String
        Get
            ' Only the XPath string is stored here; no document is queried in this class.
            Return CStr(Me("srcXPath"))
        End Get
        Set(ByVal value As String)
            Me("srcXPath") = value
        End Set
    End Property

    ''' <summary>Alternate attribute to pull</summary>
    <ConfigurationProperty("srcAttrib", DefaultValue:="")> _
    Public Property SrcAttrib() As String
        Get
            Return CStr(Me("srcAttrib"))
        End Get
        Set(ByVal value As String)
            Me("srcAttrib") = value
        End Set
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property
End Class

''' <summary>Field sets to build for the field definitions</summary>
Public Class cfgFieldSet
    Inherits ConfigurationElement

    ''' <summary>Name of the field definition</summary>
    <ConfigurationProperty("name", DefaultValue:="", IsKey:=True, IsRequired:=True)> _
    Public Overridable Property Name() As String
        Get
            ' Key for cfgFieldSetCollection. It is Overridable, so subclasses may redeclare it.
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    ''' <summary>We are a codified collection.</summary>
    <ConfigurationProperty("", IsDefaultCollection:=True)> Public ReadOnly Property Fields() As cfgBaseFieldCollection
        Get
            ' Default collection: Field tags go straight inside the FieldSet tag, for example a
            ' FieldSet named x wrapping Field tags named a and b.
            Return CType(Me(""), cfgBaseFieldCollection)
        End Get
    End Property

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property
End Class

''' <summary>Field set collection</summary>
<ConfigurationCollection(GetType(cfgFieldSet))> Public Class cfgFieldSetCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Access by index!</summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As cfgFieldSet
        Get
            ' Positional access that returns Nothing for an entry of the wrong type.
            Return TryCast(BaseGet(index), cfgFieldSet)
        End Get
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' FieldSet tags each become a cfgFieldSet whose Field children fill its Fields
            ' collection.
            Return "FieldSet"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgFieldSet()
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return CType(element, cfgFieldSet).Name
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgFieldSet)
        BaseAdd(element)
    End Sub

    ''' <summary>Extra information (optional)</summary>
    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
    Public Property ExtraInfo() As String
        Get
            ' MyBase.Item bypasses the shadowing integer indexer so the string attribute name
            ' resolves.
            Return CStr(MyBase.Item("extraInfo"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("extraInfo") = value
        End Set
    End Property

End Class

''' <summary>File to act on</summary>
Public Class cfgFile
    Inherits ConfigurationElement

    ''' <summary>Path to the target</summary>
    <ConfigurationProperty("path", DefaultValue:="", IsKey:=True, IsRequired:=True)> _
    Public Overridable Property Path() As String
        Get
            ' Path is both required and the collection key, so it identifies each file entry.
            Return CStr(Me("path"))
        End Get
        Set(ByVal value As String)
            Me("path") = value
        End Set
    End Property

    ''' <summary>Is the file required?</summary>
    <ConfigurationProperty("required", DefaultValue:=False)> _
    Public Overridable Property Required() As Boolean
        Get
            ' Defaults to False, so a file is treated as optional unless required="true" is given.
            Return CBool(Me("required"))
        End Get
        Set(ByVal value As Boolean)
            Me("required") = value
        End Set
    End Property

End Class

<ConfigurationCollection(GetType(cfgFile))> Public Class cfgFileCollection
    Inherits ConfigurationElementCollection

    ''' <summary>Access by index!</summary>
    Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As cfgFile
        Get
            Return TryCast(BaseGet(index), cfgFile)
        End Get
    End Property

    ''' <summary>We are a basic map</summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.BasicMap
        End Get
    End Property

    ''' <summary>Our element name</summary>
    Protected Overrides ReadOnly Property ElementName() As String
        Get
            ' The tag name is lowercase file, unlike the capitalised names in the other
            ' collections. XML tag names are case-sensitive, so File would not match.
            Return "file"
        End Get
    End Property

    ''' <summary>Create a new object</summary>
    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New cfgFile()
    End Function

    ''' <summary>Find the key</summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Keys each file by its path.
        Return CType(element, cfgFile).Path
    End Function

    ''' <summary>Expose our base Add as something easier to read</summary>
    Public Sub Add(ByVal element As cfgFile)
        BaseAdd(element)
    End Sub

End Class
