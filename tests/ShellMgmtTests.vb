Imports System.Xml
Imports UICustomizer.ShellMgmt
Imports Xunit

Public Class ShellMgmtTests
    ''' <summary>
    ''' Each test gets a new OptionsManager and its own data folder, so loads and saves do not carry
    ''' over between tests.
    ''' </summary>
    Private ReadOnly data As String = Harness.CopyOfData()
    Private ReadOnly manager As New OptionsManager

    Public Sub New()
        Harness.Start()
    End Sub

    ''' <summary>
    ''' Every test asserts that this returns True before looking up groups, because a failed load
    ''' leaves nothing to find.
    ''' </summary>
    Private Function Load() As Boolean
        Return manager.LoadConfig(IO.Path.Combine(data, "Test.config"))
    End Function

    ''' <summary>
    ''' Both lookups use Single, so a missing or duplicated category or group name throws instead of
    ''' returning Nothing.
    ''' </summary>
    Private Function Group(ByVal category As String, ByVal name As String) As OptionGroup
        Return manager.Categories.Cast(Of OptionCategory).Single(Function(c) c.Name = category).OptionGroups.Cast(Of OptionGroup).Single(Function(g) g.Name = name)
    End Function

    Private Function ShellFile(ByVal name As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(IO.Path.Combine(data, "Shell", name))
        Return doc
    End Function

    ''' <summary>
    ''' Replaces every exact, case-sensitive occurrence in the shell file. Tests call it before
    ''' Load, so the conditions evaluated at load time see the edited XML.
    ''' </summary>
    Private Sub EditShellFile(ByVal name As String, ByVal find As String, ByVal replacement As String)
        Dim path As String = IO.Path.Combine(data, "Shell", name)
        IO.File.WriteAllText(path, IO.File.ReadAllText(path).Replace(find, replacement))
    End Sub

    <Fact>
    Public Sub LoadSelectsTheDefaultWhenNoConditionHolds()
        Assert.True(Load())

        Assert.True(Group("Look", "Style").Options("Plain").Selected)
        Assert.False(Group("Look", "Style").Options("Fancy").Selected)
        Assert.False(Group("Extras", "Clock").Options("Clock").Selected)
    End Sub

    <Fact>
    Public Sub LoadSelectsTheOptionsWhoseConditionsHoldOnTheShellFiles()
        EditShellFile("SkinInfo.xml", "<Style>plain</Style>", "<Style>fancy</Style>")
        EditShellFile("SkinInfo.xml", "show=""false""", "show=""true""")
        Assert.True(Load())

        Assert.True(Group("Look", "Style").Options("Fancy").Selected)
        Assert.False(Group("Look", "Style").Options("Plain").Selected)
        Assert.True(Group("Extras", "Clock").Options("Clock").Selected)
        Assert.True(Group("Extras", "Clock").Options("Seconds").Enabled)
    End Sub

    <Fact>
    Public Sub EditRecordsReadTheirValuesThroughLoadValue()
        Assert.True(Load())
        Dim fields As EditRecordFieldCollection = Group("Look", "Font").ValueEdits.Records(0).Fields

        Assert.Equal("Sans", fields(0).Value)
        Assert.Equal("120", fields(1).Value)
        Assert.Equal("12", fields(1).ParseLoadValue)
    End Sub

    <Fact>
    Public Sub AUseWhenOptionFollowsTheSelectionItDependsOn()
        Assert.True(Load())
        Dim clock As OptionCollection = Group("Extras", "Clock").Options
        Dim seconds As [Option] = clock("Seconds")
        Dim changes As New List(Of Boolean)
        AddHandler seconds.EnabledChanged, Sub(sender, enabled) changes.Add(enabled)
        Assert.False(seconds.Enabled)

        clock.Select("Clock")
        Assert.True(seconds.Enabled)
        clock.UnSelect(clock("Clock"))
        Assert.False(seconds.Enabled)
        Assert.Equal({True, False}, changes)
    End Sub

    <Fact>
    Public Sub SelectionsAndLookupsDoNotDependOnEarlierCalls()
        Assert.True(Load())
        Dim clock As OptionCollection = Group("Extras", "Clock").Options

        clock.Select("Seconds")
        Assert.NotNull(clock("Seconds"))

        clock.Select("Clock")
        clock.Select("Clock")
        clock.UnSelect(clock("Clock"))
        Assert.False(clock.IsSelected("Clock"))
    End Sub

    <Fact>
    Public Sub AChoiceTakesInTheSetConditionsThatDifferFromItsOwn()
        Assert.True(Load())
        Dim choice As LoadSelectChoice = Group("Look", "Font").Options.LoadSelectChoices(0)

        Assert.Equal({"", "//Settings/Font/@bold = 'true'"}, choice.IncludingConditionSet.Select(Function(c) c.IsTrueExpression))
    End Sub

    <Fact>
    Public Sub SaveAddsTheSelectedOptionsWindowsAnimationsActionsAndValues()
        Assert.True(Load())
        Group("Look", "Style").Options.Select("Fancy")
        Group("Look", "Font").ValueEdits.Records(0).Fields(1).Value = "14"

        Assert.True(manager.Save())

        Dim index As XmlDocument = ShellFile("index.xml")
        Dim skin As XmlDocument = ShellFile("SkinInfo.xml")
        Assert.NotNull(index.SelectSingleNode("//Windows[@directory='Xml']/Window[@filename='Fancy.xml']"))
        Assert.NotNull(index.SelectSingleNode("//Windows/Window[@filename='Main.xml']"))
        Assert.NotNull(skin.SelectSingleNode("//AnimationDefinitions[@directory='Textures']/AnimationDefinition[@filename='Sparkle.xml']"))
        Assert.Equal("fancy", skin.SelectSingleNode("//Settings/Style").InnerText)
        Assert.Equal("140", skin.SelectSingleNode("//Settings/Font/@size").Value)
    End Sub

    <Fact>
    Public Sub SaveAddsTheAnimationsOfTheAnimationSetThatAnOptionIncludes()
        ' Harness.Logged is shared, so it is cleared first to make the final Empty check cover
        ' only this load and save.
        Harness.Logged.Clear()
        Assert.True(Load())
        Group("Look", "Style").Options.Select("Fancy")

        Assert.True(manager.Save())

        Dim names As IEnumerable(Of String) = ShellFile("SkinInfo.xml").SelectNodes("//AnimationDefinition/@filename").Cast(Of XmlNode).Select(Function(n) n.Value)
        ' Glow.xml and Halo.xml come from the animation set that Fancy includes, and Sparkle.xml
        ' comes from Fancy itself. Sorting makes the check independent of order.
        Assert.Equal({"Glow.xml", "Halo.xml", "Sparkle.xml"}, names.OrderBy(Function(n) n))
        Assert.Empty(Harness.Logged)
    End Sub

    <Fact>
    Public Sub SaveRemovesTheWindowsAndAnimationsOfTheUnselectedOptionOfAUniqueGroup()
        Assert.True(Load())
        Group("Look", "Style").Options.Select("Fancy")
        Assert.True(manager.Save())

        Group("Look", "Style").Options.Select("Plain")
        Assert.True(manager.Save())

        Assert.Null(ShellFile("index.xml").SelectSingleNode("//Window[@filename='Fancy.xml']"))
        Assert.Null(ShellFile("SkinInfo.xml").SelectSingleNode("//AnimationDefinition[@filename='Sparkle.xml']"))
        Assert.Equal("plain", ShellFile("SkinInfo.xml").SelectSingleNode("//Settings/Style").InnerText)
    End Sub

    <Fact>
    Public Sub AnExpressionWithAnUnknownNameFailsTheSaveAndIsReported()
        Assert.True(Load())
        Dim plain As [Option] = Group("Look", "Style").Options("Plain")
        plain.SaveActionSets(0)(0).Perform = "SetText(Node(""SkinInfo.xml"", ""//Settings/Style""), NoSuchName)"

        Assert.False(manager.Save())

        Assert.Contains(Harness.Logged, Function(ex) ex.Message.Contains("NoSuchName"))
        Assert.Equal("plain", ShellFile("SkinInfo.xml").SelectSingleNode("//Settings/Style").InnerText)
    End Sub

    <Fact>
    Public Sub AMalformedUseWhenFailsTheLoadAndIsReported()
        Dim path As String = IO.Path.Combine(data, "Test.config")
        IO.File.WriteAllText(path, IO.File.ReadAllText(path).Replace("Options(""Clock"").IsSelected", "Options(""Clock"".IsSelected"))

        Assert.False(Load())

        Assert.Contains(Harness.Logged, Function(ex) TypeOf ex Is SyntaxErrorException)
    End Sub
End Class
