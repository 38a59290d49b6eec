' Part of the stand-in for the Dexter expression evaluator library: the expression's parser
' and its syntax tree.
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices

Friend Class Parser
    Private ReadOnly _tokens As New List(Of String)
    Private _position As Integer

    Public Sub New(ByVal expression As String)
        Dim i As Integer = 0
        Dim text As String = If(expression, "")
        While i < text.Length
            Dim c As Char = text(i)
            Dim start As Integer = i
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = """"c Then
                i += 1
                While i < text.Length AndAlso Not (text(i) = """"c AndAlso Not (i + 1 < text.Length AndAlso text(i + 1) = """"c))
                    i += If(text(i) = """"c, 2, 1)
                End While
                If i >= text.Length Then Throw New SyntaxErrorException("Unterminated string in: " & text)
                i += 1
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1))) Then
                While i < text.Length AndAlso (Char.IsDigit(text(i)) OrElse text(i) = "."c)
                    i += 1
                End While
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                While i < text.Length AndAlso (Char.IsLetterOrDigit(text(i)) OrElse text(i) = "_"c)
                    i += 1
                End While
            ElseIf (c = "<"c OrElse c = ">"c) AndAlso i + 1 < text.Length AndAlso (text(i + 1) = "="c OrElse (c = "<"c AndAlso text(i + 1) = ">"c)) Then
                i += 2
            ElseIf "+-*/&=<>().,".IndexOf(c) >= 0 Then
                i += 1
            Else
                Throw New SyntaxErrorException("Unexpected '" & c & "' in: " & text)
            End If
            _tokens.Add(text.Substring(start, i - start))
        End While
    End Sub

    Public Function ParseAll() As Node
        Dim root As Node = ParseBinary(0)
        If _position < _tokens.Count Then Throw New SyntaxErrorException("Unexpected '" & _tokens(_position) & "'")
        Return root
    End Function

    ''' <summary>Binary operators by precedence, lowest first.</summary>
    Private Shared ReadOnly Levels As String()() = {
        New String() {"Or"}, New String() {"And"}, New String() {"=", "<>", "<", ">", "<=", ">="},
        New String() {"&"}, New String() {"+", "-"}, New String() {"*", "/"}}

    Private Function Peek() As String
        Return If(_position < _tokens.Count, _tokens(_position), Nothing)
    End Function

    Private Function Accept(ByVal token As String) As Boolean
        If Peek() IsNot Nothing AndAlso String.Equals(Peek(), token, StringComparison.OrdinalIgnoreCase) Then
            _position += 1
            Return True
        End If
        Return False
    End Function

    Private Sub Expect(ByVal token As String)
        If Not Accept(token) Then Throw New SyntaxErrorException("Expected '" & token & "' but found '" & If(Peek(), "end of expression") & "'")
    End Sub

    Private Function ParseBinary(ByVal level As Integer) As Node
        If level = Levels.Length Then Return ParseUnary()
        Dim left As Node = ParseBinary(level + 1)
        Do
            Dim found As String = Nothing
            For Each op As String In Levels(level)
                If Accept(op) Then found = op : Exit For
            Next
            If found Is Nothing Then Return left
            left = New BinaryNode(found, left, ParseBinary(level + 1))
        Loop
    End Function

    Private Function ParseUnary() As Node
        If Accept("Not") Then Return New UnaryNode("Not", ParseUnary())
        If Accept("-") Then Return New UnaryNode("-", ParseUnary())
        Dim result As Node = ParsePrimary()
        Do
            If Accept(".") Then
                result = New MemberNode(result, ParseName())
            ElseIf Accept("(") Then
                Dim args As New List(Of Node)
                If Not Accept(")") Then
                    Do
                        args.Add(ParseBinary(0))
                    Loop While Accept(",")
                    Expect(")")
                End If
                result = New CallNode(result, args)
            Else
                Return result
            End If
        Loop
    End Function

    Private Function ParseName() As String
        Dim token As String = Peek()
        If token Is Nothing OrElse Not (Char.IsLetter(token(0)) OrElse token(0) = "_"c) Then
            Throw New SyntaxErrorException("Expected a name but found '" & If(token, "end of expression") & "'")
        End If
        _position += 1
        Return token
    End Function

    Private Function ParsePrimary() As Node
        Dim token As String = Peek()
        If token Is Nothing Then Throw New SyntaxErrorException("Unexpected end of expression")
        If Accept("(") Then
            Dim inner As Node = ParseBinary(0)
            Expect(")")
            Return inner
        ElseIf token(0) = """"c Then
            _position += 1
            Return New LiteralNode(token.Substring(1, token.Length - 2).Replace("""""", """"))
        ElseIf Char.IsDigit(token(0)) OrElse token(0) = "."c Then
            _position += 1
            Dim whole As Integer
            If Integer.TryParse(token, whole) Then Return New LiteralNode(whole)
            Return New LiteralNode(Double.Parse(token, Globalization.CultureInfo.InvariantCulture))
        ElseIf Accept("True") Then
            Return New LiteralNode(True)
        ElseIf Accept("False") Then
            Return New LiteralNode(False)
        ElseIf Accept("Nothing") Then
            Return New LiteralNode(Nothing)
        End If
        Return New NameNode(ParseName())
    End Function
End Class

Friend MustInherit Class Node
    Public MustOverride Function Evaluate(ByVal code As opCode) As Object
End Class

Friend Class LiteralNode
    Inherits Node
    Private ReadOnly _value As Object

    Public Sub New(ByVal value As Object)
        _value = value
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Return _value
    End Function
End Class

Friend Class UnaryNode
    Inherits Node
    Private ReadOnly _op As String
    Private ReadOnly _operand As Node

    Public Sub New(ByVal op As String, ByVal operand As Node)
        _op = op
        _operand = operand
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Dim operand As Object = _operand.Evaluate(code)
        If _op = "-" Then Return Operators.NegateObject(operand)
        Return Operators.NotObject(operand)
    End Function
End Class

Friend Class BinaryNode
    Inherits Node
    Private ReadOnly _op As String
    Private ReadOnly _left As Node
    Private ReadOnly _right As Node

    Public Sub New(ByVal op As String, ByVal left As Node, ByVal right As Node)
        _op = op
        _left = left
        _right = right
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Dim l As Object = _left.Evaluate(code)
        Dim r As Object = _right.Evaluate(code)
        Dim text As Boolean = code.Evaluator.CompareText
        Select Case _op.ToLowerInvariant
            Case "or" : Return Operators.OrObject(l, r)
            Case "and" : Return Operators.AndObject(l, r)
            Case "=" : Return Operators.CompareObjectEqual(l, r, text)
            Case "<>" : Return Operators.CompareObjectNotEqual(l, r, text)
            Case "<" : Return Operators.CompareObjectLess(l, r, text)
            Case ">" : Return Operators.CompareObjectGreater(l, r, text)
            Case "<=" : Return Operators.CompareObjectLessEqual(l, r, text)
            Case ">=" : Return Operators.CompareObjectGreaterEqual(l, r, text)
            Case "&" : Return Operators.ConcatenateObject(l, r)
            Case "+" : Return Operators.AddObject(l, r)
            Case "-" : Return Operators.SubtractObject(l, r)
            Case "*" : Return Operators.MultiplyObject(l, r)
            Case Else : Return Operators.DivideObject(l, r)
        End Select
    End Function
End Class

''' <summary>A bare name: a member of the first environment object that has it.</summary>
Friend Class NameNode
    Inherits Node
    Public ReadOnly Name As String

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Dim result As Object = Nothing
        For Each target As Object In code.Evaluator.Environment
            If Members.TryGetValue(target, Name, code, result) Then Return result
        Next
        Throw New MissingMemberException("Unknown name '" & Name & "'")
    End Function
