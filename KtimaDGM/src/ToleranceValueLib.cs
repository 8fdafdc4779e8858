/*
 * Holds a tolerance value and, when asked, writes it into application settings and saves them.
 */
namespace KtimaDGM
{
    public class ToleranceValueLib
    {
        public double toleranceValue { get; set; }

        public void copyValueToSettings()
        {
            Properties.Settings.Default.ToleranceValueLib = toleranceValue;
            Properties.Settings.Default.Save();
        }
    }
}
