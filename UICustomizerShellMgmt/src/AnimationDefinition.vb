' Holds the four descriptive strings of one animation entry read from a configuration definition
' and compares itself with an AnimationElement, ignoring case. It also keeps that configuration
' entry so that ToAnimationElement can build an element from it later, but Destroy drops the
' entry, so ToAnimationElement must be called before Destroy.
Imports UICustomizer.Configuration
Imports System.Configuration

Public Class AnimationDefinition
    Private _skinFileName As String
    Private _directory As String
    Private _fileName As String
    Private _extraInfo As String
    ''' <summary>
    ''' Read only by ToAnimationElement; the four string fields are taken from this entry once, in
    ''' the constructor.
    ''' </summary>
    Private _configDef As Configuration.cfgAnimationDefinition

    Public Sub New(ByVal configDef As Configuration.cfgAnimationDefinition)
        _skinFileName = configDef.SkinFileName
        _directory = configDef.Directory
        _fileName = configDef.FileName
        _extraInfo = configDef.ExtraInfo
        _configDef = configDef
    End Sub

    Friend Overloads Sub Destroy()
        _configDef = Nothing
    End Sub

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
    ''' The new element is built from the stored configuration entry, not from the current property
    ''' values, so changes made through the setters here are not carried over.
    ''' </summary>
    Function ToAnimationElement(ByVal parent As AnimationElementCollection) As AnimationElement
        Return New AnimationElement(parent, _configDef)
    End Function

    ''' <summary>
    ''' All four fields must match ignoring case, so "Fire.ANI" equals "fire.ani". A Nothing
    ''' argument or field throws on ToLower; that exception is logged and the method returns False.
    ''' </summary>
    Function Equals(ByVal animationElement As AnimationElement) As Boolean
        Try
            If animationElement.ExtraInfo.ToLower <> Me.ExtraInfo.ToLower Then Return False
            If animationElement.Directory.ToLower <> Me.Directory.ToLower Then Return False
            If animationElement.FileName.ToLower <> Me.FileName.ToLower Then Return False
            If animationElement.SkinFileName.ToLower <> Me.SkinFileName.ToLower Then Return False
            Return True
        Catch ex As System.Exception
            Diagnostics.TraceService.HandleException(ex, System.Reflection.MethodInfo.GetCurrentMethod, True)
            '--- RETURN ---
            Return False
        End Try
    End Function

End Class
