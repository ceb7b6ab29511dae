' Stores per-site directory paths in an XML config file under the module's folder in the DNN
' application. The file is created with an empty dirPaths root the first time it is accessed. It
' can be read as a DataSet or as an XmlDocument, edited by the caller and written back with
' SaveXmlDoc. GetXmlDocValues turns the entries of a loaded document into full paths.
' GetSiteDirPaths reads the file again on each call and returns one site's raw nodes.
Imports System.Xml
Imports System.Web

Public Class DirectoryPaths

    ''' <summary>
    ''' Built once per instance; every method of the class reads or writes this one file.
    ''' </summary>
    Private strXMLPath As String = DotNetNuke.Common.Globals.ApplicationMapPath & "\DesktopModules\psSiteSearch\psDirPaths.config"

    Public Function LoadDirPathsFile() As DataSet

        'Make sure config file exists
        If System.IO.File.Exists(strXMLPath) = False Then
            CreateXMLFile(strXMLPath)
        End If
        Dim ds As New DataSet
        ds.ReadXml(strXMLPath)
        Return ds

    End Function

    Public Function LoadXmlDoc() As XmlDocument

        'Make sure config files exists
        If System.IO.File.Exists(strXMLPath) = False Then
            CreateXMLFile(strXMLPath)
        End If

        'load xmlDoc
        Dim objXMLDoc As New XmlDocument
        Try
            objXMLDoc.Load(strXMLPath)
            Return objXMLDoc
        Catch ex As Exception
            ' A file that cannot be parsed yields Nothing rather than an exception, so callers
            ' must check the result.
            Return Nothing
        End Try

    End Function

    Public Sub SaveXmlDoc(ByVal objXMLDoc As XmlDocument)

        'Save XML
        Try
            ' Any save error is caught and dropped, leaving the caller no sign that the file was
            ' not written.
            objXMLDoc.Save(strXMLPath)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' A negative intSiteID returns every non-comment child of the root. Zero or above keeps only
    ''' dirPath elements whose site attribute equals that number compared as text.
    ''' </summary>
    Public Function GetXmlDocValues(ByVal oXmlDocument As XmlDocument, ByVal intSiteID As Integer, ByVal strPortalRootFolder As String) As System.Collections.ArrayList
        Dim arrValues As New System.Collections.ArrayList
        If intSiteID >= 0 Then
            'get data for specified site
            Dim nodes As XmlNodeList = oXmlDocument.SelectNodes("dirPaths/dirPath[@site = '" & intSiteID & "']")
            If nodes IsNot Nothing Then
                For Each node As XmlNode In nodes
                    If node IsNot Nothing Then
                        If node.NodeType <> XmlNodeType.Comment Then
                            ' Text holding ":\" is treated as a drive path and kept as is. Other
                            ' text is appended to strPortalRootFolder with no separator added, so
                            ' "C:\web\Portals\0\" and "docs" give "C:\web\Portals\0\docs".
                            If node.InnerText.Contains(":\") Then
                                arrValues.Add(node.InnerText) 'absolute path
                            Else
                                arrValues.Add(strPortalRootFolder & node.InnerText) 'relative path
                            End If
                        End If
                    End If
                Next
            End If
        Else
            'get all entries
            Dim root As XmlNode = oXmlDocument.SelectSingleNode("//dirPaths")
            If root IsNot Nothing Then
                For Each child As XmlNode In root.ChildNodes
                    If child IsNot Nothing Then
                        If child.NodeType <> XmlNodeType.Comment Then
                            If child.InnerText.Contains(":\") Then
                                arrValues.Add(child.InnerText) 'absolute path
                            Else
                                arrValues.Add(strPortalRootFolder & child.InnerText) 'relative path
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Return arrValues

    End Function

    Public Function GetSiteDirPaths(ByVal intSiteID As Integer) As XmlNodeList
        Return LoadXmlDoc().SelectNodes("dirPaths/dirPath[@site = '" & intSiteID & "']")
    End Function

    Private Sub CreateXMLFile(ByVal strFilePath As String)
        ' Overwrites any file at the path with an XML declaration and an empty dirPaths element.
        Dim xwriter As New XmlTextWriter(strFilePath, System.Text.Encoding.UTF8)

        xwriter.WriteStartDocument()
        xwriter.WriteStartElement("dirPaths")

        xwriter.Formatting = Formatting.Indented

        xwriter.WriteEndElement()

        xwriter.WriteEndDocument()
        xwriter.Close()
    End Sub

End Class
