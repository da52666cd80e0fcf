// Settings shown and stored by the settings control, and the number formats of Logic Extender columns.
namespace BravoBex.Settings_eBoard
{
    public class MainSettings
    {
        public bool UseSmtpInsteadOfOutlook { get; set; }
    }

    public class MainSettingsNotInGrid
    {
        public string MainApplicationFolder { get; set; }
        public string RdlFilesFolderPath { get; set; }
        public string SysadmPassword { get; set; }
        public string SysadmPasswordDW { get; set; }
    }

    public enum FieldFormat
    {
        MONEY2,
        DECIMAL_Numbers,
        DECIMAL_Numbers3,
        DecimalNumbers_3Digits,
        DecimalNumbers_4Digits,
        INTEGER_NUMBER_COMMA,
        PERCENT0_Field
    }
}
