// Small shared helpers: file-name-safe text, time-stamped backups, column captions, progress messages, the desktop opener.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Humanizer;

namespace JallaTro
{
    public static class StringOperations
    {
        public static string RemoveSpecialCharacters(string text)
        {
            // Keeps letters and digits of any script, plus space, underscore and hyphen: "Q1/Q2:
            // Sales.xlsx" gives "Q1Q2 Salesxlsx". Null text throws.
            return new string(text.Where(c => char.IsLetterOrDigit(c) || c == ' ' || c == '_' || c == '-').ToArray());
        }
    }

    public static class SharedXmlSerializerUtility
    {
        public static void CreateBackupFileWTimeStamp(string file, string backupFolder)
        {
            file = TorsatraSharedData.NativePath(file);
            backupFolder = TorsatraSharedData.NativePath(backupFolder);
            Directory.CreateDirectory(backupFolder);
            // "set.xml" becomes "set_<yyyyMMdd>_<HHmmss>.xml". A second backup within the same
            // second overwrites the first, because File.Copy is told to overwrite.
            string name = Path.GetFileNameWithoutExtension(file) + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + Path.GetExtension(file);
            File.Copy(file, Path.Combine(backupFolder, name), true);
        }
    }

    public static class ColumnsFriendlyNamesDictionary
    {
        /// <summary>
        /// Keys are matched case-insensitively, so "qty" also maps to "Quantity".
        /// </summary>
        private static readonly Dictionary<string, string> names = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "QTY", "Quantity" },
            { "UM", "U/M" },
            { "DBVERSION", "ERP Version" },
        };

        public static string FriendlyName(string key)
        {
            if (names.TryGetValue(key, out string name)) return name;
            // Humanizer leaves all-capital input as it is, so such a key is lowered first:
            // "UNIT_PRICE" becomes "Unit Price". "unitPrice" keeps its casing and also becomes
            // "Unit Price".
            return (key.Any(char.IsLower) ? key : key.ToLowerInvariant()).Humanize(LetterCasing.Title);
        }
    }

    public class ProgressMsgWithPercentage
    {
        public int Percentage { get; set; }
        public string Msg { get; set; }
    }

    /// <summary>
    /// Opens a file or URL with the desktop's default program. Mono's shell execute never reaches
    /// the desktop opener on Linux, so there xdg-open is started directly.
    /// </summary>
    public static class DesktopOpener
    {
        public static Process Open(string target)
        {
            // Any platform other than Unix passes the target to Process.Start unchanged.
            if (Environment.OSVersion.Platform != PlatformID.Unix) return Process.Start(target);
            // A target containing "://" is treated as a URL and passed as is. Any other target is
            // a path whose backslashes become the native separator.
            if (!target.Contains("://")) target = TorsatraSharedData.NativePath(target);
            // The quotes keep a path with spaces as one argument to xdg-open.
            return Process.Start(new ProcessStartInfo("xdg-open", "\"" + target + "\"") { UseShellExecute = false });
        }
    }
}
