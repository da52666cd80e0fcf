// Tests of the BravoBex settings: the defaults for a main folder.
using BravoBex.Settings_eBoard;
using Xunit;

namespace JallaTro.Tests
{
    public class BravoBexTests
    {
        [Fact]
        public void NewSettingsForAFolderHaveItsRdlFolderAndFinBoardDefaults()
        {
            // A new collection built from the folder alone must put its RDL folder in "RDL Files"
            // under it, not restrict drill-down by account, and share reports and account groups
            // across databases.
            var settings = new AppSettingsCollections(@"C:\App");
            Assert.Equal(@"C:\App\RDL Files", settings.MainAppSettingsNotInGrid.RdlFilesFolderPath);
            Assert.False(settings.FinBoardSettings.FinBoardDrillDownRestrictedByAccount);
            Assert.True(settings.FinBoardSettings.FinBoardShareReporstAndAccGroupsAcrossDb);
        }
    }
}
