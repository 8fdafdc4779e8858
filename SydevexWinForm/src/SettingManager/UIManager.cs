using System.Windows.Forms;

namespace Sydevex.WinForm.SettingManager
{
    /// <summary>
    /// Saves a form's control values (and its size, place and state) as one string and restores them.
    /// </summary>
    public static class UIManager
    {
        /// <summary>Restores the values saved by <see cref="GetUserSettings"/>; an empty string restores nothing.</summary>
        public static void SetUserSettings(Form form, string settings)
        {
            if (string.IsNullOrEmpty(settings))
                return;
            UserWinFormSettings.SetControlValues(form, settings);
            CopyListSelectionsFromTag(form);
        }

        // Restored list selections wait in each list box's Tag; other controls keep their own Tag.
        private static void CopyListSelectionsFromTag(Control parent)
        {
            foreach (Control c in parent.Controls)
                if (c is ListBox)
                    UserWinFormSettings.CopyControlValuesFromTag(c);
                else
                    CopyListSelectionsFromTag(c);
        }

        /// <summary>Returns the form's control values as a string to save; <paramref name="excludes"/> are left out.</summary>
        public static string GetUserSettings(Form form, Control[] excludes)
        {
            return UserWinFormSettings.GetControlValues(form, excludes);
        }
    }
}
