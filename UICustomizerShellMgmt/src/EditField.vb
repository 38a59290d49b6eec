' Binds one editable value to an XML node: either the node's inner text or one of its attributes,
' chosen by SrcAttrib. Setting DataNode reads the source into Value, ParseLoadValue produces the
' value to show (optionally through the LoadValue expression), and Save writes Value back
' (optionally through the SaveValue expression). Settings come from a cfgBaseField, and any gaps
' are filled from a named FieldDefinition of the parent OptionGroup at the end of construction.
Imports System.Xml
Imports UICustomizer.Diagnostics
Imports UICustomizer.Configuration

Public Class EditField
	Inherits DexDataElementWithRecord(Of EditField)

	Private _fieldDefName As String

	Private _dataNode As xmlNode
	Private _srcFile As String
	Private _name As String
	Private _labelText As String
	Private _srcXPath As String
	Private _srcAttrib As String
	Private _minValue As Int32
	Private _maxValue As Int32
	Private _charDisplayWidth As Int32
	Private _loadValue As String
	Private _saveValue As String
	Private _extraInfo As String
	Private _value As String

	''' <summary>
	''' Cached by GetSrcValue and reused by Save, so Save writes to whichever attribute was last
	''' read; it stays Nothing until a node with a matching attribute has been read.
	''' </summary>
	Private attrib As xmlAttribute

	Protected _parentGroup As OptionGroup

	Public Sub New(ByVal parent As Object, ByVal parentGroup As OptionGroup, ByVal configField As cfgBaseField)
		MyBase.New(parent)

		_parentGroup = parentGroup

		_dataNode = Nothing
		_value = ""

		With configField
			_name = .Name
			_labelText = OptionsManager.ParseAcceleratorKey(.LabelText)
			_srcAttrib = .SrcAttrib
			_srcXPath = .SrcXPath
			_extraInfo = .ExtraInfo
			_loadValue = .LoadValue
			_saveValue = .SaveValue
			_fieldDefName = configField.FieldDef
			_srcFile = configField.SrcFile

			_minValue = .MinValue
			_maxValue = .MaxValue
			_charDisplayWidth = .CharDisplayWidth
		End With

		' Runs after all configured values are copied, so the field's own settings take precedence
		' over the definition. LoadFieldDef is Overridable, so an override runs before a derived
		' class's constructor body.
		LoadFieldDef(_fieldDefName)

	End Sub

	Friend Overrides Sub Destroy()
		MyBase.Destroy()
		_dataNode = Nothing
		_parentGroup = Nothing
	End Sub

	Protected Overrides ReadOnly Property HostObject() As EditField
		Get
			Return Me
		End Get
	End Property

	Protected ReadOnly Property ParentGroup() As OptionGroup
		Get
			Return _parentGroup
		End Get
	End Property

	Public Property Value() As String
		Get
			Return _value
		End Get
		Set(ByVal value As String)
			_value = value
		End Set
	End Property

	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal Value As String)
			_name = Value
		End Set
	End Property

	Public Property LabelText() As String
		Get
			Return _labelText
		End Get
		Set(ByVal Value As String)
			_labelText = Value
		End Set
	End Property

	Public Property MinValue() As Int32
		Get
			Return _minValue
		End Get
		Set(ByVal Value As Int32)
			_minValue = Value
		End Set
	End Property

	Public Property MaxValue() As Int32
		Get
			Return _maxValue
		End Get
		Set(ByVal Value As Int32)
			_maxValue = Value
		End Set
	End Property

	Public Property CharDisplayWidth() As Int32
		Get
			Return _charDisplayWidth
		End Get
		Set(ByVal Value As Int32)
			_charDisplayWidth = Value
		End Set
	End Property

	Public Property LoadValue() As String
		Get
			Return _loadValue
		End Get
		Set(ByVal Value As String)
			_loadValue = Value
		End Set
	End Property

	Public Property SaveValue() As String
		Get
			Return _saveValue
		End Get
		Set(ByVal Value As String)
			_saveValue = Value
		End Set
	End Property

	Public Property SrcXPath() As String
		Get
			Return _srcXPath
		End Get
		Set(ByVal Value As String)
			_srcXPath = Value
		End Set
	End Property

	Public Property SrcAttrib() As String
		Get
			Return _srcAttrib
		End Get
		Set(ByVal Value As String)
			_srcAttrib = Value
		End Set
	End Property

	Public Property ExtraInfo() As String
		Get
			Return _extraInfo
		End Get
		Set(ByVal Value As String)
			_extraInfo = Value
		End Set
	End Property

	Public Property SrcFile() As String
		Get
			Return _srcFile
		End Get
		Set(ByVal Value As String)
			_srcFile = Value
		End Set
	End Property

	Friend Property DataNode() As xmlNode
		Get
			Return _dataNode
		End Get
		Set(ByVal Value As xmlNode)
			' Only a different node reference triggers a reload; assigning the same node again
			' leaves Value unchanged, including any edits.
			If _dataNode IsNot Value Then
				_dataNode = Value
				OnDataNodeChanged(Value)
			End If
		End Set
	End Property

	Protected Overridable Sub OnDataNodeChanged(ByVal node As xmlNode)
		Try
			Value = GetSrcValue(node)
		Catch ex As Exception
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
		End Try
	End Sub

	''' <summary>
	''' Nothing yields an empty string. With no SrcAttrib the whole inner text is returned;
	''' otherwise the named attribute is looked up, and a missing attribute also yields an empty
	''' string.
	''' </summary>
	Protected Overridable Function GetSrcValue(ByVal node As xmlNode) As String
		If node Is Nothing Then
			Return ""
		End If

		If String.IsNullOrEmpty(SrcAttrib) Then
			Return node.InnerText
		End If

		attrib = GetSrcAttribute(node)

		If attrib Is Nothing Then
			Return ""
		End If

		Return attrib.Value
	End Function

	''' <summary>
	''' Temporarily swaps _value for the raw source text so the LoadValue expression is evaluated
	''' while it holds that text, then restores the previous value, so the current edit survives.
	''' Writing _value directly skips the property setter.
	''' </summary>
	Public Overridable Function ParseLoadValue() As String
		Dim retVal As String
		Dim valueCopy As String = Value
		_value = GetSrcValue(Me.DataNode)

		If String.IsNullOrEmpty(LoadValue) Then
			retVal = _value
		Else
			retVal = Evaluate(LoadValue).ToString
		End If

		_value = valueCopy
		Return retVal
	End Function

	Public Overridable Sub Save()
		Try
			If Me.DataNode IsNot Nothing Then
				Dim val As String

				If String.IsNullOrEmpty(SaveValue) Then
					val = Value
				Else
					val = CStr(Evaluate(SaveValue))
				End If
				' The target mirrors GetSrcValue: inner text when SrcAttrib is empty, else the
				' cached attribute. If no attribute was found on the last read, nothing is
				' written.
				If String.IsNullOrEmpty(SrcAttrib) Then
					Me.DataNode.InnerText = val
				Else
					If Not IsNothing(attrib) Then attrib.Value = val
				End If
			End If
		Catch ex As System.Exception
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
		End Try
	End Sub

	''' <summary>
	''' Scans every attribute and keeps the last case-insensitive name match. A node without an
	''' attribute collection makes the loop throw, which is logged and yields Nothing.
	''' </summary>
	Private Function GetSrcAttribute(ByVal node As xmlNode) As xmlAttribute
		Dim found As xmlAttribute = Nothing

		Try
			For Each nodeAttrib As xmlAttribute In node.Attributes
				If nodeAttrib.Name.ToLower = SrcAttrib.ToLower Then
					found = nodeAttrib
				End If
			Next
		Catch ex As System.Exception
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
		End Try
		Return found
	End Function

	Protected Overridable Sub LoadFieldDef(ByVal name As String)
		If Not String.IsNullOrEmpty(name) AndAlso Not IsNothing(ParentGroup) Then
			MergeWithFieldDef(ParentGroup.FieldDefinitions.Item(name))
		End If

	End Sub

	''' <summary>
	''' Fills only unset values. Strings count as unset when empty or Nothing, MaxValue when it
	''' equals Int32.MaxValue, MinValue when it equals Int32.MinValue, and CharDisplayWidth when it
	''' is zero. For example, a field with MaxValue Int32.MaxValue and a definition with MaxValue
	''' 100 ends up with 100.
	''' </summary>
	Protected Overridable Sub MergeWithFieldDef(ByVal fieldDef As FieldDefinition)
		Try
			If fieldDef IsNot Nothing Then
				With Me
					If String.IsNullOrEmpty(.LabelText) Then .LabelText = fieldDef.LabelText
					If String.IsNullOrEmpty(.LoadValue) Then .LoadValue = fieldDef.LoadValue
					If String.IsNullOrEmpty(.SaveValue) Then .SaveValue = fieldDef.SaveValue
					If String.IsNullOrEmpty(.SrcXPath) Then .SrcXPath = fieldDef.SrcXPath
					If String.IsNullOrEmpty(.SrcAttrib) Then .SrcAttrib = fieldDef.SrcAttrib
					If String.IsNullOrEmpty(.Name) Then .Name = fieldDef.Name

					If .MaxValue = Int32.MaxValue Then .MaxValue = fieldDef.MaxValue
					If .MinValue = Int32.MinValue Then .MinValue = fieldDef.MinValue
					If .CharDisplayWidth = Nothing Then .CharDisplayWidth = fieldDef.CharDisplayWidth

				End With
			End If
		Catch ex As Exception
			TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
		End Try
	End Sub

End Class
