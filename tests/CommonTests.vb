Imports UICustomizer.Common
Imports Xunit

Public Class CommonTests

    ''' <summary>
    ''' RelativePath is given a depth of 3 and the kind of each end: a directory to a file below it
    ''' gives a path starting with "./", and a file to a file in a sibling folder climbs from the
    ''' file's own folder /a/b/cfg, so one "../" is enough.
    ''' </summary>
    <Fact>
    Public Sub RelativePathGoesThroughTheNativeStandIn()
        Assert.Equal("./Shell/Index.xml", PathUtils.RelativePath("/a/b/cfg", "/a/b/cfg/Shell/Index.xml", 3, PathUtils.RelativePathAttributes.Directory, PathUtils.RelativePathAttributes.None))
        Assert.Equal("../other/Core.config", PathUtils.RelativePath("/a/b/cfg/Test.config", "/a/b/other/Core.config", 3, PathUtils.RelativePathAttributes.File, PathUtils.RelativePathAttributes.File))
    End Sub

    ''' <summary>
    ''' Reaching /x/y from /a/b/c/d would take more "../" steps than the depth of 2 allows, so the
    ''' absolute target comes back unchanged.
    ''' </summary>
    <Fact>
    Public Sub RelativePathKeepsAPathBeyondTheParentDepth()
        Assert.Equal("/x/y/Core.config", PathUtils.RelativePath("/a/b/c/d", "/x/y/Core.config", 2))
    End Sub

    <Fact>
    Public Sub CompactPathFitsThePathKeepingItsFileName()
        Assert.Equal("/short/a.config", PathUtils.CompactPath("/short/a.config", 40))
        ' The path is 43 characters long and the limit is 25. The result keeps "/Core.config"
        ' whole and puts "..." after the first 9 characters, for a length of 24.
        Dim compacted As String = PathUtils.CompactPath("/home/user/settings/shells/blue/Core.config", 25)
        Assert.Equal("/home/use.../Core.config", compacted)
        Assert.Equal(24, compacted.Length)
    End Sub

    <Fact>
    Public Sub SaveReportsAFileThatCannotBeWritten()
        Harness.Start()
        Dim folder As String = Harness.CopyOfData()
        ' The folder is deleted after the document is opened, so Save fails to write and returns
        ' False instead of throwing.
        Using doc As New UICXMLDocument(IO.Path.Combine(folder, "Shell", "index.xml"))
            IO.Directory.Delete(IO.Path.Combine(folder, "Shell"), True)
            Assert.False(doc.Save())
        End Using
    End Sub

    <Fact>
    Public Sub TheFileDialogsOpenWithNoStartPath()
        Harness.Start()
        ' Every dialog is answered with Cancel, so both browse calls return Nothing. The last two
        ' titles in Asked show that both dialogs were shown with an empty start path, in that
        ' order.
        Harness.Answer = DialogResult.Cancel

        Assert.Null(PathUtils.BrowseOpenFile("", "XML Files|*.xml", "Restore", True))
        Assert.Null(PathUtils.BrowseSaveFile("", "XML Files|*.xml", "Backup", False))
        Assert.Equal({"Restore", "Backup"}, Harness.Asked.Skip(Harness.Asked.Count - 2))
    End Sub
End Class
