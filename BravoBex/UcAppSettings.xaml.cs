/*
 * Shows an AppSettingsCollections in a property grid and two password boxes. The caller must
 * assign ViewModel before calling ShowInitialSettings. That method binds the top grid, selects the
 * general settings, and copies the stored passwords into the boxes. Radio button handlers change
 * which settings object the grid edits and whether it groups properties by category.
 */
using JallaTro.AppsSettings;
using JallaTro.Models.AppsControl;
using Infragistics.Controls.Editors;
using System.Windows;
using System.Windows.Controls;

namespace BravoBex.Settings_eBoard
{
    /// <summary>
    /// Interaction logic for UcAppSettings.xaml
    /// </summary>
    public partial class UcAppSettings : UserControl
    {
        public AppSettingsCollections ViewModel;
        public UcAppSettings()
        {
            InitializeComponent();
            XamPropertyGrid1.PropertyItemValueChanged += XamPropertyGrid1_PropertyItemValueChanged; 
        }

        private void btnTestLicenseId_Click(object sender, RoutedEventArgs e)
        {
        }

        private void btnTestTrialKey_Click(object sender, RoutedEventArgs e)
        {

        }

        public void ShowInitialSettings()
        {
            TopLevelGrid.DataContext = this.ViewModel;
            XamPropertyGrid1.SelectedObject = this.ViewModel.MainAppSettings;
            // The passwords are copied by hand because PasswordBox.Password cannot be data-bound,
            // and the LostFocus handlers copy them back.
            SysadmPasswordBox.Password = ViewModel.MainAppSettingsNotInGrid.SysadmPassword;
            SysadmPasswordBoxDW.Password = ViewModel.MainAppSettingsNotInGrid.SysadmPasswordDW;

        }

        private void SysadmPasswordBox_LostFocus(object sender, RoutedEventArgs e)
        {
            // The password is saved only when the box loses focus, so a value typed without
            // leaving the box is not stored.
            ViewModel.MainAppSettingsNotInGrid.SysadmPassword = SysadmPasswordBox.Password;

        }

        private void SysadmPasswordBoxDW_LostFocus(object sender, RoutedEventArgs e)
        {
            ViewModel.MainAppSettingsNotInGrid.SysadmPasswordDW = SysadmPasswordBoxDW.Password;

        }

        private void XamPropertyGrid1_PropertyItemValueChanged(object sender, PropertyItemEventArgs e)
        {
            if (e.PropertyItem.PropertyName == "UseSmtpInsteadOfOutlook")
            {
            }
        }

        private void RbGeneralSettings_Checked(object sender, RoutedEventArgs e)
        {
            // This skips the switch while ViewModel is still unassigned.
            if (ViewModel != null)
            {
                XamPropertyGrid1.SelectedObject = ViewModel.MainAppSettings;
                XamPropertyGrid1.IsCategorized = false;
            }
        }

        private void RbFinBoard_Checked(object sender, RoutedEventArgs e)
        {
            XamPropertyGrid1.SelectedObject = ViewModel.FinBoardSettings;
            XamPropertyGrid1.IsCategorized = false;
        }

        private void RbDatawarehouse_Checked(object sender, RoutedEventArgs e)
        {
            // Only the grouping changes here, so the grid keeps editing whichever settings object
            // was selected before.
            XamPropertyGrid1.IsCategorized = true;
        }

        private void RbInvoices_Checked(object sender, RoutedEventArgs e)
        {
            XamPropertyGrid1.IsCategorized = true;
        }

        private void RbDashboard_Checked(object sender, RoutedEventArgs e)
        {
            XamPropertyGrid1.IsCategorized = false;
        }
    }
}
