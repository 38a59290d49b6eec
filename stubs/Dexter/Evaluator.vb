' Stand-in for the Dexter expression evaluator library, which no registry serves. It holds only
' what the UI Customizer calls: an Evaluator that parses an expression into an opCode, evaluated
' against the environment objects each time its value is read, and EvalVariables whose changes
' the opCodes that read them report through ValueChanged.
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices

Public Enum eParserSyntax
    AlgebraicSyntax
End Enum

''' <summary>The library's general functions; none of them is called here.</summary>
Public Class EvalFunctions
End Class

''' <summary>A named value; an expression that reads it reads its Value.</summary>
Public Class EvalVariable
    Private _value As Object

    Friend Event Changed(ByVal sender As EvalVariable)

    Public Sub New(ByVal name As String, ByVal value As Object, ByVal description As String, ByVal type As Type)
        _value = value
    End Sub

    Public Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = value
            RaiseEvent Changed(Me)
        End Set
    End Property
End Class

''' <summary>
''' Parses expressions in a Visual Basic like syntax: names of the environment objects' members,
''' member access, calls and default-property indexing, string and number literals, True, False,
''' Nothing, Not And Or = &lt;&gt; &lt; &gt; &lt;= &gt;= + - * / &amp; and parentheses.
''' </summary>
Public Class Evaluator
    Private ReadOnly _environment As New List(Of Object)
    Private ReadOnly _caseSensitive As Boolean

    Public Sub New(ByVal syntax As eParserSyntax, ByVal caseSensitive As Boolean)
        _caseSensitive = caseSensitive
    End Sub

    ''' <summary>The object's members become names of the expressions, searched in the order added.</summary>
    Public Sub AddEnvironmentFunctions(ByVal environment As Object)
        _environment.Add(environment)
    End Sub

    ''' <summary>Throws a SyntaxErrorException for a malformed expression.</summary>
    Public Function Parse(ByVal expression As String) As opCode
        Return New opCode(New Parser(expression).ParseAll(), Me)
    End Function

    Friend ReadOnly Property Environment() As List(Of Object)
        Get
            Return _environment
        End Get
    End Property

    Friend ReadOnly Property Binding() As BindingFlags
        Get
            Return BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or If(_caseSensitive, 0, BindingFlags.IgnoreCase)
        End Get
    End Property

    Friend ReadOnly Property CompareText() As Boolean
        Get
            Return Not _caseSensitive
        End Get
    End Property
End Class

''' <summary>
''' A parsed expression. Reading value evaluates it now; ValueChanged is raised when an
''' EvalVariable that the last evaluation read changes.
''' </summary>
Public Class opCode
    Private ReadOnly _root As Node
    Private ReadOnly _evaluator As Evaluator
    Private ReadOnly _read As New List(Of EvalVariable)

    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Friend Sub New(ByVal root As Node, ByVal evaluator As Evaluator)
        _root = root
        _evaluator = evaluator
    End Sub

    ''' <summary>Throws MissingMemberException for a name that none of the objects has.</summary>
    Public ReadOnly Property value() As Object
        Get
            For Each variable As EvalVariable In _read
                RemoveHandler variable.Changed, AddressOf OnVariableChanged
            Next
            _read.Clear()
            Return _root.Evaluate(Me)
        End Get
    End Property

    Friend ReadOnly Property Evaluator() As Evaluator
        Get
            Return _evaluator
        End Get
    End Property

    ''' <summary>An EvalVariable reads as its Value, and the read is remembered.</summary>
    Friend Function Unwrap(ByVal result As Object) As Object
        Dim variable As EvalVariable = TryCast(result, EvalVariable)
        If variable Is Nothing Then Return result
        If Not _read.Contains(variable) Then
            _read.Add(variable)
            AddHandler variable.Changed, AddressOf OnVariableChanged
        End If
        Return variable.Value
    End Function

    Private Sub OnVariableChanged(ByVal variable As EvalVariable)
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub
End Class
