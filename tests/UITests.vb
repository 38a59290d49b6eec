Imports System.Xml
Imports UICustomizer.UI
Imports UICustomizer.UI.Serialization
Imports Xunit

''' <summary>
''' The document tabs on a shown form, loading the tests' shell config as the program does.
''' </summary>
Public Class UITests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own form with a DocumentTabControl filling it.
    ''' </summary>
    Private ReadOnly data As String = Harness.CopyOfData()
    Private ReadOnly form As New Form
    Private ReadOnly tabs As New DocumentTabControl

    ''' <summary>
    ''' DirtyImage is a blank bitmap so the tests can compare the tab image by reference. The form
    ''' is shown because a control's Visible reads False while its form is hidden.
    ''' </summary>
    Public Sub New()
        Harness.Start()
        tabs.DirtyImage = New Bitmap(16, 16)
        tabs.Dock = DockStyle.Fill
        form.Size = New Size(800, 600)
        form.Controls.Add(tabs)
        form.Show()
    End Sub

    ''' <summary>
    ''' Disposing the form also disposes its controls, the tab control included.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Returns index 0, so it gives the Test.config page only when called before any other load.
    ''' </summary>
    Private Function Page() As DocumentTabPage
        Assert.True(tabs.LoadConfig(IO.Path.Combine(data, "Test.config")))
        Return tabs.TabPages(0)
    End Function

    ''' <summary>
    ''' The copy gives the same config under a new path, so the tab control opens it as a separate
    ''' document. File.Copy throws if the name already exists.
    ''' </summary>
    Private Function CopyOfTestConfig(ByVal name As String) As String
        Dim path As String = IO.Path.Combine(data, name)
        IO.File.Copy(IO.Path.Combine(data, "Test.config"), path)
        Return path
    End Function

    Private Shared Function Panel(ByVal page As DocumentTabPage, ByVal category As String) As BaseCategoryPanel
        Return All(Of CategoryPanelController)(page)(0)(category)
    End Function

    ''' <summary>
    ''' Extras sits below Look in the tree, so the search must include children. If no node matches,
    ''' indexing the empty result throws.
    ''' </summary>
    Private Shared Sub ShowCategory(ByVal page As DocumentTabPage, ByVal category As String)
        Dim tree As TreeView = All(Of TreeView)(page)(0)
        tree.SelectedNode = tree.Nodes.Find(category, True)(0)
    End Sub

    ''' <summary>The text box of a field, not the one inside a numeric box.</summary>
    Private Shared Function FieldBox(ByVal root As Control) As TextBox
        Return All(Of TextBox)(root).Single(Function(t) Not TypeOf t.Parent Is UpDownBase)
    End Function

    ''' <summary>
    ''' The file is reloaded on each call, so assertions read what was last saved.
    ''' </summary>
    Private Function Skin() As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(IO.Path.Combine(data, "Shell", "SkinInfo.xml"))
        Return doc
    End Function

    <Fact>
    Public Sub LoadingAConfigFillsTheTreeAndThePanels()
        Dim doc As DocumentTabPage = Page()

        Assert.Equal("Test Shell", doc.Text)
        Assert.Equal("Test Shell", doc.Tab.Text)
        Dim tree As TreeView = All(Of TreeView)(doc)(0)
        Assert.Equal({"Look"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray)
        Assert.Equal("Extras", tree.Nodes(0).Nodes(0).Name)
        Assert.False(tree.Nodes(0).Nodes(0).IsExpanded)

        Dim look As BaseCategoryPanel = Panel(doc, "Look")
        Assert.Equal({"Plain", "Fancy"}, All(Of BaseRadioButton)(look).Select(Function(r) r.Text).ToArray)
        Assert.True(All(Of BaseRadioButton)(look)(0).Checked)
        Assert.Equal({"Bold"}, All(Of BaseCheckBox)(look).Select(Function(c) c.Text).ToArray)
        Dim record As DynamicRecordPanel = All(Of DynamicRecordPanel)(look).Single
        Assert.Equal("Sans", FieldBox(record).Text)
        ' The field's column is as wide as its header, behind the column of the record's label.
        Assert.True(FieldBox(record).Width >= All(Of Label)(record).Single(Function(l) l.Text = "Font name").PreferredWidth)
        Assert.Equal(12D, All(Of NumericUpDown)(record).Single.Value)
    End Sub

    <Fact>
    Public Sub ChangingAnOptionMarksThePageModifiedAndSavingWritesTheShell()
        Dim doc As DocumentTabPage = Page()
        Dim look As BaseCategoryPanel = Panel(doc, "Look")
        Dim fancy As BaseRadioButton = All(Of BaseRadioButton)(look)(1)
        Assert.False(CBool(doc.IsDirty))

        fancy.Checked = True
        Assert.True(fancy.UICOptionElement.Selected)
        Assert.False(All(Of BaseRadioButton)(look)(0).UICOptionElement.Selected)
        Assert.True(CBool(doc.IsDirty))
        Assert.Same(tabs.DirtyImage, doc.Tab.Image)
        Dim strip As TabStrip = All(Of TabStrip)(tabs).Single
        strip.DrawToBitmap(New Bitmap(strip.Width, strip.Height), strip.ClientRectangle)

        All(Of NumericUpDown)(look).Single.Value = 14
        Assert.True(doc.SaveChanges(silent:=True))

        Assert.False(CBool(doc.IsDirty))
        Assert.Equal("fancy", Skin().SelectSingleNode("//Settings/Style").InnerText)
        Assert.Equal("140", Skin().SelectSingleNode("//Settings/Font/@size").Value)
        Assert.Equal("false", Skin().SelectSingleNode("//Settings/Font/@bold").Value)
    End Sub

    <Fact>
    Public Sub AUseWhenOptionsControlIsDisabledAndHiddenWhileItsConditionIsFalse()
        Dim doc As DocumentTabPage = Page()
        ShowCategory(doc, "Extras")
        Dim boxes As List(Of BaseCheckBox) = All(Of BaseCheckBox)(Panel(doc, "Extras"))
        Dim clock As BaseCheckBox = boxes.Single(Function(c) c.SearchKey = "Clock")
        Dim seconds As BaseCheckBox = boxes.Single(Function(c) c.SearchKey = "Seconds")
        Assert.False(seconds.Enabled)
        Assert.False(seconds.Visible)

        clock.Checked = True
        Assert.True(seconds.Enabled)
        Assert.True(seconds.Visible)

        clock.Checked = False
        Assert.False(seconds.Enabled)
        Assert.False(seconds.Visible)
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheBackedUpCheckBoxesAndValues()
        Dim doc As DocumentTabPage = Page()
        Dim controller As CategoryPanelController = All(Of CategoryPanelController)(doc)(0)
        Dim look As BaseCategoryPanel = Panel(doc, "Look")
        Dim backup As String = IO.Path.Combine(data, "Backup.xml")
        Assert.True(SettingsSerializer.Serialize(controller, backup))
        Assert.NotNull(Harness.LoadXml(backup).SelectSingleNode("/Settings/Category[@name='Look']//Element[@key='Plain' and @checked='True']"))

        All(Of BaseRadioButton)(look)(1).Checked = True
        All(Of BaseCheckBox)(look)(0).Checked = True
        FieldBox(look).Text = "Serif"
        All(Of NumericUpDown)(look).Single.Value = 20
        Assert.True(SettingsSerializer.Deserialize(controller, backup))

        Assert.True(All(Of BaseRadioButton)(look)(0).Checked)
        Assert.False(All(Of BaseRadioButton)(look)(1).UICOptionElement.Selected)
        Assert.False(All(Of BaseCheckBox)(look)(0).Checked)
        Assert.Equal("Sans", FieldBox(look).Text)
        Assert.Equal(12D, All(Of NumericUpDown)(look).Single.Value)
    End Sub

    <Fact>
    Public Sub SelectingAndClosingPagesKeepTheTabsInStep()
        Dim first As DocumentTabPage = Page()
        Dim third As String = CopyOfTestConfig("Third.config")
        Assert.True(tabs.LoadConfig(CopyOfTestConfig("Other.config")))
        Assert.True(tabs.LoadConfig(third))
        Dim second As DocumentTabPage = tabs.TabPages(1)
        Dim last As DocumentTabPage = tabs.TabPages(2)
        Dim strip As TabStrip = All(Of TabStrip)(tabs).Single

        Assert.Equal(2, tabs.SelectedIndex)
        Assert.Same(last.Tab, strip.SelectedTab)
        first.Tab.PerformClick()
        Assert.Equal(0, tabs.SelectedIndex)
        Assert.True(first.Tab.Checked)
        Assert.False(last.Tab.Checked)

        ' Closing a page that is not selected leaves the selected one shown.
        tabs.ClosePage(second)
        ' Second sat after first, so the selected index stays at 0.
        Assert.Same(first, tabs.SelectedTab)
        Assert.True(first.Visible)

        ' Closing a page before the selected one moves the selected index down with it.
        last.Tab.PerformClick()
        tabs.ClosePage(first)
        Assert.Equal(1, tabs.TabCount)
        Assert.Equal(0, tabs.SelectedIndex)
        Assert.Same(last, tabs.SelectedTab)
        ' Only the last page's tab remains in the strip, and the only open file is the third
        ' config.
        Assert.Equal({last.Tab}, strip.Items.Cast(Of ToolStripItem).ToArray)
        Assert.Equal({third}, tabs.OpenFiles)
    End Sub

    <Fact>
    Public Sub CloseAllClosesEveryPageButOneThatIsKeptOpen()
        Dim first As DocumentTabPage = Page()
        Assert.True(tabs.LoadConfig(CopyOfTestConfig("Other.config")))
        All(Of BaseCheckBox)(Panel(first, "Look"))(0).Checked = True
        Harness.Answer = DialogResult.Cancel

        tabs.CloseAll()

        Assert.Equal({first}, tabs.TabPages)
    End Sub
End Class
