' Contract for a disposable XML configuration document: XPath node lookup, a named child lookup
' under a given node, root access and creation, the backing file name, and saving in place or to
' another path.
Imports System.Xml
Imports UICustomizer.Common
Public Interface IConfigDocument
    Inherits IDisposable

#Region " XML NavContainer methods "
    Function SelectNodes(ByVal xpath As String) As XmlNodeList
    Function SelectSingleNode(ByVal xpath As String) As XmlNode
    Function SelectNamedChildNode(ByVal parentNode As XmlNode, ByVal childNameYPos As String) As XmlNode
#End Region

#Region " Properties "

    ReadOnly Property Root() As XmlNode
    Sub CreateRoot()
    Property DocFileName() As String
    Function Save() As Boolean
    Function SaveAs(ByVal filePathOrName As String) As Boolean
#End Region

End Interface
