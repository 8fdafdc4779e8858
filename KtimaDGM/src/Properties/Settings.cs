namespace KtimaDGM.Properties {
    
    
    // This class allows you to handle specific events on the settings class:
    //  The SettingsSaving event is raised before the setting values are saved.
    //  Mono saves a user setting that still holds its default as an empty value, which reads back as ""
    //  (TopoType, TolerType, PolylineOrientation would lose their keywords): each such setting is given
    //  its default explicitly before saving. Mono's Upgrade, which finds no earlier version, writes every
    //  setting empty in the same way: a text setting left empty there gets its default back.
    internal sealed partial class Settings {
        
        public Settings() {
            this.SettingsSaving += this.SettingsSavingEventHandler;
        }
        
        public new void Upgrade() {
            base.Upgrade();
            foreach (global::System.Configuration.SettingsProperty property in this.Properties) {
                if (property.PropertyType == typeof(string) && (string)this[property.Name] == ""
                    && !string.IsNullOrEmpty((string)property.DefaultValue)) {
                    this[property.Name] = property.DefaultValue;
                }
            }
        }
        
        private void SettingsSavingEventHandler(object sender, System.ComponentModel.CancelEventArgs e) {
            foreach (global::System.Configuration.SettingsPropertyValue value in this.PropertyValues) {
                if (value.UsingDefaultValue) {
                    value.PropertyValue = value.PropertyValue;
                }
            }
        }
    }
}
