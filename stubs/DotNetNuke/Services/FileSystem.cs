// Stand-in for DNN: DotNetNuke.Services.FileSystem, only what the modules call. Folders and files are
// rows of the host tables Folders and Files; the files themselves lie under the portal's home
// directory (FolderPath "" is the home directory, "Images/" a folder below it).
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;
using DotNetNuke.Common;
using DotNetNuke.ComponentModel;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Host;

namespace DotNetNuke.Services.FileSystem
{
    public partial interface IFolderInfo
    {
        int FolderID { get; }
        int PortalID { get; }
        string FolderPath { get; }
        string PhysicalPath { get; }
    }

    public partial interface IFileInfo
    {
        int FileId { get; }
        int PortalId { get; }
        string FileName { get; }
        string Folder { get; }
        string PhysicalPath { get; }
    }

    public partial class FolderInfo : IFolderInfo
    {
        public int FolderID { get; set; }
        public int PortalID { get; set; }
        public string FolderPath { get; set; }
        public string PhysicalPath { get { return Path.Combine(new PortalController().GetPortal(PortalID).HomeDirectoryMapPath, FolderPath); } }
    }

    public partial class FileInfo : IFileInfo
    {
        public int FileId { get; set; }
        public int PortalId { get; set; }
        public string FileName { get; set; }
        public string Folder { get; set; }
        public string PhysicalPath { get { return Path.Combine(new PortalController().GetPortal(PortalId).HomeDirectoryMapPath, Folder, FileName); } }
    }

    public partial interface IFolderManager
    {
        IFolderInfo AddFolder(int portalId, string folderPath);
        IFolderInfo GetFolder(int portalId, string folderPath);
        IFolderInfo GetFolder(int folderId);
        IEnumerable<IFileInfo> GetFiles(IFolderInfo folder);
    }

    public partial class FolderManager : ComponentBase<IFolderManager, FolderManager>, IFolderManager
    {
        /// <summary>"a\b" and "/a/b" become "a/b/"; the home directory is "".</summary>
        internal static string Normalize(string folderPath)
        {
            string p = (folderPath ?? "").Replace('\\', '/').Trim('/');
            return p == "" ? "" : p + "/";
        }

        private static IFolderInfo Folder(string where, params object[] args)
        {
            var r = HostDb.Query("SELECT * FROM Folders WHERE " + where, args).FirstOrDefault();
            return r == null ? null : new FolderInfo { FolderID = r.Int("FolderID"), PortalID = r.Int("PortalID"), FolderPath = r.Str("FolderPath") };
        }

        public IFolderInfo GetFolder(int portalId, string folderPath) { return Folder("PortalID = @0 AND FolderPath = @1", portalId, Normalize(folderPath)); }

        public IFolderInfo GetFolder(int folderId) { return Folder("FolderID = @0", folderId); }

        /// <summary>
        /// An existing folder is returned here rather than rejected, whereas DNN throws when the
        /// folder already exists.
        /// </summary>
        public IFolderInfo AddFolder(int portalId, string folderPath)
        {
            IFolderInfo folder = GetFolder(portalId, folderPath);
            if (folder == null)
            {
                HostDb.Execute("INSERT INTO Folders (PortalID, FolderPath) VALUES (@0, @1)", portalId, Normalize(folderPath));
                folder = GetFolder(portalId, folderPath);
            }
            Directory.CreateDirectory(folder.PhysicalPath);
            return folder;
        }

        public IEnumerable<IFileInfo> GetFiles(IFolderInfo folder)
        {
            return FileManager.Files("f.FolderID = @0", folder.FolderID);
        }
    }

    public partial interface IFileManager
    {
        IFileInfo GetFile(int fileID);
        IFileInfo GetFile(IFolderInfo folder, string fileName);
        IFileInfo GetFile(int portalId, string relativePath);
        string GetUrl(IFileInfo file);
        Stream GetFileContent(IFileInfo file);
        IFileInfo AddFile(IFolderInfo folder, string fileName, Stream fileContent, bool overwrite);
        IFileInfo AddFile(IFolderInfo folder, string fileName, Stream fileContent, bool overwrite, bool checkPermissions, string contentType);
    }

