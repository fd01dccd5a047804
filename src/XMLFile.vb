Imports System.Xml

''' <summary>
''' A small XML document over System.Xml. A path such as "xml/Chemin" names nodes from the root,
''' and the index picks one of the nodes it matches.
''' </summary>
Public Class XMLFile
    ''' <summary>
    ''' Replaced outright by CreateRoot and CloseFile, so every other method works on the document
    ''' last created or loaded.
    ''' </summary>
    Private doc As New XmlDocument()

    Private Function Noeud(ByVal chemin As String, ByVal index As Integer) As XmlElement
        ' XmlNodeList gives Nothing for an index past the last match, and a matched node that is
        ' not an element fails the conversion. Either way, the caller's next step on the result
        ' fails.
        Return doc.SelectNodes(chemin)(index)
    End Function

    Public Sub CreateRoot(ByVal nom As String)
        doc = New XmlDocument()
        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        ' A document holds one root element, so CreateRoot builds a fresh document instead of
        ' adding a second root.
        doc.AppendChild(doc.CreateElement(nom))
    End Sub

    Public Sub CreateAttribute(ByVal chemin As String, ByVal nom As String, ByVal valeur As String, ByVal index As Integer)
        Noeud(chemin, index).SetAttribute(nom, valeur)
    End Sub

    Public Sub CreateElement(ByVal chemin As String, ByVal nom As String, ByVal valeur As String, ByVal index As Integer)
        Dim element As XmlElement = doc.CreateElement(nom)
        ' With Nothing, the element is left empty.
        If valeur IsNot Nothing Then element.InnerText = valeur
        Noeud(chemin, index).AppendChild(element)
    End Sub

    Public Sub SetElementValue(ByVal chemin As String, ByVal nom As String, ByVal valeur As String, ByVal index As Integer)
        Noeud(chemin, index)(nom).InnerText = valeur
    End Sub

    Public Function GetElementValue(ByVal chemin As String, ByVal nom As String, ByVal index As Integer) As String
        ' The indexer picks the first child element named nom, such as "Img2" under the first
        ' xml/Chemin, and gives Nothing when there is none.
        Return Noeud(chemin, index)(nom).InnerText
    End Function

    Public Function GetAttribute(ByVal chemin As String, ByVal nom As String, ByVal index As Integer) As String
        ' XmlElement.GetAttribute returns an empty string, not Nothing, for a missing attribute.
        Return Noeud(chemin, index).GetAttribute(nom)
    End Function

    Public Sub OpenFile(ByVal fichier As String)
        doc.Load(fichier)
    End Sub

    Public Sub SaveFile(ByVal fichier As String)
        doc.Save(fichier)
    End Sub

    Public Sub CloseFile()
        ' Drops the document without saving it.
        doc = New XmlDocument()
    End Sub
End Class
