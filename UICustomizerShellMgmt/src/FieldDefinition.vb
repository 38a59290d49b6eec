''' <summary>
''' Holds a reusable set of field defaults copied from a cfgFieldDefinition: name, label text passed
''' through OptionsManager.ParseAcceleratorKey, source XPath and attribute, load and save
''' expressions, numeric range, display width and extra info. EditField.MergeWithFieldDef copies
''' these values into a field only where the field left them unset, so a definition supplies
''' defaults and never overrides a field's own settings. When merging, a field treats a MaxValue of
''' Int32.MaxValue, a MinValue of Int32.MinValue and a CharDisplayWidth of zero as unset. Destroy
''' does nothing here and can be overridden.
''' </summary>
Public Class FieldDefinition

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

	Public Sub New(ByVal configDef As UICustomizer.Configuration.cfgFieldDefinition)
		With configDef
			_name = .Name
			_labelText = OptionsManager.ParseAcceleratorKey(.LabelText)
			_srcAttrib = .SrcAttrib
			_srcXPath = .SrcXPath
			_extraInfo = configDef.ExtraInfo
			_loadValue = configDef.LoadValue
			_saveValue = configDef.SaveValue

			_minValue = .MinValue
			_maxValue = .MaxValue
			_charDisplayWidth = .CharDisplayWidth
		End With
	End Sub

	Friend Overridable Sub Destroy()
	End Sub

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

End Class
