/*
 * Locates and loads saved grid views stored as files under configured folders: standard views per
 * UI language, shared views, per-user folders with optional group subfolders, and personal-area
 * folders. All enumerations except EnumerateUserGroups lazily yield ViewInfo entries through
 * Enumerate. Read turns one entry into a FilterGridView, choosing a parser by file extension.
 * Exist instead rebuilds the expected file path from a ViewModel's owner type. Also holds a
 * search-condition class and a field-reordering helper.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using QuataRo.Shared.Extensions;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Extensions;
using QuataRo.Tariscope.WebAdministration.TariscopeViews.Models;
using QuataRo.Tariscope.WebAdministration.Settings;
using System.Collections;

namespace QuataRo.Tariscope.WebAdministration.TariscopeViews.Helpers
{
    /// <summary>
    /// Объект с условиями для поиска
    /// </summary>
    public class SearchItem
    {
        /// <summary>
        /// Является ли условие поиска активным (заполненым)
        /// </summary>
        public bool IsEnabled
        {
            // Only non-whitespace text enables the condition; SearchColumn, Full and Reg are not
            // considered.
            get { return (!string.IsNullOrWhiteSpace(this.SearchText)); }
        }
        /// <summary>
        /// Текст, по которому выполняется поиск 
        /// </summary>
        public string SearchText { get; set; }
        /// <summary>
        /// Имя столбца, в котором выполняется поиск
        /// </summary>
        public string SearchColumn { get; set; }
        /// <summary>
        /// Полное совпадение? (в противном случае - совпадение с началом)
        /// </summary>
        public bool Full { get; set; }
        /// <summary>
        /// Использовать регулярные выражения?
        /// </summary>
        public bool Reg { get; set; }
    }

    public class TariscopeViewLoader
    {
        public static IEnumerable<FileInfoBase> EnumerateStandart()
        {
            // Because the method is an iterator, the culture is read when enumeration starts, on
            // the enumerating thread, not when the method is called; with UI culture ru-RU the
            // folder is StandartViewsPath/ru.
            var nowLanguageCulture = Thread.CurrentThread.CurrentUICulture;
            var path = Path.Combine(TariscopeSettings.StandartViewsPath, nowLanguageCulture.TwoLetterISOLanguageName);
            foreach (var x in Enumerate(path)) yield return x;
        }

        public static IEnumerable<FileInfoBase> EnumerateShared()
        {
            foreach (var x in Enumerate(TariscopeSettings.SharedViewsPath)) yield return x;
        }

        public static IEnumerable<string> EnumerateUserGroups(string userEmail)
        {
            var path = Path.Combine(TariscopeSettings.RootViewsPath, userEmail);
            // Unlike the file enumerations this does not create the folder, and each yielded
            // string is a directory path including the combined prefix, not a bare group name.
            foreach (var x in Directory.GetDirectories(path)) yield return x;
        }

        public static IEnumerable<FileInfoBase> EnumerateForUser(string userEmail)
        {
            var path = Path.Combine(TariscopeSettings.RootViewsPath, userEmail);
            foreach (var x in Enumerate(path)) yield return x;
        }

        public static IEnumerable<FileInfoBase> EnumerateForUserInGroup(string userEmail, string Group)
        {
            var path = Path.Combine(TariscopeSettings.RootViewsPath, userEmail, Group);
            foreach (var x in Enumerate(path)) yield return x;
        }

        public static IEnumerable<FileInfoBase> EnumerateForPersonal(string userEmail)
        {
            var path = Path.Combine(TariscopeSettings.PersonalAreaViewsPath, userEmail);
            foreach (var x in Enumerate(path)) yield return x;
        }

        public static FilterGridView Read(FileInfoBase view)
        {
            if (File.Exists(view.Path))
            {
                // The extension comparison is ordinal and case-sensitive, so only the exact string
                // from GetFileExtension(true) selects the provider detalization parser; every
                // other existing file is parsed as XML.
                if (Path.GetExtension(view.Path) == ViewTypeModel.ProviderDetalization.GetFileExtension(true))
                {
                    return new FilterGridView().FromProviderDetalizationView(view.Path);
                }

                return new FilterGridView().FromXmlFile(view.Path);
            }
            // A missing file yields null rather than an exception, so callers must check the
            // result.
            return null;

        }

        public static bool Exist(ViewModel vm)
        {
            switch (vm.OwnerType)
            {
                case ViewOwnerModel.QuataRo:
                    return File.Exists(
                        Path.Combine(TariscopeSettings.StandartViewsPath, Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, vm.Name) +
                        vm.ViewType.GetFileExtension(true));
                case ViewOwnerModel.Your:
                case ViewOwnerModel.Other:
                    return File.Exists(
                        Path.Combine(TariscopeSettings.RootViewsPath, vm.OwnerName, vm.Group ?? "", vm.Name) +
                        vm.ViewType.GetFileExtension(true));
                case ViewOwnerModel.Share:
                    return File.Exists(
                        Path.Combine(TariscopeSettings.SharedViewsPath, vm.Name) +
                        vm.ViewType.GetFileExtension(true));
                default:
                    return false;
            }
        }


        private static IEnumerable<FileInfoBase> Enumerate(string path)
        {
            // Creating a missing folder gives a first-time user or language an empty sequence
            // instead of an exception; this happens lazily on first enumeration.
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            foreach (var file in Directory.GetFiles(path))
                yield return new ViewInfo()
                {
                    Name = Path.GetFileNameWithoutExtension(file),
                    Path = file
                };
        }
    }

    public static class TariscopeViewsExtensions
    {
        /// <summary>
        /// Names found in Fields move to the front in that order and unmatched fields keep their
        /// relative order at the end; e.g. A,B,C reordered by [C,X,A] becomes C,A,B, with X
        /// ignored.
        /// </summary>
        public static void Reorder(this List<FilterViewField> list, List<string> Fields)
        {
            List<FilterViewField> temps = new List<FilterViewField>();
            temps.AddRange(list);
            list.Clear();
            foreach (var field in Fields)
            {
                var temp = temps.FirstOrDefault(x => x.FullName == field);
                if (temp != null)
                {
                    list.Add(temp);
                    // Removing the match means a name repeated in Fields takes the next field with
                    // that FullName, or nothing if none remain.
                    temps.Remove(temp);
                }
            }
            list.AddRange(temps);
        }
    }
}
