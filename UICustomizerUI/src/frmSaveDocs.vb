''' <summary>
''' Lets the user pick which unsaved documents to save. Each document in DirtyDocuments, set before
''' the form is shown, is listed pre-checked by its ConfigFile. OK fills DocsToSave with the
''' documents whose ConfigFile is still checked.
''' </summary>
Public Class frmSaveDocs

    Private _docsToSave As List(Of DocumentTabPage)
    Private _dirtyDocs As List(Of DocumentTabPage)

    Private Sub frmSaveDocs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DocsToSave stays Nothing until Load runs.
        _docsToSave = New List(Of DocumentTabPage)
    End Sub

    Public Property DirtyDocuments() As List(Of DocumentTabPage)
        Get
            Return Me._dirtyDocs
        End Get
        Set(ByVal value As List(Of DocumentTabPage))
            Me._dirtyDocs = value
        End Set
    End Property

    Public ReadOnly Property DocsToSave() As List(Of DocumentTabPage)
        Get
            Return Me._docsToSave
        End Get
    End Property

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        If Me.DirtyDocuments IsNot Nothing AndAlso Me.DirtyDocuments.Count > 0 Then
            For Each doc As DocumentTabPage In Me.DirtyDocuments
                AddDoc(doc)
            Next doc
        End If
        MyBase.OnShown(e)
    End Sub

    Private Sub AddDoc(ByVal document As DocumentTabPage)
        Me.chkFiles.Items.Add(document.ConfigFile, True)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        For Each doc As DocumentTabPage In Me.DirtyDocuments
            ' Documents are matched by ConfigFile equality, so documents whose ConfigFile compares
            ' equal are chosen together.
            If Me.chkFiles.CheckedItems.Contains(doc.ConfigFile) Then
                Me._docsToSave.Add(doc)
            End If
        Next
    End Sub
End Class
