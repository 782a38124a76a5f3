using Microsoft.Win32;

namespace N1_Updater
{
    /// <summary>
    /// Reads and writes string values of the key SubKey under BaseRegistryKey.
    /// </summary>
    public class ModifyRegistry
    {
        public RegistryKey BaseRegistryKey = Registry.CurrentUser;
        public string SubKey = "";

        /// <summary>
        /// Returns null when the key or the value does not exist.
        /// </summary>
        public string Read(string sKeyName)
        {
            using (RegistryKey rk = BaseRegistryKey.OpenSubKey(SubKey))
            {
                if (rk == null) return null;
                object oValue = rk.GetValue(sKeyName);
                return (oValue == null) ? null : oValue.ToString();
            }
        }

        /// <summary>
        /// Creates the key when it does not exist yet.
        /// </summary>
        public void Write(string sKeyName, object oValue)
        {
            using (RegistryKey rk = BaseRegistryKey.CreateSubKey(SubKey))
            {
                rk.SetValue(sKeyName, oValue);
            }
        }
    }
}
