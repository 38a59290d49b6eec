' Holds one window entry of a save action's window list as five editable strings copied from
' configuration, on top of the generic data-element base. Unlike WindowDefinition, it keeps no
' configuration reference. Its Equals mirrors WindowDefinition's, so the two types can be compared
' from either side.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class WindowElement
    Inherits DexDataElement(Of WindowElement)

    Private _indexFileName As String
    Private _windowSectionName As String
    Private _windowSectionDirectory As String
    Private _windowFileName As String
    Private _extraInfo As String

    Public Sub New(ByVal parent As WindowElementCollection, ByVal configDef As cfgWindowDefinition)
        ' The base constructor takes the parent collection before the fields are copied.
        MyBase.New(parent)
        Me._indexFileName = configDef.IndexFileName
        Me._windowSectionName = configDef.WindowSectionName
        Me._windowSectionDirectory = configDef.WindowSectionDirectory
        Me._windowFileName = configDef.WindowFileName
        Me._extraInfo = configDef.ExtraInfo
    End Sub
    ''' <summary>
    ''' Only the base has anything to release, since this class keeps no configuration or parent
    ''' reference of its own.
    ''' </summary>
    Friend Overrides Sub Destroy()
        MyBase.Destroy()
    End Sub
    ''' <summary>
    ''' Supplies this instance as the typed object that the generic base declares.
    ''' </summary>
    Protected Overrides ReadOnly Property HostObject() As WindowElement
        Get
            Return Me
        End Get
    End Property
    Public Overloads ReadOnly Property Parent() As WindowElementCollection
        Get
            ' Returns the base parent typed as WindowElementCollection.
            Return MyBase.Parent
        End Get
    End Property

    Public Property IndexFileName() As String
        Get
            Return Me._indexFileName
        End Get
        Set(ByVal value As String)
            Me._indexFileName = value
        End Set
    End Property
    Public Property WindowSectionName() As String
        Get
            Return Me._windowSectionName
        End Get
        Set(ByVal value As String)
            Me._windowSectionName = value
        End Set
    End Property
    Public Property WindowSectionDirectory() As String
        Get
            Return Me._windowSectionDirectory
        End Get
        Set(ByVal value As String)
            Me._windowSectionDirectory = value
        End Set
    End Property
    Public Property WindowFileName() As String
        Get
            Return Me._windowFileName
        End Get
        Set(ByVal value As String)
            Me._windowFileName = value
        End Set
    End Property
    Public Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as WindowDefinition.Equals: all five fields are compared after
    ''' ToLower, and a Nothing field or argument ends in a logged exception and False. Because it is
    ''' an overload, default-equality list methods don't use it.
    ''' </summary>
    Public Overloads Function Equals(ByVal windowDef As WindowDefinition) As Boolean
        'Compare a window element with a window definition to see if they are from the same window
        Try
            Return (windowDef.ExtraInfo.ToLower = Me.ExtraInfo.ToLower _
              AndAlso windowDef.IndexFileName.ToLower = Me.IndexFileName.ToLower _
              AndAlso windowDef.WindowFileName.ToLower = Me.WindowFileName.ToLower _
              AndAlso windowDef.WindowSectionDirectory.ToLower = Me.WindowSectionDirectory.ToLower _
              AndAlso windowDef.WindowSectionName.ToLower = Me.WindowSectionName.ToLower)
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
            Return False
        End Try
    End Function

End Class
