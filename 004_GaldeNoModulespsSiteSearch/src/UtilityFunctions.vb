Imports DotNetNuke.Common.Utilities.Config
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.Log
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Common

''' <summary>
''' Shared helpers for folder paths, admin logging, platform version lookup and DataTable building
''' and CSV export.
''' </summary>
Public Class UtilityFunctions

    Public Shared Function GetDNNFolderPath(PortalId As Integer, FolderID As Integer) As String
        Dim objPortalController As New PortalController
        Dim objPortal As PortalInfo = objPortalController.GetPortal(PortalId)
        Dim folderInfo As FolderInfo
        folderInfo = FolderManager.Instance.GetFolder(FolderID)
        ' The result is the folder's path under the portal's home directory.
        Return objPortal.HomeDirectoryMapPath & folderInfo.FolderPath
    End Function

    Public Shared Sub LogToDNNEventLog(ByVal strEntryTitle As String, ByVal strEntryValue As String)
        Dim log As New DotNetNuke.Services.Log.EventLog.EventLogController
        Dim objEventLogInfo As New DotNetNuke.Services.Log.EventLog.LogInfo
        ' Entries go in under the ADMIN_ALERT log type with a single title and value property.
        objEventLogInfo.LogTypeKey = "ADMIN_ALERT"
        objEventLogInfo.AddProperty(strEntryTitle, strEntryValue)
        log.AddLog(objEventLogInfo)
    End Sub

    Public Shared Function GetDNNVersion() As Double
        Dim dblDNNVersion As Double
        ' The version is cached under one fixed key for 24 hours, so an upgrade may show up only
        ' after the cache entry expires.
        Dim strKey As String = "psSiteSearchDNNVersion"
        Dim objResult As Object = DataCache.GetCache(strKey)
        If objResult Is Nothing Then
            Dim objVersion As Version = Assembly.GetAssembly(GetType(DotNetNuke.Common.Globals)).GetName().Version
            Dim result As Double
            ' Only Major.Minor is kept, e.g. version 9.4.x reads as 9.4 in any culture; 7.3 is used
            ' whenever parsing fails.
            If Double.TryParse(objVersion.Major.ToString() & "." & objVersion.Minor.ToString(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result) Then
                dblDNNVersion = result
            Else
                dblDNNVersion = 7.3
            End If
            DataCache.SetCache(strKey, dblDNNVersion, New TimeSpan(24, 0, 0))
        Else
            Dim result As Double
            ' The cached value was stored as a Double and is read back through its text form, with
            ' the same 7.3 fallback.
            If Double.TryParse(CStr(objResult), result) Then
                dblDNNVersion = result
            Else
                dblDNNVersion = 7.3
            End If
        End If
        Return dblDNNVersion
    End Function

    ''' <summary>
    ''' The header row holds the column names. Each row has one field per column with a comma
    ''' between fields, and DBNull cells are left empty. A field holding a comma, quote or line break
    ''' is put in quotes, with its quotes doubled. An empty table gives the header line only.
    ''' </summary>
    Public Function CreateCSVFileInMemory(ByVal dt As DataTable) As String

        Dim sw As New StringWriter

        'first write out the header row
        'count the number of columns in the table
        Dim icolcount As Integer = dt.Columns.Count
        Dim z As Integer
        For z = 0 To icolcount - 1
            sw.Write(dt.Columns(z))
            If z < icolcount - 1 Then
                sw.Write(",")
            End If
        Next
        sw.Write(sw.NewLine)

        Dim dr As DataRow
        For Each dr In dt.Rows
            For i As Integer = 0 To icolcount - 1
                If Not Convert.IsDBNull(dr(i)) Then
                    Dim strField As String = dr(i).ToString
                    If strField.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) <> -1 Then
                        strField = """" & strField.Replace("""", """""") & """"
                    End If
                    sw.Write(strField)
                End If
                If i < icolcount - 1 Then
                    sw.Write(",")
                End If
            Next
            sw.Write(sw.NewLine)
        Next
        sw.Close()

        ' Closing a StringWriter keeps its buffer, so ToString still returns the full text.
        Return sw.ToString

    End Function

    ''' <summary>
    ''' Makes one row per item and one column per property. Column names come from the same
    ''' TypeDescriptor set that CreateTable uses, so every property has a column. An empty list
    ''' gives a table with columns but no rows.
    ''' </summary>
    Function ConvertTo(Of T)(ByVal list As IList(Of T)) As DataTable

        Dim table As DataTable = CreateTable(Of T)()
        Dim entityType As Type = GetType(T)

        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(entityType)

        For Each item As T In list

            Dim row As DataRow = table.NewRow()

            For Each prop As PropertyDescriptor In properties
                row(prop.Name) = If(prop.GetValue(item), DBNull.Value)
            Next

            table.Rows.Add(row)

        Next

        Return table

    End Function

    Function CreateTable(Of T)() As DataTable

        Dim entityType As Type = GetType(T)
        ' The table is named after the type, and each column takes the property's own type, or
        ' the underlying type of a nullable one, which a column cannot take.
        Dim table As DataTable = New DataTable(entityType.Name)
        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(entityType)

        For Each prop As PropertyDescriptor In properties
            table.Columns.Add(prop.Name, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
        Next

        Return table

    End Function

End Class
