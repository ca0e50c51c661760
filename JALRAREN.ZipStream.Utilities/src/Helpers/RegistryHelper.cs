/*
 * Reads, writes and deletes string values under HKEY_CURRENT_USER, using a fixed application key
 * for the startup flags and a caller-given subkey path in the general helpers. InitValues creates
 * the application key when it is missing, so it has to run before SetInstructions, which opens
 * that key without creating it. Most methods catch every exception and report failure as a false
 * or empty return; SetInstructions does not catch anything.
 */
using Microsoft.Win32;
using System;

namespace JALRAREN.ZipStream.Utilities.Helpers
{
    public class RegistryHelper
    {
        private const string JALRARENStreamerKey = @"SOFTWARE\JALRARENTechnologies\ZalvaRa";
        /// <summary>
        /// Writes "1" only when the value is absent, so an existing value, including the "False"
        /// seeded by InitValues, is left unchanged.
        /// </summary>
        public static void SetInstructions()
        {
            RegistryKey jalrarenKey = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, true);
            if (jalrarenKey.GetValue("ShowInstructionsAtStartup") == null) // Only when not set
            {
                jalrarenKey.SetValue("ShowInstructionsAtStartup", "1", RegistryValueKind.String);
            }
        }

        /// <summary>
        /// Returns false if opening, creating or writing the key throws. Each flag is seeded with
        /// "False" only where it is missing, so values that are already set survive repeated calls.
        /// </summary>
        public static bool InitValues()
        {
            bool returnValue = true;
            try
            {
                RegistryKey jalrarenKey = Registry.CurrentUser.OpenSubKey(JALRARENStreamerKey, true);
                if (jalrarenKey == null)
                {
                    jalrarenKey = Registry.CurrentUser.CreateSubKey(JALRARENStreamerKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
                }

                if (jalrarenKey.GetValue("ShowInstructionsAtStartup") == null) // Only when not set
                {
                    jalrarenKey.SetValue("ShowInstructionsAtStartup", "False", RegistryValueKind.String);
                }
                if (jalrarenKey.GetValue("UseUndoAndRedoFeature") == null) // Only when not set
                {
                    jalrarenKey.SetValue("UseUndoAndRedoFeature", "False", RegistryValueKind.String);
                }
            }
            catch (Exception)
            {
                returnValue = false;
            }
            return returnValue;
        }
        /// <summary>
        /// Walks the Excel option keys for Office versions 9.0 through 15.0 and skips any that do
        /// not exist; it returns false only if a registry call throws.
        /// </summary>
        public static bool UdfRegistration(string applicationPath)
        {
            bool returnValue = true;
            try
            {
                for (int i = 9; i <= 15; i++)
                {
                    string reg = @"SOFTWARE\MICROSOFT\OFFICE\" + i + ".0\\EXCEL\\OPTIONS\\";
                    RegistryKey jalrarenKey = Registry.CurrentUser.OpenSubKey(reg, true);
                    if (jalrarenKey != null)
                    {
                        for (int j = 1; j <= 1000; j++)
                        {
                            string val = jalrarenKey.GetValue("OPEN", "").ToString();
                        }
                    }
                }
            }
            catch (Exception)
            {
                returnValue = false;
            }
            return returnValue;
        }

        /// <summary>
        /// Creates the subkey when it is missing; a string value is stored with the registry string
        /// type. Any exception, such as a denied write, gives false.
        /// </summary>
        public static bool SetValue(string parent, string key, string value)
        {
            RegistryKey jalrarenKey = null;

            try
            {
                jalrarenKey = Registry.CurrentUser.OpenSubKey(parent, true);
                if (jalrarenKey == null) jalrarenKey = Registry.CurrentUser.CreateSubKey(parent, RegistryKeyPermissionCheck.ReadWriteSubTree);
                jalrarenKey.SetValue(key, value);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// A missing subkey makes OpenSubKey return null and the next call throw, so a missing node
        /// and a missing value both come back as an empty string.
        /// </summary>
        public static string GetValue(string node, string key)
        {
            try
            {
                RegistryKey jalrarenKey = Registry.CurrentUser.OpenSubKey(node, true);
                return jalrarenKey.GetValue(key, "").ToString();
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// Any failure, including a missing subkey or a missing value name, is ignored without
        /// notice.
        /// </summary>
        public static void DeleteValue(string node, string key)
        {
            try
            {
                RegistryKey jalrarenKey = Registry.CurrentUser.OpenSubKey(node, true);
                jalrarenKey.DeleteValue(key);
            }
            catch (Exception)
            {
            }
        }
    }
}