End Class

Friend Class MemberNode
    Inherits Node
    Public ReadOnly Target As Node
    Public ReadOnly Name As String

    Public Sub New(ByVal target As Node, ByVal name As String)
        Me.Target = target
        Me.Name = name
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Dim owner As Object = Target.Evaluate(code)
        Dim result As Object = Nothing
        If owner Is Nothing Then Throw New NullReferenceException("'" & Name & "' read from Nothing")
        If Members.TryGetValue(owner, Name, code, result) Then Return result
        Throw New MissingMemberException(owner.GetType.Name, Name)
    End Function
End Class

''' <summary>
''' f(x): a method of that name whose parameters take the arguments, else an indexed property,
''' else the default property of f's value.
''' </summary>
Friend Class CallNode
    Inherits Node
    Private ReadOnly _callee As Node
    Private ReadOnly _args As List(Of Node)

    Public Sub New(ByVal callee As Node, ByVal args As List(Of Node))
        _callee = callee
        _args = args
    End Sub

    Public Overrides Function Evaluate(ByVal code As opCode) As Object
        Dim args As Object() = _args.Select(Function(a) a.Evaluate(code)).ToArray
        Dim result As Object = Nothing
        Dim name As NameNode = TryCast(_callee, NameNode)
        Dim member As MemberNode = TryCast(_callee, MemberNode)
        If name IsNot Nothing Then
            For Each target As Object In code.Evaluator.Environment
                If Members.TryInvoke(target, name.Name, args, code, result) Then Return result
            Next
        ElseIf member IsNot Nothing Then
            Dim owner As Object = member.Target.Evaluate(code)
            If owner IsNot Nothing AndAlso Members.TryInvoke(owner, member.Name, args, code, result) Then Return result
        End If
        Return Members.Index(_callee.Evaluate(code), args, code)
    End Function
End Class

