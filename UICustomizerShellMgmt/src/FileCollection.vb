' Holds the files an OptionsManager knows about, each built from a configuration file entry with
' its path and required flag. FileElement is a DexDataElement whose parent is the owning
' FileCollection, so Parent is narrowed by casting the base parent. Elements can be looked up by
' position or by path, with paths compared without regard to case.
Imports System.Collections.Generic
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics
Imports Dexter

Public Class FileCollection
	Inherits List(Of FileElement)
	Private _parent As OptionsManager
	Public Sub New( _
	 ByVal parent As OptionsManager, _
	 ByVal configCol As cfgFileCollection)
		_parent = parent
		For Each configFile As cfgFile In configCol
			' Passing Me makes this collection the parent of every element, which the cast in
			' FileElement.Parent relies on.
			Me.Add(New FileElement(Me, configFile))
		Next
	End Sub

	Friend Sub Destroy()
		For Each element As FileElement In Me
			element.Destroy()
		Next
		Clear()
		_parent = Nothing
	End Sub

	Public ReadOnly Property Parent() As OptionsManager
		Get
			Return _parent
		End Get
	End Property
	Public Shadows ReadOnly Property Item(ByVal index As Integer) As FileElement
		Get
			Return MyBase.Item(index)
		End Get
	End Property
	''' <summary>
	''' Returns the first element whose path matches ignoring case, or Nothing if there is none.
	''' </summary>
	Public Shadows ReadOnly Property Item(ByVal path As String) As FileElement
		Get
			matchPath = path
			Return Me.Find(AddressOf MatchByPath)
		End Get
	End Property

	''' <summary>
	''' Set by Item just before Find calls MatchByName for each element.
	''' </summary>
	Dim matchPath As String
	Private Function MatchByPath( _
	 ByVal file As FileElement) As Boolean
		Return file.Path.ToLower = matchPath.ToLower
	End Function

End Class

Public Class FileElement
	Inherits DexDataElement(Of FileElement)

	Private _path As String
	Private _required As Boolean

	Public Sub New( _
	 ByVal parent As FileCollection, _
	 ByVal configFile As cfgFile)
		MyBase.new(parent)
		_path = configFile.Path
		_required = configFile.Required
	End Sub

	Friend Overrides Sub Destroy()
		MyBase.Destroy()
	End Sub

	''' <summary>
	''' Supplies the instance itself to the generic DexDataElement base.
	''' </summary>
	Protected Overrides ReadOnly Property HostObject() As FileElement
		Get
			Return Me
		End Get
	End Property
	Public Shadows ReadOnly Property Parent() As FileCollection
		Get
			' The cast holds because the constructor only accepts a FileCollection as the parent.
			Return CType(MyBase.Parent, FileCollection)
		End Get
	End Property

	Public Property Path() As String
		Get
			Return _path
		End Get
		Set(ByVal value As String)
			_path = value
		End Set
	End Property
	Public Property Required() As Boolean
		Get
			Return _required
		End Get
		Set(ByVal value As Boolean)
			_required = value
		End Set
	End Property

End Class
