' Describes one window of a window set through five strings read from configuration, and keeps the
' configuration so it can produce a matching WindowElement. Equals compares a definition with a
' WindowElement field by field without regard to case. WindowElementCollection uses that
' comparison to decide whether a definition is already present.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class WindowDefinition

    Private _indexFileName As String
    Private _windowSectionName As String
    Private _windowSectionDirectory As String
    Private _windowFileName As String
    Private _extraInfo As String
    Private _configDef As cfgWindowDefinition

    Public Sub New(ByVal configDef As cfgWindowDefinition)
        Me._indexFileName = configDef.IndexFileName
        Me._windowSectionName = configDef.WindowSectionName
        Me._windowSectionDirectory = configDef.WindowSectionDirectory
        Me._windowFileName = configDef.WindowFileName
        Me._extraInfo = configDef.ExtraInfo
        Me._configDef = configDef
    End Sub
    Friend Sub Destroy()
        Me._configDef = Nothing
    End Sub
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


    Public Function ToWindowElement(ByVal parent As WindowElementCollection) As WindowElement
        ' Built from the stored configuration, not from the current property values, so edits made
        ' through the setters don't carry over. After Destroy the configuration is Nothing, and
        ' the WindowElement constructor throws.
        Return New WindowElement(parent, _configDef)
    End Function

    ''' <summary>
    ''' This overloads Object.Equals rather than overriding it, so List.Contains and other
    ''' default-equality calls don't use it; callers must invoke it directly.
    ''' </summary>
    Public Overloads Function Equals(ByVal windowElement As WindowElement) As Boolean
        'Compare a window definition with a window element to see if they are from the same window
        Try
            ' All five fields must match after lowering, so "Main.ini" equals "MAIN.INI". A
            ' Nothing field or argument raises NullReferenceException, which is logged and makes
            ' the result False.
            Return (windowElement.ExtraInfo.ToLower = Me.ExtraInfo.ToLower _
              AndAlso windowElement.IndexFileName.ToLower = Me.IndexFileName.ToLower _
              AndAlso windowElement.WindowFileName.ToLower = Me.WindowFileName.ToLower _
              AndAlso windowElement.WindowSectionDirectory.ToLower = Me.WindowSectionDirectory.ToLower _
              AndAlso windowElement.WindowSectionName.ToLower = Me.WindowSectionName.ToLower)
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
            Return False
        End Try
    End Function

End Class
