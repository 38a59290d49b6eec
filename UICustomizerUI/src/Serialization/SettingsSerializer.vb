Imports System.Reflection
Imports System.Xml
Imports UICustomizer.Diagnostics

Namespace Serialization

    ''' <summary>
    ''' Backs up the state of a document's category panels to an XML file and restores it: one
    ''' Category element a panel, each written and read by the panel itself.
    ''' </summary>
    Public Class SettingsSerializer

        Private Const ROOT_TAG As String = "Settings"
        Private Const CATEGORY_TAG As String = "Category"

        ''' <summary>Failures are reported through TraceService and give False.</summary>
        Public Shared Function Serialize(ByVal controller As CategoryPanelController, ByVal path As String) As Boolean
            Try
                Dim settings As New XmlWriterSettings
                settings.Indent = True
                Using writer As XmlWriter = XmlWriter.Create(path, settings)
                    writer.WriteStartElement(ROOT_TAG)
                    For Each panel As BaseCategoryPanel In controller.Panels
                        panel.WriteXml(writer)
                    Next
                    writer.WriteEndElement()
                End Using
                Return True
            Catch ex As Exception
                TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each Category element goes to the panel of that name; a name with no panel is skipped.
        ''' Failures are reported through TraceService and give False.
        ''' </summary>
        Public Shared Function Deserialize(ByVal controller As CategoryPanelController, ByVal path As String) As Boolean
            Try
                Using reader As XmlReader = XmlReader.Create(path)
                    While reader.ReadToFollowing(CATEGORY_TAG)
                        Dim panel As BaseCategoryPanel = controller(reader("name"))
                        If panel IsNot Nothing Then
                            Using categoryReader As XmlReader = reader.ReadSubtree()
                                panel.ReadXml(categoryReader)
                            End Using
                        End If
                    End While
                End Using
                Return True
            Catch ex As Exception
                TraceService.HandleException(ex, MethodBase.GetCurrentMethod, True)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets the control's properties named by the element's attributes (enabled, visible,
        ''' checked, text, value), all but key, and leaves the reader on the element.
        ''' </summary>
        Public Shared Sub DeserializeAttributes(ByVal control As Object, ByVal reader As XmlReader)
            If reader.MoveToFirstAttribute() Then
                Do
                    If Not String.Equals(reader.Name, "key", StringComparison.OrdinalIgnoreCase) Then
                        Utilities.SetProperty(control, reader.Name, reader.Value)
                    End If
                Loop While reader.MoveToNextAttribute()
                reader.MoveToElement()
            End If
        End Sub

    End Class

End Namespace
