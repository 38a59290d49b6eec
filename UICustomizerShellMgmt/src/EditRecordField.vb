Imports UICustomizer.Configuration

Public Class EditRecordField
	Inherits EditField

	Public Sub New(ByVal parent As EditRecord, ByVal parentGroup As OptionGroup, ByVal configField As cfgBaseField)
		MyBase.New(parent, parentGroup, configField)

	End Sub

	''' <summary>
	''' Shadows only hides the property for callers holding an EditRecordField; EditField's own
	''' calls still use its override.
	''' </summary>
	Protected Shadows ReadOnly Property HostObject() As EditRecordField
		Get
			Return Me
		End Get
	End Property

	Public Shadows ReadOnly Property Parent() As EditRecord
		Get
			' CType throws if the base parent is not an EditRecord.
			Return CType(MyBase.Parent, EditRecord)
		End Get
	End Property

End Class