    public partial class FileManager : ComponentBase<IFileManager, FileManager>, IFileManager
    {
        internal static List<IFileInfo> Files(string where, params object[] args)
        {
            return HostDb.Query("SELECT f.*, d.FolderPath FROM Files f JOIN Folders d ON d.FolderID = f.FolderID WHERE " + where + " ORDER BY f.FileID", args)
                .Select(r => (IFileInfo)new FileInfo
                {
                    FileId = r.Int("FileID"), PortalId = r.Int("PortalID"), FileName = r.Str("FileName"), Folder = r.Str("FolderPath")
                }).ToList();
        }

        public IFileInfo GetFile(int fileID) { return Files("f.FileID = @0", fileID).FirstOrDefault(); }

        public IFileInfo GetFile(IFolderInfo folder, string fileName)
        {
            return folder == null ? null : Files("f.FolderID = @0 AND f.FileName = @1", folder.FolderID, fileName).FirstOrDefault();
        }

        /// <summary>relativePath is the path below the home directory, e.g. "Images/a.jpg".</summary>
        public IFileInfo GetFile(int portalId, string relativePath)
        {
            string path = (relativePath ?? "").Replace('\\', '/');
            int slash = path.LastIndexOf('/');
            return GetFile(new FolderManager().GetFolder(portalId, slash < 0 ? "" : path.Substring(0, slash)), path.Substring(slash + 1));
        }

        public string GetUrl(IFileInfo file)
        {
            return Globals.ApplicationPath + "/" + new PortalController().GetPortal(file.PortalId).HomeDirectory + "/" + file.Folder + file.FileName;
        }

        public Stream GetFileContent(IFileInfo file) { return File.OpenRead(file.PhysicalPath); }

        public IFileInfo AddFile(IFolderInfo folder, string fileName, Stream fileContent, bool overwrite)
        {
            return AddFile(folder, fileName, fileContent, overwrite, false, MimeMapping.GetMimeMapping(fileName));
        }

        /// <summary>Writes the file into the folder and records it; an existing file is replaced only with overwrite.</summary>
        public IFileInfo AddFile(IFolderInfo folder, string fileName, Stream fileContent, bool overwrite, bool checkPermissions, string contentType)
        {
            // checkPermissions is ignored in this stub, and the file's extension is not checked
            // against the allowed list, whereas DNN checks both before it stores the file.
            IFileInfo existing = GetFile(folder, fileName);
            if (existing != null && !overwrite) throw new IOException("The file " + fileName + " already exists.");
            Directory.CreateDirectory(folder.PhysicalPath);
            string target = Path.Combine(folder.PhysicalPath, fileName);
            using (FileStream fs = File.Create(target)) fileContent.CopyTo(fs);
            long size = new System.IO.FileInfo(target).Length;
            if (existing != null)
            {
                HostDb.Execute("UPDATE Files SET Size = @0, ContentType = @1, LastModifiedOnDate = NOW() WHERE FileID = @2", size, contentType ?? "", existing.FileId);
                return existing;
            }
            HostDb.Execute("INSERT INTO Files (PortalID, FolderID, FileName, Extension, Size, ContentType) VALUES (@0, @1, @2, @3, @4, @5)",
                folder.PortalID, folder.FolderID, fileName, Path.GetExtension(fileName).TrimStart('.'), size, contentType ?? "");
            return GetFile(folder, fileName);
        }
    }

    public partial interface IPathUtils
    {
        string StripFolderPath(string originalPath);
        string FormatFolderPath(string folderPath);
    }

    public partial class PathUtils : ComponentBase<IPathUtils, PathUtils>, IPathUtils
    {
        /// <summary>Drops a leading portal number ("0/" or "0\").</summary>
        public string StripFolderPath(string originalPath) { return Regex.Replace(originalPath ?? "", @"^\d+[\\/]", ""); }

        /// <summary>Ends a non-empty folder path with "/".</summary>
        public string FormatFolderPath(string folderPath)
        {
            return string.IsNullOrEmpty(folderPath) || folderPath.EndsWith("/") ? folderPath : folderPath + "/";
        }
    }
}
