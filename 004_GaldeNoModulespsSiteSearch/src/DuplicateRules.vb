' Keeps a list of named regular expressions in an XML file under the module folder, and seeds the
' file with default patterns when it is missing. The patterns match both the query-string and the
' path forms of URLs, and they capture identifying parts into named groups such as id, fid and
' tid. Callers load the file as a DataSet or XmlDocument and may save an edited document back.
' GetXmlDocValues then pulls the pattern strings out in file order.
Imports System.Xml
Imports System.Web

Public Class DuplicateRules

    ''' <summary>
    ''' Fixed per instance; every method works on this one file.
    ''' </summary>
    Private strXMLPath As String = DotNetNuke.Common.Globals.ApplicationMapPath & "\DesktopModules\psSiteSearch\psSpiderRegExDups.xml"

    Public Function LoadRegExDupFile() As DataSet

        'Make sure config file exists
        If System.IO.File.Exists(strXMLPath) = False Then
            CreateRegExXMLFile(strXMLPath)
        End If
        Dim ds As New DataSet
        ' There is no Try block here, so a malformed file makes ReadXml throw to the caller.
        ds.ReadXml(strXMLPath)
        Return ds

    End Function

    ''' <summary>
    ''' A missing file is first filled with the default duplicate rules. It returns Nothing when the
    ''' file cannot be parsed.
    ''' </summary>
    Public Function LoadXmlDoc() As XmlDocument

        If System.IO.File.Exists(strXMLPath) = False Then CreateRegExXMLFile(strXMLPath)
        'load xmlDoc
        Dim objXMLDoc As New XmlDocument
        Try
            objXMLDoc.Load(strXMLPath)
            Return objXMLDoc
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Sub SaveXmlDoc(ByVal objXMLDoc As XmlDocument)

        'Save XML
        Try
            ' Save errors are caught and ignored.
            objXMLDoc.Save(strXMLPath)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only the text of each non-comment child is kept, so the name attributes are dropped. A
    ''' document without a dupPatterns element gives an empty list.
    ''' </summary>
    Public Function GetXmlDocValues(ByVal oXmlDocument As XmlDocument) As System.Collections.ArrayList
        Dim arrValues As New System.Collections.ArrayList

        'get all entries
        Dim root As XmlNode = oXmlDocument.SelectSingleNode("//dupPatterns")
        If root IsNot Nothing Then
            For Each child As XmlNode In root.ChildNodes
                If child IsNot Nothing Then
                    If child.NodeType <> XmlNodeType.Comment Then
                        arrValues.Add(child.InnerText)
                    End If
                End If
            Next
        End If

        Return arrValues

    End Function

    Private Sub CreateRegExXMLFile(ByVal strFilePath As String)
        Dim xwriter As New XmlTextWriter(strFilePath, System.Text.Encoding.UTF8)

        xwriter.WriteStartDocument()
        xwriter.WriteStartElement("dupPatterns")

        xwriter.Formatting = Formatting.Indented

        ' CDATA lets the patterns hold characters such as & and < without XML escaping.
        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "tabid")
        ' For "tabid=56&ctl=x", \d* backs off to "5" so that [^&] can take "6", giving id "56".
        ' The path form "tabid/56/" gives the same value through the second branch.
        xwriter.WriteCData("tabid=(?<id>\d*[^&])|tabid/(?<id>\d*[^/])")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "terms")
        xwriter.WriteCData("ctl=(?<id>terms*[^&])|ctl/(?<id>terms*[^/])")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "privacy")
        xwriter.WriteCData("ctl=(?<id>privacy*[^&])|ctl/(?<id>privacy*[^/])")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "linkclick")
        xwriter.WriteCData("linkclick.aspx\W*link=(?<id>[^&]+)|linkclick.aspx\W*fileticket=(?<id>[^&]+)")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "dnnforum")
        'match only the strings forumid/xxx/threadid/yyy/* and forumid=xxx&threadid=yyy&* to avoid
        'problems with other module urls
        xwriter.WriteCData("forumid/(?<fid>\d*[^/])(?:/threadid/(?<tid>\d*[^/]))?\w*(?:/threadpage/(?<pid>\d*[^/]))?|forumid=(?<fid>\d*[^&])(?:&threadid=(?<tid>\d*[^&]))?\w*(?:&threadpage=(?<pid>\d*[^&]))?")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "dnnblog")
        ' Same shape as the tabid rule, with the entryid number captured into id from either URL
        ' form.
        xwriter.WriteCData("entryid=(?<id>\d*[^&])|entryid/(?<id>\d*[^/])")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "activeforum")
        xwriter.WriteCData("forumid/(?<fid>\d*[^/])(?:/page/(?<paid>\d*[^/]))?\w*(?:/postid/(?<poid>\d*[^/]))?|forumid=(?<fid>\d*[^&])(?:&page=(?<paid>\d*[^&]))?\w*(?:&postid=(?<poid>\d*[^&]))?")
        xwriter.WriteEndElement()

        xwriter.WriteStartElement("dupRegEx")
        xwriter.WriteAttributeString("name", "multilanguage")
        ' For "language=en-US&x", \w* takes "en", the hyphen matches, \w* takes "US" and the
        ' optional [^&] takes nothing, so id is "en-US".
        xwriter.WriteCData("language=(?<id>\w*-?\w*[^&]?)|language/(?<id>\w*-?\w*[^/])")
        xwriter.WriteEndElement()

        ' Closes dupPatterns after all eight default rules.
        xwriter.WriteEndElement()

        xwriter.WriteEndDocument()
        xwriter.Close()
    End Sub

End Class
