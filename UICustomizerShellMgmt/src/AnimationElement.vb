' Represents one animation entry as a member of an AnimationElementCollection, which places it in
' the DexDataElement parent chain and gives it expression evaluation. Its four strings are copied
' from a configuration definition when it is built and can be edited afterwards. Equals lets the
' owning collection detect whether an AnimationDefinition from an included set already has a
' counterpart among its elements.
Imports UICustomizer.Configuration
Imports System.Configuration

Public Class AnimationElement
    Inherits DexDataElement(Of AnimationElement)
    Private _skinFileName As String
    Private _directory As String
    Private _fileName As String
    Private _extraInfo As String
    Private _configDef As Configuration.cfgAnimationDefinition

    Public Sub New(ByVal parent As AnimationElementCollection, ByVal configDef As Configuration.cfgAnimationDefinition)
        MyBase.New(parent)
        _configDef = configDef
        _skinFileName = configDef.SkinFileName
        _directory = configDef.Directory
        _fileName = configDef.FileName
        _extraInfo = configDef.ExtraInfo
    End Sub

    Friend Overrides Sub Destroy()
        MyBase.Destroy()
        _configDef = Nothing
    End Sub

    ''' <summary>
    ''' Returns the parent stored by the base constructor, typed as the collection that this class's
    ''' constructor requires as its parent argument.
    ''' </summary>
    Public Shadows ReadOnly Property Parent() As AnimationElementCollection
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Returning the element itself makes the base class start its parent, group and category
    ''' searches from this element.
    ''' </summary>
    Protected Overrides ReadOnly Property HostObject() As AnimationElement
        Get
            Return Me
        End Get
    End Property

    Property SkinFileName() As String
        Get
            Return _skinFileName
        End Get
        Set(ByVal value As String)
            _skinFileName = value
        End Set
    End Property

    Property Directory() As String
        Get
            Return _directory
        End Get
        Set(ByVal value As String)
            _directory = value
        End Set
    End Property

    Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Property ExtraInfo() As String
        Get
            Return _extraInfo
        End Get
        Set(ByVal value As String)
            _extraInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Works like AnimationDefinition.Equals: all four fields must match ignoring case. A Nothing
    ''' anywhere throws inside the Try, is logged, and gives False.
    ''' </summary>
    Function Equals(ByVal animationDef As AnimationDefinition) As Boolean
        Try
            If animationDef.ExtraInfo.ToLower <> Me.ExtraInfo.ToLower Then Return False
            If animationDef.Directory.ToLower <> Me.Directory.ToLower Then Return False
            If animationDef.FileName.ToLower <> Me.FileName.ToLower Then Return False
            If animationDef.SkinFileName.ToLower <> Me.SkinFileName.ToLower Then Return False
            Return True
        Catch ex As System.Exception
            Diagnostics.TraceService.HandleException(ex, System.Reflection.MethodInfo.GetCurrentMethod, True)
            '--- RETURN ---
            Return False
        End Try
    End Function

 End Class