''' <summary>Reflection over the objects that an expression names.</summary>
Friend Module Members
    Public Function TryGetValue(ByVal target As Object, ByVal name As String, ByVal code As opCode, ByRef result As Object) As Boolean
        Dim flags As BindingFlags = code.Evaluator.Binding
        Dim found As PropertyInfo = target.GetType.GetProperties(flags And Not BindingFlags.NonPublic).
            Where(Function(p) p.GetIndexParameters.Length = 0 AndAlso SameName(p.Name, name, flags)).
            OrderByDescending(Function(p) Depth(p.DeclaringType)).FirstOrDefault
        If found IsNot Nothing Then
            result = code.Unwrap(found.GetValue(target, Nothing))
            Return True
        End If
        Dim type As Type = target.GetType
        While type IsNot Nothing
            Dim field As FieldInfo = type.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If field IsNot Nothing Then
                result = code.Unwrap(field.GetValue(target))
                Return True
            End If
            type = type.BaseType
        End While
        Return TryInvoke(target, name, New Object() {}, code, result)
    End Function

    Public Function TryInvoke(ByVal target As Object, ByVal name As String, ByVal args As Object(), ByVal code As opCode, ByRef result As Object) As Boolean
        Dim flags As BindingFlags = code.Evaluator.Binding And Not BindingFlags.NonPublic
        Dim method As MethodInfo = Best(target.GetType.GetMethods(flags).Where(Function(m) SameName(m.Name, name, flags) AndAlso Not m.IsGenericMethodDefinition), args)
        If method IsNot Nothing Then
            result = code.Unwrap(method.Invoke(target, Convert(method.GetParameters, args)))
            Return True
        End If
        If args.Length = 0 Then Return False
        Dim indexed As PropertyInfo = Best(target.GetType.GetProperties(flags).Where(Function(p) SameName(p.Name, name, flags)), args)
        If indexed Is Nothing Then Return False
        result = code.Unwrap(indexed.GetValue(target, Convert(indexed.GetIndexParameters, args)))
        Return True
    End Function

    ''' <summary>The default property of the value, or an array's element.</summary>
    Public Function Index(ByVal target As Object, ByVal args As Object(), ByVal code As opCode) As Object
        If target Is Nothing Then Throw New NullReferenceException("Nothing cannot be indexed")
        Dim array As Array = TryCast(target, Array)
        If array IsNot Nothing Then Return code.Unwrap(array.GetValue(args.Select(Function(a) CInt(a)).ToArray))
        Dim indexer As PropertyInfo = Best(target.GetType.GetDefaultMembers.OfType(Of PropertyInfo), args)
        If indexer Is Nothing Then Throw New MissingMemberException(target.GetType.Name & " has no default property that takes these arguments")
        Return code.Unwrap(indexer.GetValue(target, Convert(indexer.GetIndexParameters, args)))
    End Function

    Private Function SameName(ByVal memberName As String, ByVal name As String, ByVal flags As BindingFlags) As Boolean
        Return String.Equals(memberName, name, If((flags And BindingFlags.IgnoreCase) <> 0, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
    End Function

    Private Function Depth(ByVal type As Type) As Integer
        Dim result As Integer = 0
        While type IsNot Nothing
            result += 1
            type = type.BaseType
        End While
        Return result
    End Function

    Private Function Parameters(ByVal member As MemberInfo) As ParameterInfo()
        If TypeOf member Is MethodBase Then Return DirectCast(member, MethodBase).GetParameters
        Return DirectCast(member, PropertyInfo).GetIndexParameters
    End Function

    ''' <summary>The member whose parameters fit the argument values best: an exact type scores above a conversion.</summary>
    Private Function Best(Of T As MemberInfo)(ByVal candidates As IEnumerable(Of T), ByVal args As Object()) As T
        Dim bestMember As T = Nothing
        Dim bestScore As Integer = -1
        For Each candidate As T In candidates
            Dim params As ParameterInfo() = Parameters(candidate)
            If params.Length <> args.Length Then Continue For
            Dim score As Integer = 0
            For i As Integer = 0 To args.Length - 1
                Dim fit As Integer = Fits(params(i).ParameterType, args(i))
                If fit < 0 Then score = -1 : Exit For
                score += fit
            Next
            If score > bestScore Then
                bestScore = score
                bestMember = candidate
            End If
        Next
        Return bestMember
    End Function

    Private Function Fits(ByVal type As Type, ByVal arg As Object) As Integer
        If arg Is Nothing Then Return If(type.IsValueType, -1, 1)
        If type.IsInstanceOfType(arg) Then Return 2
        If TypeOf arg Is IConvertible AndAlso (type.IsPrimitive OrElse type Is GetType(String) OrElse type Is GetType(Decimal)) Then Return 0
        Return -1
    End Function

    Private Function Convert(ByVal params As ParameterInfo(), ByVal args As Object()) As Object()
        Dim result(args.Length - 1) As Object
        For i As Integer = 0 To args.Length - 1
            result(i) = If(args(i) Is Nothing OrElse params(i).ParameterType.IsInstanceOfType(args(i)), args(i), Conversions.ChangeType(args(i), params(i).ParameterType))
        Next
        Return result
    End Function
End Module
