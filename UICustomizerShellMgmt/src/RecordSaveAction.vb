' Wraps one configured save action, copying its file name and perform text into editable fields on
' top of the generic record-holding base.
Imports UICustomizer.Configuration
Imports UICustomizer.Common
Imports UICustomizer.Diagnostics

Public Class RecordSaveAction
    Inherits DexDataElementWithRecord(Of RecordSaveAction)

    Private _fileName As String
    Private _perform As String


    Private _configAction As cfgSaveAction


    Public Sub New(ByVal parent As SaveActions, ByVal configAction As cfgSaveAction)
        MyBase.New(parent)
        Me._configAction = configAction
        Me._fileName = configAction.FileName
        ' These copies are taken once; setting FileName or Perform changes only these fields, not
        ' the cfgSaveAction.
        Me._perform = configAction.Perform
    End Sub
    Friend Overrides Sub Destroy()
        ' The base is torn down first, then the configuration reference is dropped.
        MyBase.Destroy()
        Me._configAction = Nothing

    End Sub
    ''' <summary>
    ''' Supplies this instance as the typed object that the generic base declares.
    ''' </summary>
    Protected Overrides ReadOnly Property HostObject() As RecordSaveAction
        Get
            Return Me
        End Get
    End Property
    Public Overloads ReadOnly Property Parent() As SaveActions
        Get
            ' Returns the base parent typed as SaveActions.
            Return MyBase.Parent
        End Get
    End Property
    Public Property FileName() As String
        Get
            Return Me._fileName
        End Get
        Set(ByVal value As String)
            Me._fileName = value
        End Set
    End Property
    Public Property Perform() As String
        Get
            Return Me._perform
        End Get
        Set(ByVal value As String)
            Me._perform = value
        End Set
    End Property
End Class
