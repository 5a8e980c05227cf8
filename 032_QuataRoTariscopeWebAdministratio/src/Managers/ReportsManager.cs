/*
 * Finds RDL report files in the standard, shared and user report folders, whose paths come from
 * TariscopeSettings.Paths, and turns each one into a light model through ReportModel. Sharing
 * copies a report into the shared folder together with its ".xml" manifest, and unsharing deletes
 * both. It parses an RDL file's parameters into the variables a user fills in before a run. It
 * also lists and deletes a user's finished output files in the temporary reports folder. Apart
 * from constants, no state is kept between calls.
 */
using QuataRo.Tariscope.WebAdministration.Reporting.Enums;
using QuataRo.Tariscope.WebAdministration.Reporting.Models;
using QuataRo.Tariscope.WebAdministration.Reporting.Resources;
using QuataRo.Tariscope.WebAdministration.Settings;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace QuataRo.Tariscope.WebAdministration.Reporting.Managers
{
    /// <summary>
    /// Lists, shares and describes the RDL report files of the report folders, and the finished
    /// reports that each user keeps in the temporary reports folder.
    /// </summary>
    public class ReportsManager
    {
        private const string REPORT_PATTERN = "*.rdl";
        /// <summary>
        /// The manifest sits beside the report, with this suffix added to the full file name:
        /// "Calls.rdl" has the manifest "Calls.rdl.xml".
        /// </summary>
        private const string MANIFEST_EXTENSION = ".xml";

        /// <summary>
        /// Output formats a report can be run to, by the name ReportRunData takes.
        /// </summary>
        private static readonly Dictionary<string, string> ExportFormats = new Dictionary<string, string>
        {
            { "PDF", "PDF" },
            { "HTML5", "HTML" },
            { "EXCELOPENXML", "Excel" },
            { "WORDOPENXML", "Word" }
        };

        /// <summary>
        /// The folders of the standard reports, by path, with their display names.
        /// </summary>
        public Dictionary<string, string> GetFolders()
        {
            // Keyed by full folder path, so two folders with the same display name cannot collide.
            var result = new Dictionary<string, string>();

            // Only direct subfolders are listed, ordered by path. The display name is the resource
            // "ReportFolder_" plus the folder name, e.g. "ReportFolder_Calls". If that resource is
            // missing, the bare folder name is used.
            foreach (var folder in Directory.GetDirectories(TariscopeSettings.Paths.ReportsPath).OrderBy(x => x))
            {
                string name = Path.GetFileName(folder);
                result.Add(folder, Resource.ResourceManager.GetString("ReportFolder_" + name) ?? name);
            }

            return result;
        }

        public List<LightReportModel> GetReports(string FolderName)
        {
            // FolderName is used as a path. Only files directly inside it are read, and a missing
            // folder gives an empty list.
            return LoadReports(FolderName, SearchOption.TopDirectoryOnly);
        }

        public List<LightReportModel> GetSharedReports()
        {
            return LoadReports(TariscopeSettings.Paths.SharedReportsPath, SearchOption.TopDirectoryOnly);
        }

        public List<LightReportModel> GetAllReports()
        {
            // Standard reports are read from every subfolder; shared and user reports are read
            // from the top level only. A report shared from another folder is therefore returned
            // twice: once from where it lives and once from the shared folder.
            var result = LoadReports(TariscopeSettings.Paths.ReportsPath, SearchOption.AllDirectories);
            result.AddRange(LoadReports(TariscopeSettings.Paths.SharedReportsPath, SearchOption.TopDirectoryOnly));
            result.AddRange(LoadReports(TariscopeSettings.Paths.UserReportsPath, SearchOption.TopDirectoryOnly));

            return result;
        }

        /// <summary>
        /// Reports whose name or file name contains the text, in any case; an empty text keeps all.
        /// </summary>
        public List<LightReportModel> Search(List<LightReportModel> Reports, string SearchParam)
        {
            // A blank search returns the very list that was passed in, not a copy.
            if (string.IsNullOrWhiteSpace(SearchParam))
                return Reports;

            // A null name or file name counts as empty, so it never matches. For example, "call"
            // matches the name "Calls by month".
            return Reports.Where(x => (x.Name ?? string.Empty).Contains(SearchParam, StringComparison.OrdinalIgnoreCase)
                                   || (x.FileName ?? string.Empty).Contains(SearchParam, StringComparison.OrdinalIgnoreCase)).ToList();
        }

        /// <summary>
        /// Copies the report and its manifest into the shared folder.
        /// </summary>
        public bool MakeReportPublic(string ReportFilePath)
        {
            try
            {
                // A missing source file gives false and leaves the shared folder untouched.
                if (!File.Exists(ReportFilePath))
                    return false;

                string destination = Path.Combine(TariscopeSettings.Paths.SharedReportsPath, Path.GetFileName(ReportFilePath));
                // If the report already is the shared copy, nothing is copied and the call counts
                // as success. Full paths are compared in any case.
                if (string.Equals(Path.GetFullPath(ReportFilePath), Path.GetFullPath(destination), StringComparison.OrdinalIgnoreCase))
                    return true;

                // Overwrites any shared report with the same file name from another folder. The
                // report is copied before its manifest, so an exception on the manifest copy
                // leaves the report shared and returns false.
                File.Copy(ReportFilePath, destination, true);
                // A report without a manifest is shared alone.
                if (File.Exists(ReportFilePath + MANIFEST_EXTENSION))
                    File.Copy(ReportFilePath + MANIFEST_EXTENSION, destination + MANIFEST_EXTENSION, true);

                return true;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return false;
            }
        }

        /// <summary>
        /// Removes the shared copy of the report and its manifest.
        /// </summary>
        public bool MakeReportPrivate(string ReportFilePath)
        {
            try
            {
                // Only the file name is used. For example, "/any/Calls.rdl" removes the shared
                // "Calls.rdl", even when the given path is the shared file itself.
                string shared = Path.Combine(TariscopeSettings.Paths.SharedReportsPath, Path.GetFileName(ReportFilePath));
                if (!File.Exists(shared))
                    return false;

                File.Delete(shared);
                if (File.Exists(shared + MANIFEST_EXTENSION))
                    File.Delete(shared + MANIFEST_EXTENSION);

                return true;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return false;
            }
        }

        /// <summary>
        /// The description, screenshot and authorship of a report, or null when the file is missing.
        /// </summary>
        public ReportModel GetMetadataInfo(string ReportFile)
        {
            // Callers must handle null for a blank path or a missing file.
            if (string.IsNullOrWhiteSpace(ReportFile) || !File.Exists(ReportFile))
                return null;

            return new ReportModel(ReportFile);
        }

        /// <summary>
        /// The parameters of an RDL report as the variables the user fills in before running it.
        /// </summary>
        public RdlReportInfo LoadReportInfo(string ReportFile)
        {
            // Every report offers the same four formats, whatever the file contains.
            var info = new RdlReportInfo();
            foreach (var format in ExportFormats)
                info.ExportFormats.Add(format.Key, format.Value);

            var document = new XmlDocument();
            // With no resolver, loading does not fetch external entities or DTDs. Malformed XML
            // throws, and the exception is not caught here.
            document.XmlResolver = null;
            document.Load(ReportFile);

            var nsmgr = new XmlNamespaceManager(document.NameTable);
            // Binds "r" to whatever namespace the root element declares, so the XPath queries work
            // for any RDL schema version.
            nsmgr.AddNamespace("r", document.DocumentElement.NamespaceURI);

            info.Language = document.SelectSingleNode("r:Report/r:Language", nsmgr)?.InnerText ?? string.Empty;

            foreach (XmlNode parameter in document.SelectNodes("r:Report/r:ReportParameters/r:ReportParameter", nsmgr))
            {
                // A parameter is optional if either Nullable or AllowBlank is "true". For example,
                // AllowBlank true with no Nullable element is not required. Name is null when the
                // attribute is absent.
                var variable = new ReportVariable
                {
                    Name = parameter.Attributes["Name"]?.Value,
                    Description = parameter.SelectSingleNode("r:Prompt", nsmgr)?.InnerText ?? string.Empty,
                    IsRequired = !(IsTrue(parameter, "r:Nullable", nsmgr) || IsTrue(parameter, "r:AllowBlank", nsmgr)),
                    Type = GetVariableType(parameter, nsmgr)
                };

                // Default values are added in document order.
                foreach (XmlNode value in parameter.SelectNodes("r:DefaultValue/r:Values/r:Value", nsmgr))
                    variable.Values.Add(value.InnerText);

                info.Variables.Add(variable);
            }

            return info;
        }

        /// <summary>
        /// The name from the report's manifest, else its file name.
        /// </summary>
        public string GetReportName(string ReportFilePath)
        {
            if (string.IsNullOrWhiteSpace(ReportFilePath))
                return string.Empty;

            // A missing file still gets a name from its path: "/r/Calls.rdl" gives "Calls".
            if (!File.Exists(ReportFilePath))
                return Path.GetFileNameWithoutExtension(ReportFilePath);

            return new ReportModel(ReportFilePath).Data.Name;
        }

        /// <summary>
        /// The finished reports of a user: output files whose names begin with the user name.
        /// </summary>
        public List<ReportHistoryItem> GetSavedReports(string UserName)
        {
            // Newest first, by last write time.
            return GetSavedFiles(UserName)
                .Select(x => new ReportHistoryItem { FileName = Path.GetFileName(x), FileDate = File.GetLastWriteTime(x) })
                .OrderByDescending(x => x.FileDate)
                .ToList();
        }

        public void ClearSavedReports(string UserName)
        {
            // Each failed delete is logged and skipped, so one locked file does not stop the rest.
            foreach (var file in GetSavedFiles(UserName))
            {
                try
                {
                    File.Delete(file);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
        }

        #region Helpers

        private static List<LightReportModel> LoadReports(string Folder, SearchOption Option)
        {
            var result = new List<LightReportModel>();

            // A blank or missing folder gives an empty list instead of an exception.
            if (string.IsNullOrWhiteSpace(Folder) || !Directory.Exists(Folder))
                return result;

            // Files are sorted by full path, and each one's model is built by ReportModel.
            foreach (var file in Directory.GetFiles(Folder, REPORT_PATTERN, Option).OrderBy(x => x))
                result.Add(new ReportModel(file).Data);

            return result;
        }

        private static IEnumerable<string> GetSavedFiles(string UserName)
        {
            // A blank user name returns nothing, so it never matches every file.
            if (string.IsNullOrWhiteSpace(UserName))
                return Enumerable.Empty<string>();

            // Names must start with the user name and a hyphen, in any case. For example, "admin"
            // matches "Admin-Calls.pdf" but not "administrator-Calls.pdf".
            return Directory.GetFiles(TariscopeSettings.Paths.TempReportsFolder)
                .Where(x => Path.GetFileName(x).StartsWith(UserName + "-", StringComparison.OrdinalIgnoreCase));
        }

        private static bool IsTrue(XmlNode Parameter, string XPath, XmlNamespaceManager Nsmgr)
        {
            // Anything but "true" in any case is false, including a missing element or "1".
            return string.Equals(Parameter.SelectSingleNode(XPath, Nsmgr)?.InnerText, "true", StringComparison.OrdinalIgnoreCase);
        }

        private static VariableType GetVariableType(XmlNode Parameter, XmlNamespaceManager Nsmgr)
        {
            // MultiValue or any ValidValues element makes the parameter a list before DataType is
            // checked. For example, an Integer parameter with valid values is a List.
            if (IsTrue(Parameter, "r:MultiValue", Nsmgr) || Parameter.SelectSingleNode("r:ValidValues", Nsmgr) != null)
                return VariableType.List;

            // Integer and Float map to Number, DateTime to Date and Boolean to Bool. String, any
            // other type or a missing DataType falls to Text.
            switch (Parameter.SelectSingleNode("r:DataType", Nsmgr)?.InnerText)
            {
                case "Integer":
                case "Float":
                    return VariableType.Number;
                case "DateTime":
                    return VariableType.Date;
                case "Boolean":
                    return VariableType.Bool;
                default:
                    return VariableType.Text;
            }
        }

        #endregion
    }
}
