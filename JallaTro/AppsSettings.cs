// Settings and licensing models shared with the BravoBex settings control.
namespace JallaTro.AppsSettings
{
    public class FinBoardSettings
    {
        public bool FinBoardDrillDownRestrictedByAccount { get; set; }
        public bool FinBoardShareReporstAndAccGroupsAcrossDb { get; set; }
    }
}

namespace JallaTro.Models.AppsControl
{
    public class LicensedModule
    {
    }
}
