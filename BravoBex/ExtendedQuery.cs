// A Logic Extender rule: SQL run per grid row whose result columns are added to the grid.
using System.Drawing;

namespace BravoBex.LogicExtender
{
    public class ExtendedQuery
    {
        public string Query { get; set; }
        public string QueryDescripton { get; set; }
        public string Caption { get; set; }
        public int StartingColumnPosition { get; set; }
        public Color? BackGroundColor { get; set; }
        public bool IsActive { get; set; }
        public Settings_eBoard.FieldFormat? FieldFormat { get; set; }
    }
}
