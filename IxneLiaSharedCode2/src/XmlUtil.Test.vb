Imports NUnit.Framework

''' <summary>
''' Tests XmlUtil's XML helpers on small inline documents. getXmlElement returns one element's
''' content either as markup or as text. setReportElement writes a value from a Hashtable keyed by
''' reportid into each matching report. getChildNodeElementValue reads a direct child's value.
''' Inputs and expectations are built by string concatenation with no whitespace between tags, so
''' each comparison is exact character for character. The fixture holds no fields, so the tests
''' share no state and can run in any order.
''' </summary>
<TestFixture()> _
Public Class XmlUtilTest


    ''' <summary>
    ''' Only one patient element exists, so the expectation does not depend on which match the 0
    ''' argument selects.
    ''' </summary>
    <Test()> _
    Public Sub getXmlElementAsXml()
        Dim xml As String = "<report>" & _
        "<patient>" & _
        "<mrn>01</mrn>" & _
        "<lastName>Doe</lastName>" & _
        "<firstName>Jane</firstName>" & _
        "</patient>" & _
        "</report>"
        ' Neither the report wrapper nor the patient tags appear in the expected string.
        Dim elementXml As String = "<mrn>01</mrn>" & _
        "<lastName>Doe</lastName>" & _
        "<firstName>Jane</firstName>"
        ' InnerXml returns the children's markup without the enclosing patient tags.
        Assert.AreEqual(elementXml, XmlUtil.getXmlElement(xml, "patient", 0, XmlUtil.GET_AS_XML))
    End Sub

    ''' <summary>
    ''' Same document as the markup test, so the only difference between the two results comes from
    ''' the GET_AS_TEXT mode.
    ''' </summary>
    <Test()> _
    Public Sub getXmlElementAsText()
        Dim xml As String = "<report>" & _
        "<patient>" & _
        "<mrn>01</mrn>" & _
        "<lastName>Doe</lastName>" & _
        "<firstName>Jane</firstName>" & _
        "</patient>" & _
        "</report>"
        ' Element tags are dropped entirely, and only the three text values remain.
        Dim elementXml As String = "01" & _
        "Doe" & _
        "Jane"
        ' Inner text joins all descendant text with no separator, so "01", "Doe" and "Jane" become
        ' "01DoeJane".
        Assert.AreEqual(elementXml, XmlUtil.getXmlElement(xml, "patient", 0, XmlUtil.GET_AS_TEXT))
    End Sub

    ''' <summary>
    ''' Covers the case where the target element is absent from every report and only one reportid
    ''' has a value in the table.
    ''' </summary>
    <Test()> _
    Public Sub setReportElement_elementDoesNotExist()
        ' Two reports without any status element; their reportid values are the strings "1" and
        ' "2".
        Dim original As String = _
        "<root>" & _
            "<report>" & _
            "<reportid>1</reportid>" & _
            "<filename>aamt-1.doc</filename>" & _
            "</report>" & _
            "<report>" & _
            "<transaccount>aamt</transaccount>" & _
            "<reportid>2</reportid>" & _
            "<filename>aamt-2.doc</filename>" & _
            "</report>" & _
        "</root>"

        ' Identical to the original except for the status element closing report 2.
        Dim expected As String = _
         "<root>" & _
            "<report>" & _
            "<reportid>1</reportid>" & _
            "<filename>aamt-1.doc</filename>" & _
            "</report>" & _
            "<report>" & _
            "<transaccount>aamt</transaccount>" & _
            "<reportid>2</reportid>" & _
            "<filename>aamt-2.doc</filename>" & _
            "<status>failure</status>" & _
            "</report>" & _
        "</root>"
        ' Report 1 has no table entry and stays as it is. Report 2 gets status appended as its
        ' last child, even though its reportid is not its first child.
        Dim elementValues As Hashtable = New Hashtable
        ' The key is the string "2"; an Integer key would not match the string reportid.
        elementValues.Add("2", "failure")

        ' The whole serialized document is compared, so report order, child order and the absence
        ' of added whitespace must all survive the update.
        Dim result As String = XmlUtil.setReportElement(original, "status", elementValues)
        Assert.AreEqual(expected, result)
    End Sub

    ''' <summary>
    ''' Same input as the previous test, but with a value for every reportid.
    ''' </summary>
    <Test()> _
       Public Sub setReportElement_elementDoesNotExist2()
        Dim original As String = _
        "<root>" & _
            "<report>" & _
            "<reportid>1</reportid>" & _
            "<filename>aamt-1.doc</filename>" & _
            "</report>" & _
            "<report>" & _
            "<transaccount>aamt</transaccount>" & _
            "<reportid>2</reportid>" & _
            "<filename>aamt-2.doc</filename>" & _
            "</report>" & _
        "</root>"

        ' Each report gains its own value, success for report 1 and failure for report 2, matched
        ' by reportid rather than by position.
        Dim expected As String = _
         "<root>" & _
            "<report>" & _
            "<reportid>1</reportid>" & _
            "<filename>aamt-1.doc</filename>" & _
            "<status>success</status>" & _
            "</report>" & _
            "<report>" & _
            "<transaccount>aamt</transaccount>" & _
            "<reportid>2</reportid>" & _
            "<filename>aamt-2.doc</filename>" & _
            "<status>failure</status>" & _
            "</report>" & _
        "</root>"
        ' Neither report has status yet, so each gets one appended after filename.
        Dim elementValues As Hashtable = New Hashtable
        elementValues.Add("2", "failure")
        ' Insertion order in the Hashtable does not matter, because reports are visited in
        ' document order.
        elementValues.Add("1", "success")

        Dim result As String = XmlUtil.setReportElement(original, "status", elementValues)
        Assert.AreEqual(expected, result)
    End Sub

    ''' <summary>
    ''' Existing status elements are overwritten in place, not duplicated and not moved.
    ''' </summary>
    <Test()> _
    Public Sub setReportElement_elementExists()
        ' The old values differ from the new ones, so a document returned unchanged would fail the
        ' comparison.
        Dim original As String = _
                "<root>" & _
                    "<report>" & _
                    "<reportid>1</reportid>" & _
                    "<filename>aamt-1.doc</filename>" & _
                    "<status>whatever</status>" & _
                    "</report>" & _
                    "<report>" & _
                    "<transaccount>aamt</transaccount>" & _
                    "<reportid>2</reportid>" & _
                    "<filename>aamt-2.doc</filename>" & _
                    "<status>whatever2004</status>" & _
                    "</report>" & _
                "</root>"
        ' The element count and order match the original exactly; only the two status texts
        ' change.
        Dim expected As String = _
                "<root>" & _
                    "<report>" & _
                    "<reportid>1</reportid>" & _
                    "<filename>aamt-1.doc</filename>" & _
                    "<status>success</status>" & _
                    "</report>" & _
                    "<report>" & _
                    "<transaccount>aamt</transaccount>" & _
                    "<reportid>2</reportid>" & _
                    "<filename>aamt-2.doc</filename>" & _
                    "<status>failure</status>" & _
                    "</report>" & _
                "</root>"
        ' One entry per report, so both existing status elements are rewritten.
        Dim elementValues As Hashtable = New Hashtable
        elementValues.Add("2", "failure")
        elementValues.Add("1", "success")

        Dim result As String = XmlUtil.setReportElement(original, "status", elementValues)
        Assert.AreEqual(expected, result)
    End Sub

    ''' <summary>
    ''' Checks that reportid is read from each report even when it is not the first child and other
    ''' children have their own nested elements.
    ''' </summary>
    <Test()> _
    Public Sub getChildNodeElementValue_Test()
        Dim xml As String = _
        "<root>" & _
        "<report>" & _
        "<transaccount>aamt</transaccount>" & _
        "<reportid>1</reportid>" & _
        "<filename>aamt-1.doc</filename>" & _
        "<patient>" & _
        "<mrn>01</mrn>" & _
        "<lastName>Doe</lastName>" & _
        "<firstName>Jane</firstName>" & _
        "</patient>" & _
        "<dictating>" & _
        "<firstName>Dick</firstName>" & _
        "<lastName>Wad</lastName>" & _
        "</dictating>" & _
        "<worktype>" & _
         "<name>Slow</name>" & _
        "</worktype>" & _
        "</report>" & _
        "<report>" & _
        "<transaccount>aamt</transaccount>" & _
        "<reportid>2</reportid>" & _
        "<filename>aamt-2.doc</filename>" & _
        "<patient>" & _
        "<mrn>301</mrn>" & _
        "<lastName>Brown</lastName>" & _
        "<firstName>Bobby</firstName>" & _
        "</patient>" & _
        "<dictating>" & _
        "<firstName>P</firstName>" & _
        "<lastName>Diddy</lastName>" & _
        "</dictating>" & _
        "<worktype>" & _
         "<name>Gansta</name>" & _
        "</worktype>" & _
        "<status>test</status>" & _
        "</report>" & _
    "</root>"

        ' The document is parsed here, and getChildNodeElementValue receives a node list rather
        ' than a string.
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml(xml)
        ' GetElementsByTagName matches report elements at any depth under root, here the two
        ' direct children.
        Dim xmlNodes As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("report")
        ' Collects one value per report, including empty strings, so list indexes line up with the
        ' reports.
        Dim reportIds As New ArrayList
        For Each xmlNode As Xml.XmlNode In xmlNodes
            ' Only direct children of each report are searched, so the names nested inside patient
            ' and dictating never interfere.
            reportIds.Add(XmlUtil.getChildNodeElementValue(xmlNode.ChildNodes, "reportid"))
        Next
        ' Reports come back in document order, so index 0 holds reportid 1.
        Assert.AreEqual("1", reportIds(0))
        ' Report 2 also contains a status element, which does not affect the reportid lookup.
        Assert.AreEqual("2", reportIds(1))
    End Sub

    ''' <summary>
    ''' Same documents without any reportid element, to check the value returned when the child is
    ''' absent.
    ''' </summary>
    <Test()> _
    Public Sub getChildNodeElementValue_NoReportId()
        ' Both reports keep all their other children, including nested firstName and lastName, but
        ' none is named reportid.
        Dim xml As String = _
        "<root>" & _
        "<report>" & _
        "<transaccount>aamt</transaccount>" & _
        "<filename>aamt-1.doc</filename>" & _
        "<patient>" & _
        "<mrn>01</mrn>" & _
        "<lastName>Doe</lastName>" & _
        "<firstName>Jane</firstName>" & _
        "</patient>" & _
        "<dictating>" & _
        "<firstName>Dick</firstName>" & _
        "<lastName>Wad</lastName>" & _
        "</dictating>" & _
        "<worktype>" & _
         "<name>Slow</name>" & _
        "</worktype>" & _
        "</report>" & _
        "<report>" & _
        "<transaccount>aamt</transaccount>" & _
        "<filename>aamt-2.doc</filename>" & _
        "<patient>" & _
        "<mrn>301</mrn>" & _
        "<lastName>Brown</lastName>" & _
        "<firstName>Bobby</firstName>" & _
        "</patient>" & _
        "<dictating>" & _
        "<firstName>P</firstName>" & _
        "<lastName>Diddy</lastName>" & _
        "</dictating>" & _
        "<worktype>" & _
         "<name>Gansta</name>" & _
        "</worktype>" & _
        "<status>test</status>" & _
        "</report>" & _
    "</root>"

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml(xml)
        Dim xmlNodes As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("report")
        Dim reportIds As New ArrayList
        ' Every report contributes an entry, so the list holds exactly two values.
        For Each xmlNode As Xml.XmlNode In xmlNodes
            reportIds.Add(XmlUtil.getChildNodeElementValue(xmlNode.ChildNodes, "reportid"))
        Next
        ' A missing reportid yields "", which setReportElement treats as leaving that report
        ' alone.
        Assert.AreEqual("", reportIds(0))
        ' The second report, which also has a status element, likewise yields an empty string.
        Assert.AreEqual("", reportIds(1))
    End Sub

End Class
