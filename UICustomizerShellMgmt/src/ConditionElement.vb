' Wraps one configured condition (a file name plus is-true, is-false, exists and not-exists
' expressions) as an element owned by a LoadSelectChoice. The constructor copies the five strings
' out of the cfgCondition, so edits through the properties change only this object's copies, and
' Destroy drops the config reference after the base cleanup. Equals compares it with a
' ConditionSetCondition, so a choice's condition can be matched against a member of a named
' condition set.
Imports UICustomizer.Configuration
Imports System.ComponentModel
Imports UICustomizer.Diagnostics

Public Class ConditionElement
    Inherits DexDataElement(Of ConditionElement)

    Private _configCondition As cfgCondition

    Private _fileName As String
    Private _isTrue As String
    Private _isFalse As String

    Private _exists As String
    Private _notExists As String

    Public Sub New(ByVal parent As LoadSelectChoice, ByVal configCondition As cfgCondition)
        MyBase.New(parent)

        _configCondition = configCondition
        _fileName = configCondition.FileName
        _isTrue = configCondition.IsTrue
        _isFalse = configCondition.IsFalse
        _exists = configCondition.Exists
        _notExists = configCondition.NotExists
    End Sub

    Friend Overrides Sub Destroy()
        MyBase.Destroy()
        _configCondition = Nothing
    End Sub

    Protected Overrides ReadOnly Property HostObject() As ConditionElement
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Parent with a typed view; TryCast yields Nothing instead of throwing if the
    ''' base parent is not a LoadSelectChoice.
    ''' </summary>
    Public Shadows ReadOnly Property Parent() As LoadSelectChoice
        Get
            Return TryCast(MyBase.Parent, LoadSelectChoice)
        End Get
    End Property

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Property IsTrueExpression() As String
        Get
            Return _isTrue
        End Get
        Set(ByVal value As String)
            _isTrue = value
        End Set
    End Property

    Public Property IsFalseExpression() As String
        Get
            Return _isFalse
        End Get
        Set(ByVal value As String)
            _isFalse = value
        End Set
    End Property

    Public Property ExistsExpression() As String
        Get
            Return _exists
        End Get
        Set(ByVal value As String)
            _exists = value
        End Set
    End Property

    Public Property NotExistsExpression() As String
        Get
            Return _notExists
        End Get
        Set(ByVal value As String)
            _notExists = value
        End Set
    End Property

    ''' <summary>
    ''' Compares all five strings case-insensitively, so "Config.XML" equals "config.xml". If any
    ''' value on either side is Nothing, ToLower throws; the exception is logged and the result is
    ''' False rather than an error. This is an overload and does not override Object.Equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal conditionDef As ConditionSetCondition) As Boolean
        Dim retVal As Boolean
        Try
            retVal = (conditionDef.ExistsExpression.ToLower = ExistsExpression.ToLower) _
                AndAlso (conditionDef.NotExistsExpression.ToLower = NotExistsExpression.ToLower) _
                AndAlso (conditionDef.FileName.ToLower = FileName.ToLower) _
                AndAlso (conditionDef.IsFalseExpression.ToLower = IsFalseExpression.ToLower) _
                AndAlso (conditionDef.IsTrueExpression.ToLower = IsTrueExpression.ToLower)
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
            retVal = False
        End Try
        Return retVal
    End Function

End Class
