''' <summary>
''' Reads and rewrites XML given as strings, parsing each input into a new XmlDocument.
''' getXmlElement returns the inner XML or the inner text of the index-th element with a given tag,
''' as chosen by GET_AS_XML (0) or GET_AS_TEXT, and returns "" when index equals the match count.
''' setReportElement visits every report element and takes the text of its last reportid child as
''' the key into the hashtable. On a non-empty value it overwrites every child with the given name,
''' or appends one if none exists. Reports with an empty id, no entry or an empty value stay
''' unchanged, and the edited OuterXml is returned.
''' </summary>
Public Class XmlUtil

    Public Shared GET_AS_XML As Integer = 0
    Public Shared GET_AS_TEXT As Integer = 1

    Public Shared Function getXmlElement(ByVal innerXml As String, ByVal elementName As String, ByVal index As Integer, ByVal getAs As Integer) As String
        Dim container As New Xml.XmlDocument
        container.LoadXml(innerXml)
        Dim objList As Xml.XmlNodeList = container.GetElementsByTagName(elementName)

        If objList.Count = index Then
            Return ""
        End If

        If getAs = GET_AS_XML Then
            Return objList.Item(index).InnerXml
        Else
            Return objList.Item(index).InnerText
        End If
    End Function

    Public Shared Function setReportElement(ByVal xml As String, _
                                                ByVal elementName As String, _
                                                    ByVal elementValuesByReportId As Hashtable) As String
        Dim value As String
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml(xml)
        Dim xmlNodes As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("report")
        Dim reportId As String
        For Each xmlNode As Xml.XmlNode In xmlNodes
            reportId = getChildNodeElementValue(xmlNode.ChildNodes, "reportid")
            If Not reportId.Equals("") Then
                value = CStr(elementValuesByReportId.Item(reportId))
                If Not value = Nothing Then
                    If elementExists(xmlNode.ChildNodes, elementName) Then
                        updateChildNodeElement(xmlNode.ChildNodes, elementName, value)
                    Else
                        addChildNodeElement(xmlDoc, xmlNode, elementName, value)
                    End If
                End If
            End If

        Next
        Return xmlDoc.OuterXml
    End Function

    Private Shared Sub addChildNodeElement(ByRef xmlDoc As Xml.XmlDocument, ByRef xmlNode As Xml.XmlNode, ByVal elementName As String, ByVal value As String)
        Dim newElement As Xml.XmlElement = xmlDoc.CreateElement(elementName)
        newElement.InnerText = value
        xmlNode.AppendChild(newElement)
    End Sub

    Public Shared Function getChildNodeElementValue(ByVal xmlNodes As Xml.XmlNodeList, ByVal elementName As String) As String
        Dim value As String = ""
        For Each node As Xml.XmlNode In xmlNodes
            If node.Name.Equals(elementName) Then
                value = node.InnerText
            End If
        Next
        Return value
    End Function

    Private Shared Sub updateChildNodeElement(ByRef xmlNodes As Xml.XmlNodeList, ByVal elementName As String, ByVal value As String)
        For Each xmlNode As Xml.XmlNode In xmlNodes
            If xmlNode.Name.Equals(elementName) Then
                xmlNode.InnerText = value
            End If
        Next
    End Sub

    Private Shared Function elementExists(ByVal xmlNodes As Xml.XmlNodeList, ByVal elementName As String, ByVal value As String) As Boolean
        For Each xmlNode As Xml.XmlNode In xmlNodes
            If xmlNode.Name.Equals(elementName) AndAlso xmlNode.InnerText.Equals(value) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function elementExists(ByVal xmlNodes As Xml.XmlNodeList, ByVal elementName As String) As Boolean
        For Each xmlNode As Xml.XmlNode In xmlNodes
            If xmlNode.Name.Equals(elementName) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
