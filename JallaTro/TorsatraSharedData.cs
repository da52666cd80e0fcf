// Process-wide data shared by the apps of the family: app name and version, user, SQL settings, the app's folders and its log file.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace JallaTro
{
    /// <summary>
    /// The folder properties stay null until InitializeFoldersAndConfigDb runs. LOG_TO_FILE copes
    /// with that, but callers of the other folders must not run before it.
    /// </summary>
    public static class TorsatraSharedData
    {
        private static readonly object logLock = new object();

        public static string MainAppName { get; set; }
        public static string CurrentUser { get; set; }
        /// <summary>
        /// Uses the entry assembly's version, or this library's own version when GetEntryAssembly
        /// returns null.
        /// </summary>
        public static Version MainAppVersion => (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version;
        public static string SqlServerName { get; set; }
        public static string[] SqlDatabasesArray { get; set; }
        public static string SysadmPassword { get; set; }

        public static string MainAppFolder { get; private set; }
        public static string ConfigFilesFolder { get; private set; }
        public static string RdlFilesFolder { get; private set; }
        public static string LogsFolder { get; private set; }
        public static string BackupsFolder { get; private set; }
        public static string CustomAddOnsFolder { get; private set; }
        public static string TrialAddOnsFolder { get; private set; }
        public static string GridSmartViewsFolder { get; private set; }
        public static string GridSmartViewsBackupFolder { get; private set; }
        public static string GridCalculatedFieldsFolder { get; private set; }
        public static string RevealDashboardsForGridsFolder { get; private set; }
        public static string RevealDashboardsForGridsBackupsFolder { get; private set; }
        public static string RevealDashboardsForGridsTemplatesFolder { get; private set; }

        /// <summary>
        /// Call this before anything reads the folders. Each folder below is created under the main
        /// folder if it is missing. MainAppFolder must be set before the Folder calls, because
        /// Folder combines with it.
        /// </summary>
        public static void InitializeFoldersAndConfigDb(string appName, string mainFolder)
        {
            MainAppName = appName;
            // Backslashes are swapped first, so a relative "data\app" on Linux becomes data/app
            // under the current directory, made absolute.
            MainAppFolder = Path.GetFullPath(NativePath(mainFolder));
            ConfigFilesFolder = Folder("Config Files");
            RdlFilesFolder = Folder("RDL Files");
            LogsFolder = Folder("Logs");
            BackupsFolder = Folder("Backups");
            // Folder("Add-Ons", "Custom") gives <main>/Add-Ons/Custom, and CreateDirectory makes
            // both levels at once.
            CustomAddOnsFolder = Folder("Add-Ons", "Custom");
            TrialAddOnsFolder = Folder("Add-Ons", "Trial");
            GridSmartViewsFolder = Folder("Grid Smart Views");
            GridSmartViewsBackupFolder = Folder("Backups", "Grid Smart Views");
            GridCalculatedFieldsFolder = Folder("Grid Calculated Fields");
            RevealDashboardsForGridsFolder = Folder("Reveal Dashboards");
            RevealDashboardsForGridsBackupsFolder = Folder("Backups", "Reveal Dashboards");
            RevealDashboardsForGridsTemplatesFolder = Folder("Reveal Dashboard Templates");
        }

        public static void LOG_TO_FILE(string msg)
        {
            // Before initialisation, the log goes to the temp folder, and to App_Log.txt when no
            // app name is set.
            string file = Path.Combine(LogsFolder ?? Path.GetTempPath(), (MainAppName ?? "App") + "_Log.txt");
            try
            {
                // The lock orders appends from threads of this process only. An IOException, such
                // as another process holding the file, is swallowed so that logging does not break
                // the caller. Other exceptions, like UnauthorizedAccessException, still propagate.
                lock (logLock)
                {
                    File.AppendAllText(file, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + msg + Environment.NewLine);
                }
            }
            catch (IOException)
            {
            }
        }

        public static string GetDotNetAndEnvironmentInfo()
        {
            // Joins the framework description, CLR version, OS description and architecture into
            // one line.
            return RuntimeInformation.FrameworkDescription + " (CLR " + Environment.Version + ") - " + RuntimeInformation.OSDescription + " " + RuntimeInformation.OSArchitecture;
        }

        // Paths built with "\" by the callers use the platform's separator here.
        internal static string NativePath(string path)
        {
            // On Windows the separator is already a backslash, so the path comes back unchanged. A
            // null path throws.
            return path.Replace('\\', Path.DirectorySeparatorChar);
        }

        private static string Folder(params string[] parts)
        {
            // Path.Combine joins the sub-folder names, and CreateDirectory does nothing when the
            // folder already exists.
            string folder = Path.Combine(MainAppFolder, Path.Combine(parts));
            Directory.CreateDirectory(folder);
            return folder;
        }
    }
}
