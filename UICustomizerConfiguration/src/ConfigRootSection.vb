' Declares the root configuration section: optional string attributes shellFolder, savedSettings,
' title and extraInfo, which read as an empty string when absent, plus nested IncludeConfigs,
' Categories and Instructions elements. Each property reads and writes the base-class value stored
' under its attribute name.
Imports System.Configuration

Public Class ConfigRootSection
    Inherits ConfigurationSection

    ''' <summary>
    ''' The attribute name and the indexer key must be the same string, or the property reads a
    ''' different value; shellFolder and savedSettings also match ConfigManager's setting constants.
    ''' </summary>
    <ConfigurationProperty("shellFolder", IsRequired:=False, DefaultValue:="")> _
Public Property ShellFolder() As String
        Get
            Return CStr(Me("shellFolder"))
        End Get
        Set(ByVal value As String)
            Me("shellFolder") = value
        End Set
    End Property

    <ConfigurationProperty("savedSettings", IsRequired:=False, DefaultValue:="")> _
    Public Property SavedSettings() As String
        Get
            Return CStr(Me("savedSettings"))
        End Get
        Set(ByVal value As String)
            Me("savedSettings") = value
        End Set
    End Property

    <ConfigurationProperty("title", IsRequired:=False, DefaultValue:="")> _
    Public Property Title() As String
        Get
            Return CStr(Me("title"))
        End Get
        Set(ByVal value As String)
            Me("title") = value
        End Set
    End Property

    ''' <summary>
    ''' Element-typed properties have no default value; the configuration system supplies an empty
    ''' element when the file omits one, so the getter does not return Nothing.
    ''' </summary>
    <ConfigurationProperty("IncludeConfigs")> _
    Public ReadOnly Property IncludeConfigs() As cfgFileCollection
        Get
            Return CType(Me("IncludeConfigs"), cfgFileCollection)
        End Get
    End Property


    <ConfigurationProperty("Categories")> _
Public ReadOnly Property Categories() As cfgCategoryCollection
        Get
            Return CType(Me("Categories"), cfgCategoryCollection)
        End Get
    End Property

    <ConfigurationProperty("extraInfo", DefaultValue:="")> _
Public Property ExtraInfo() As String
        Get
            Return CStr(Me("extraInfo"))
        End Get
        Set(ByVal value As String)
            Me("extraInfo") = value
        End Set
    End Property

    <ConfigurationProperty("Instructions")> _
    Public ReadOnly Property Instructions() As cfgInstructions
        Get
            Return CType(Me("Instructions"), cfgInstructions)
        End Get
    End Property


End Class
