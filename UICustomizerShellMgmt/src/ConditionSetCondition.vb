' One condition inside a named condition set, holding editable copies of a cfgCondition's file
' name and four expression strings. ToConditionElement turns it into a ConditionElement under a
' given LoadSelectChoice, and Equals checks whether an existing ConditionElement matches it, so
' set members and choice conditions can be converted and compared in both directions.
Imports UICustomizer.Configuration
Imports UICustomizer.Diagnostics

Public Class ConditionSetCondition

    Private _configCondition As cfgCondition

    Private _fileName As String
    Private _isTrue As String
    Private _isFalse As String

    Private _exists As String
    Private _notExists As String

    Public Sub New(ByVal configCondition As cfgCondition)
        _configCondition = configCondition
        _fileName = configCondition.FileName
        _isTrue = configCondition.IsTrue
        _isFalse = configCondition.IsFalse
        _exists = configCondition.Exists
        _notExists = configCondition.NotExists
    End Sub

    Friend Sub Destroy()
        _configCondition = Nothing
    End Sub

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
    ''' Builds from the stored cfgCondition, not from the copied fields, so values changed through
    ''' this object's setters do not reach the new element.
    ''' </summary>
    Public Function ToConditionElement(ByVal parent As LoadSelectChoice) As ConditionElement
        Return New ConditionElement(parent, _configCondition)
    End Function

    ''' <summary>
    ''' Case-insensitive comparison of all five strings. If any of them is Nothing, the ToLower call
    ''' throws; the exception is logged and the function falls through with its default return
    ''' value, False.
    ''' </summary>
    Public Overloads Function Equals(ByVal conditionElement As ConditionElement) As Boolean
        Try
            Return (conditionElement.ExistsExpression.ToLower = ExistsExpression.ToLower) _
                AndAlso (conditionElement.NotExistsExpression.ToLower = NotExistsExpression.ToLower) _
                AndAlso (conditionElement.FileName.ToLower = FileName.ToLower) _
                AndAlso (conditionElement.IsFalseExpression.ToLower = IsFalseExpression.ToLower) _
                AndAlso (conditionElement.IsTrueExpression.ToLower = IsTrueExpression.ToLower)
        Catch ex As Exception
            TraceService.HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod, True)
        End Try
    End Function

End Class
