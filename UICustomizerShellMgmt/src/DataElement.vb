' Provides the base for configuration-backed elements that can evaluate expressions and locate
' their place in an options hierarchy. Each element owns a Dexter.Evaluator whose functions come
' from Dexter.EvalFunctions, from an XMLFunctions instance bound to the element, and from the
' element itself. MyParent, MyGroup and MyCategory are worked out on first use by climbing
' "parent" members until an OptionGroup or OptionCategory turns up; Groups, Categories and Root
' build on them in that order. DexDataElementWithRecord adds the same search for an enclosing
' EditRecord, and XMLFunctions reaches a ShellManager through the enclosing OptionsManager.
Imports System.Runtime.InteropServices
Imports UICustomizer.Configuration

Public MustInherit Class DexDataElement(Of hostType)
    Implements Interfaces.IDataElement
    Protected opCode As Dexter.opCode
    ''' <summary>
    ''' Parent returns _parent and never recomputes it. _myParent starts with the same value, and
    ''' AssignMyParent refills it whenever it is Nothing.
    ''' </summary>
    Protected _parent As Object
    Protected eval As Dexter.Evaluator
    Private _myParent As Object
    Private _myGroup As OptionGroup
    Private _myCategory As OptionCategory

    Public Sub New(ByVal parent As Object)
        MyBase.New()
        _parent = parent
        _myParent = parent
        _myGroup = Nothing
        _myCategory = Nothing
        ' Each instance gets its own evaluator, so the functions registered below are tied to this
        ' element.
        eval = New Dexter.Evaluator(Dexter.eParserSyntax.AlgebraicSyntax, False)
        eval.AddEnvironmentFunctions(New Dexter.EvalFunctions)
        ' The XMLFunctions instance is bound to this element, so its ShellManager lookup starts
        ' from this element's parent.
        eval.AddEnvironmentFunctions(New XMLFunctions(Me))
        eval.AddEnvironmentFunctions(Me)
    End Sub

    ''' <summary>
    ''' Clearing the cached links makes the next read of MyParent, MyGroup or MyCategory search
    ''' again; Parent returns Nothing afterwards.
    ''' </summary>
    Friend Overridable Sub Destroy()
        _parent = Nothing
        _myParent = Nothing
        _myGroup = Nothing
        _myCategory = Nothing
    End Sub

    ''' <summary>
    ''' The parsed result is kept in opCode and its value is returned; each call replaces the
    ''' previous opCode.
    ''' </summary>
    Public Function Evaluate(ByVal expression As String) As Object
        opCode = eval.Parse(expression)
        Return opCode.value
    End Function

    ''' <summary>
    ''' A host that is an IDataElement reports its parent directly; any other host is asked for a
    ''' member named parent through Utilities.GetProperty.
    ''' </summary>
    Protected Overridable Sub AssignMyParent()
        If Me.HostObject Is Nothing Then
            _myParent = Nothing
        Else
            If TypeOf Me.HostObject Is Interfaces.IDataElement Then
                _myParent = DirectCast(Me.HostObject, Interfaces.IDataElement).Parent
            Else
                _myParent = Utilities.GetProperty(Me.HostObject, "parent")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Climbs the parent chain one link at a time until an OptionGroup is found or a link is
    ''' Nothing. When the chain holds no group, _myGroup stays Nothing, so the climb repeats on
    ''' every later MyGroup read.
    ''' </summary>
    Protected Overridable Sub AssignMyGroup()
        If TypeOf Me.HostObject Is OptionGroup Then
            _myGroup = TryCast(Me.HostObject, OptionGroup)
        Else
            Dim tmpParent As Object = Me.MyParent
            Dim tmpGroup As OptionGroup = Nothing
            While (tmpParent IsNot Nothing) AndAlso (tmpGroup Is Nothing)
                If TypeOf tmpParent Is OptionGroup Then
                    tmpGroup = CType(tmpParent, OptionGroup)
                Else
                    tmpParent = Utilities.GetProperty(tmpParent, "parent")
                End If
            End While
            _myGroup = tmpGroup
        End If
    End Sub

    ''' <summary>
    ''' When the group is already cached, its Parent is taken as the category directly. Otherwise
    ''' MyGroup is resolved first and the climb starts from the group's parent, so an element with
    ''' no group gets no category.
    ''' </summary>
    Protected Overridable Sub AssignMyCategory()
        If TypeOf Me.HostObject Is OptionCategory Then
            _myCategory = TryCast(Me.HostObject, OptionCategory)
        ElseIf _myGroup IsNot Nothing Then
            _myCategory = _myGroup.Parent
        Else
            Dim tmpParent As Object = Nothing
            Dim tmpCategory As OptionCategory = Nothing
            If Me.MyGroup IsNot Nothing Then
                tmpParent = Me.MyGroup.Parent
            End If
            While (tmpParent IsNot Nothing) AndAlso (tmpCategory Is Nothing)
                If TypeOf tmpParent Is OptionCategory Then
                    tmpCategory = CType(tmpParent, OptionCategory)
                Else
                    tmpParent = Utilities.GetProperty(tmpParent, "parent")
                End If
            End While
            _myCategory = tmpCategory
        End If
    End Sub

