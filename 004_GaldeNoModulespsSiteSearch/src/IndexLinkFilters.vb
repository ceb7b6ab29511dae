' Manages a per-site list of link filter strings stored in an XML file under the module folder.
' The file is created with an empty indexlinkfilters root when it is missing. Callers load it as a
' DataSet or XmlDocument, edit and save it, and extract the filter text with GetXmlDocValues.
' GetSiteLinkFilters reads the file again on each call and returns one site's nodes.
Imports System.Xml
Imports System.Web

Public Class IndexLinkFilters

    Private strXMLPath As String = DotNetNuke.Common.Globals.ApplicationMapPath & "\DesktopModules\psSiteSearch\psIndexLinkFilters.xml"

    Public Function LoadLinkFilterFile() As DataSet

        'Make sure config file exists
        If System.IO.File.Exists(strXMLPath) = False Then
            CreateXMLFile(strXMLPath)
        End If
        Dim ds As New DataSet
        ' If parsing fails, the file is replaced with an empty one and read again, so existing
        ' entries are lost. A failure on the second read reaches the caller.
        Try
            ds.ReadXml(strXMLPath)
        Catch ex As Exception
            'the file has probably been overwritten with something else, recreate it
            CreateXMLFile(strXMLPath)
            ds.ReadXml(strXMLPath)
        End Try

        Return ds

    End Function

    Public Sub CheckLinkFilterFileExists()
        'Make sure config file exists
        If System.IO.File.Exists(strXMLPath) = False Then
            CreateXMLFile(strXMLPath)
        End If
    End Sub

    Public Function LoadXmlDoc() As XmlDocument

        'load xmlDoc
        Dim objXMLDoc As New XmlDocument
        Try
            ' This call sits inside the Try, so a failure to create the file also ends in Nothing.
            CheckLinkFilterFileExists()
            objXMLDoc.Load(strXMLPath)
            Return objXMLDoc
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reports success as True and any save error as False.
    ''' </summary>
    Public Function SaveXmlDoc(ByVal objXMLDoc As XmlDocument) As Boolean
        'Save XML
        Try
            objXMLDoc.Save(strXMLPath)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A negative intSiteID returns the text of every non-comment child of the root. Otherwise only
    ''' indexlinkfilter elements whose site attribute matches the number as text are kept, and their
    ''' text is returned unchanged.
    ''' </summary>
    Public Function GetXmlDocValues(ByVal oXmlDocument As XmlDocument, ByVal intSiteID As Integer) As System.Collections.ArrayList
        Dim arrValues As New System.Collections.ArrayList
        If intSiteID >= 0 Then
            'get data for specified site
            Dim nodes As XmlNodeList = oXmlDocument.SelectNodes("indexlinkfilters/indexlinkfilter[@site = '" & intSiteID & "']")
            If nodes IsNot Nothing Then
                For Each node As XmlNode In nodes
                    If node IsNot Nothing Then
                        If node.NodeType <> XmlNodeType.Comment Then
                            arrValues.Add(node.InnerText)
                        End If
                    End If
                Next
            End If
        Else
            'get all entries
            Dim root As XmlNode = oXmlDocument.SelectSingleNode("//indexlinkfilters")
            If root IsNot Nothing Then
                For Each child As XmlNode In root.ChildNodes
                    If child IsNot Nothing Then
                        If child.NodeType <> XmlNodeType.Comment Then
                            arrValues.Add(child.InnerText)
                        End If
                    End If
                Next
            End If
        End If

        Return arrValues

    End Function

    Public Function GetSiteLinkFilters(ByVal intSiteID As Integer) As XmlNodeList
        Return LoadXmlDoc().SelectNodes("indexlinkfilters/indexlinkfilter[@site = '" & intSiteID & "']")
    End Function

    Private Sub CreateXMLFile(ByVal strFilePath As String)
        ' Overwrites the file with an XML declaration and an empty root element.
        Dim xwriter As New XmlTextWriter(strFilePath, System.Text.Encoding.UTF8)

        xwriter.WriteStartDocument()
        xwriter.WriteStartElement("indexlinkfilters")

        xwriter.Formatting = Formatting.Indented

        xwriter.WriteEndElement()

        xwriter.WriteEndDocument()
        xwriter.Close()
    End Sub

End Class
