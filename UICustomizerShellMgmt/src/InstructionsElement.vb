' Copies an indicator and a text string from a configuration instructions object; the setters
' change only these copies, never the configuration.
Imports UICustomizer.Configuration

Public Class InstructionsElement
	Private _indicator As String
	Private _text As String

	Public Sub New( _
	 ByVal configInstructions As cfgInstructions)
		_indicator = configInstructions.Indicator
		_text = configInstructions.Text
	End Sub

	Public Property Indicator() As String
		Get
			Return _indicator
		End Get
		Set(ByVal value As String)
			_indicator = value
		End Set
	End Property
	Public Property Text() As String
		Get
			Return _text
		End Get
		Set(ByVal value As String)
			_text = value
		End Set
	End Property
End Class