#Region " IDataElement "
    Public ReadOnly Property [Me]() As hostType
        Get
            Return Me.HostObject
        End Get
    End Property

    Protected MustOverride ReadOnly Property HostObject() As hostType

    ''' <summary>
    ''' MyParent, MyGroup and MyCategory cache a result only when it is not Nothing, so an
    ''' unresolved link is searched for again on every read.
    ''' </summary>
    ReadOnly Property MyParent() As Object
        Get
            If _myParent Is Nothing Then Me.AssignMyParent()
            Return _myParent
        End Get
    End Property

    ReadOnly Property MyGroup() As OptionGroup
        Get
            If _myGroup Is Nothing Then Me.AssignMyGroup()
            Return _myGroup
        End Get
    End Property

    ReadOnly Property MyCategory() As OptionCategory
        Get
            If _myCategory Is Nothing Then Me.AssignMyCategory()
            Return _myCategory
        End Get
    End Property

    ''' <summary>
    ''' Groups depends on MyCategory, Categories on Groups, and Root on Categories, so a missing
    ''' category makes all three Nothing.
    ''' </summary>
    Public ReadOnly Property Groups() As OptionGroupCollection
        Get
            If Me.MyCategory Is Nothing Then Return Nothing
            Return Me.MyCategory.OptionGroups
        End Get
    End Property

    ''' <summary>
    ''' Climbs from the group collection's Parent until it finds an OptionCategoryCollection; if the
    ''' chain ends first, the loop ends with Nothing, and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property Categories() As OptionCategoryCollection
        Get
            If Me.Groups Is Nothing Then Return Nothing
            Dim tmpParent As Object = Me.Groups.Parent
            While tmpParent IsNot Nothing
                If TypeOf tmpParent Is OptionCategoryCollection Then Exit While
                tmpParent = Utilities.GetProperty(tmpParent, "Parent")
            End While
            Return tmpParent
        End Get
    End Property

    ''' <summary>
    ''' Uses the same climb as Categories, but stops at an OptionsManager.
    ''' </summary>
    Public ReadOnly Property Root() As OptionsManager
        Get
            If Me.Categories Is Nothing Then Return Nothing
            Dim tmpParent As Object = Me.Categories.Parent
            While tmpParent IsNot Nothing
                If TypeOf tmpParent Is OptionsManager Then Exit While
                tmpParent = Utilities.GetProperty(tmpParent, "Parent")
            End While
            Return tmpParent
        End Get
    End Property

    ReadOnly Property Parent() As Object Implements Interfaces.IDataElement.Parent
        Get
            Return _parent
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Adds to the base an EditRecord found by the same parent climb and cached once found, together
''' with that record's Fields.
''' </summary>
Public MustInherit Class DexDataElementWithRecord(Of hostType)
    Inherits DexDataElement(Of hostType)
    Private _myRecord As EditRecord

    Public Sub New(ByVal parent As Object)
        MyBase.New(parent)
        _myRecord = Nothing
    End Sub

    Friend Overrides Sub Destroy()
        MyBase.Destroy()
        _myRecord = Nothing
    End Sub

    ''' <summary>
    ''' The host itself counts when it is an EditRecord; otherwise the climb starts at MyParent and
    ''' stops at the first EditRecord or at a Nothing link.
    ''' </summary>
    Private Sub AssignMyRecord()
        If TypeOf Me.HostObject Is EditRecord Then
            _myRecord = TryCast(Me.HostObject, EditRecord)
        Else
            Dim tmpParent As Object = Me.MyParent
            Dim tmpRecord As EditRecord = Nothing
            While (tmpParent IsNot Nothing) AndAlso (tmpRecord Is Nothing)
                If TypeOf tmpParent Is EditRecord Then
                    tmpRecord = CType(tmpParent, EditRecord)
                Else
                    tmpParent = Utilities.GetProperty(tmpParent, "parent")
                End If
            End While
            _myRecord = tmpRecord
        End If
    End Sub

    ReadOnly Property MyRecord() As EditRecord
        Get
            If _myRecord Is Nothing Then Me.AssignMyRecord()
            Return _myRecord
        End Get
    End Property

    ReadOnly Property Fields() As EditRecordFieldCollection
        Get
            If Me.MyRecord Is Nothing Then Return Nothing
            Return Me.MyRecord.Fields
        End Get
    End Property

