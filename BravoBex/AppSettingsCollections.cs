/*
 * Holds the application's settings objects as one serializable bundle that a settings screen binds
 * to. The parameterless constructor leaves every property null. The folder constructor fills each
 * property with a default instance, deriving the report folder from the main folder it is given.
 */
using JallaTro.AppsSettings;
using JallaTro.Models.AppsControl;
using BravoBex.LogicExtender;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace BravoBex.Settings_eBoard
{
    [Serializable]
    public class AppSettingsCollections
    {
        public AppSettingsCollections()
        {
        }

        public AppSettingsCollections(string MainAppFolder)
        {
            MainAppSettings = new MainSettings();
            MainAppSettingsNotInGrid = new MainSettingsNotInGrid
            {
                MainApplicationFolder = MainAppFolder,
                RdlFilesFolderPath = MainAppFolder + @"\RDL Files"
            };
            ExtendedQueries = new BindingList<ExtendedQuery>();
            LicensedModules = new BindingList<LicensedModule>();
            // By default, drill-down is not restricted by account, and reports and account groups
            // are shared across databases.
            FinBoardSettings = new FinBoardSettings { FinBoardDrillDownRestrictedByAccount = false, FinBoardShareReporstAndAccGroupsAcrossDb = true };
        }

        #region ViewModel for UI 

        public MainSettings MainAppSettings { get; set; }

        public MainSettingsNotInGrid MainAppSettingsNotInGrid { get; set; }

        public BindingList<ExtendedQuery> ExtendedQueries { get; set; }

        public FinBoardSettings FinBoardSettings { get; set; }

        /// <summary>
        /// The grid shows these attributes, so users see this list as read-only.
        /// </summary>
        [ReadOnly(true)]
        [Description("Licensed Modules within this application ")]
        [DisplayName("Licensed Modules ")]
        public BindingList<LicensedModule> LicensedModules { get; set; }
        #endregion viewModel for UI
    }
}