End Class


''' <summary>
''' Gives each element's evaluator functions for reading and editing XML through a ShellManager. The
''' methods that use the ShellManager do nothing, or return Nothing, when none can be found.
''' </summary>
Public Class XMLFunctions
    Private _dataElement As Interfaces.IDataElement
    Private _shellManager As ShellManager

    Public Sub New(ByVal dataElement As Interfaces.IDataElement)
        MyBase.New()
        _dataElement = dataElement
        _shellManager = Nothing
    End Sub

    Private ReadOnly Property ShellManager() As ShellManager
        Get
            If _shellManager Is Nothing Then Me.AssignShellManager()
            Return _shellManager
        End Get
    End Property

    ''' <summary>
    ''' Climbs from the bound element's Parent to the first OptionsManager and takes its
    ''' ShellManager. A missing element or manager leaves Nothing, and the lookup runs again on the
    ''' next access.
    ''' </summary>
    Private Sub AssignShellManager()
        Dim retValue As ShellManager = Nothing
        Dim tmpOptionsManager As OptionsManager = Nothing
        Dim tmpParent As Object = Nothing
        If _dataElement IsNot Nothing Then
            tmpParent = _dataElement.Parent
            While (tmpParent IsNot Nothing) AndAlso Not (TypeOf tmpParent Is OptionsManager)
                tmpParent = Utilities.GetProperty(tmpParent, "Parent")
            End While
            If tmpParent IsNot Nothing Then retValue = CType(tmpParent, OptionsManager).ShellManager
        End If
        _shellManager = retValue
    End Sub

    Function NodeList(ByVal fileName As String, ByVal expression As String) As Xml.XmlNodeList
        If Me.ShellManager Is Nothing Then Return Nothing
        Return Me.ShellManager.GetNodes(fileName, expression)
    End Function

    Function NodeList(ByVal rootNode As Xml.XmlNode, ByVal expression As String) As Xml.XmlNodeList
        If rootNode Is Nothing Then Return Nothing
        If Me.ShellManager Is Nothing Then Return Nothing
        Return Me.ShellManager.GetNodes(rootNode, expression)
    End Function

    Function Node(ByVal fileName As String, ByVal expression As String) As Xml.XmlNode
        If Me.ShellManager Is Nothing Then Return Nothing
        Return Me.ShellManager.GetSingleNode(fileName, expression)
    End Function

    Function Node(ByVal rootNode As Xml.XmlNode, ByVal expression As String) As Xml.XmlNode
        If rootNode Is Nothing Then Return Nothing
        If Me.ShellManager Is Nothing Then Return Nothing
        Return Me.ShellManager.GetSingleNode(rootNode, expression)
    End Function

    ''' <summary>
    ''' Sets the same text on every node of the list; a Nothing list is ignored.
    ''' </summary>
    Sub SetText(ByVal nodes As Xml.XmlNodeList, ByVal text As String)
        If nodes Is Nothing Then Exit Sub
        For Each node As Xml.XmlNode In nodes
            SetText(node, text)
        Next
    End Sub

    ''' <summary>
    ''' Assigning InnerText replaces all child nodes of the node with a single text node.
    ''' </summary>
    Sub SetText(ByVal node As Xml.XmlNode, ByVal text As String)
        If IsNothing(node) Then Exit Sub
        node.InnerText = text
    End Sub

    Sub CommentNode(ByVal fileName As String, ByVal nodeXpression As String)
        If Me.ShellManager Is Nothing Then Exit Sub
        Me.ShellManager.CommentNode(fileName, nodeXpression)
    End Sub

    Sub UnCommentNode(ByVal fileName As String, ByVal parentNodeXPression As String, ByVal containsText As String)
        If Me.ShellManager Is Nothing Then Exit Sub
        Me.ShellManager.UnCommentNode(fileName, parentNodeXPression, containsText)
    End Sub
End Class
