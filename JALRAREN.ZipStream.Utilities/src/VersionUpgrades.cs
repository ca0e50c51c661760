using System;
using System.Linq;
using Microsoft.Win32;
using System.IO;
using JALRAREN.Common.Extensions;
using JALRAREN.ZipStream.Utilities.RouteOptimization;
using JALRAREN.ZipStream.Utilities.Helpers;

namespace JALRAREN.ZipStream.Utilities
{
    public class VersionUpgrades
    {
        #region Methods

        public static void UpdateDataFolderFromApplicationData()
        {
            /* Examples and Welcome Excels are too large now and are no longer hosted in username folder software data */
            try
            {
                /*
                    Migrate from Environment.SpecialFolder.ApplicationData
                    to
                    Environment.SpecialFolder.CommonDocuments in settings of the database connection string
                */
                string newDB = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments).ToString(), @"JALRARENTechnologies\ZalvaRa");
                string previousDataFolder = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).ToString(), @"JALRARENTechnologies\ZalvaRa");

                if (File.Exists(previousDataFolder + "DataExamples.xlsx")) File.Delete(previousDataFolder + "DataExamples.xlsx");
                if (File.Exists(previousDataFolder + "Welcome.xls")) File.Delete(previousDataFolder + "Welcome.xls");
                if (File.Exists(previousDataFolder + "ZalvaRa.db"))
                {
                    if (File.Exists(newDB + @"ZalvaRa.db")) File.Delete(newDB + @"ZalvaRa.db");
                    File.Move(previousDataFolder + "ZalvaRa.db", newDB + @"ZalvaRa.db");
                }

                /* Delete the entire application folder to protect drive space. */
                Directory.Delete(string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).ToString(), @"JALRARENTechnologies"), true);
            } /* It is not the end of the world if this fails, but it would be better if it worked. */
            catch
            {
            }
        }

        public static void UpdateDataFolderFromCommonDocuments()
        {
            try
            {
                string newDB = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString(), @"JALRARENTechnologies\ZalvaRa");
                string previousDataFolder = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments).ToString(), @"JALRARENTechnologies\ZalvaRa");

                if (System.IO.File.Exists(previousDataFolder + "DataExamples.xlsx")) System.IO.File.Delete(previousDataFolder + "DataExamples.xlsx");
                if (System.IO.File.Exists(previousDataFolder + "Welcome.xls")) System.IO.File.Delete(previousDataFolder + "Welcome.xls");
                if (System.IO.File.Exists(previousDataFolder + "ZalvaRa.db"))
                {
                    if (System.IO.File.Exists(newDB + @"ZalvaRa.db")) System.IO.File.Delete(newDB + @"ZalvaRa.db");
                    System.IO.File.Move(previousDataFolder + "ZalvaRa.db", newDB + @"ZalvaRa.db");
                }
                if (System.IO.File.Exists(previousDataFolder + "JALRAREN.ZipStream.dat"))
                {
                    if (System.IO.File.Exists(newDB + @"JALRAREN.ZipStream.dat")) System.IO.File.Delete(newDB + @"JALRAREN.ZipStream.dat");
                    System.IO.File.Move(previousDataFolder + "JALRAREN.ZipStream.dat", newDB + @"JALRAREN.ZipStream.dat");
                }
                if (System.IO.File.Exists(previousDataFolder + "JALRAREN.ZipStream.lic"))
                {
                    if (System.IO.File.Exists(newDB + @"JALRAREN.ZipStream.lic")) System.IO.File.Delete(newDB + @"JALRAREN.ZipStream.lic");
                    System.IO.File.Move(previousDataFolder + "JALRAREN.ZipStream.lic", newDB + @"JALRAREN.ZipStream.lic");
                }

                /* Delete the entire application folder to protect drive space. This can happen after the data files are moved.*/
                Directory.Delete(string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments).ToString(), @"JALRARENTechnologies"), true);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Update for Version 2.0. Updates require that the user reload the client on each of their computers that might be affected.
        /// </summary>
        public static void Version21Update()
        {
            /* Remove the old service file. Must be removed on each computer for the client links that are connecting to the server. */
            try
            {
                string fileName = string.Format(@"{0}\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).ToString(), @"ZalvaRa", @"JALRAREN.ZipStream.DataService.exe");
                if (File.Exists(fileName)) File.Delete(fileName);

                fileName = string.Format(@"{0}\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).ToString(), @"ZalvaRa", @"JALRAREN.ZipStream.DataService.exe.config");
                if (File.Exists(fileName)) File.Delete(fileName);

                fileName = string.Format(@"{0}\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).ToString(), @"ZalvaRa", @"JALRAREN.ZipStream.DataService.Contracts.dll");
                if (File.Exists(fileName)) File.Delete(fileName);
            }
            catch { }
        }

        public static void Version22Update() /* This updates the Registration key to the C:\ProgramData folder. This will affect the license. */
        {
            /* Move the Registration file to the new "JALRARENTechnologies" folder structure */
            try
            {
                string newLic = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString(), @"JALRARENTechnologies\ZalvaRa");

                if (!File.Exists(newLic + @"JALRAREN.ZipStream.lic"))
                {
                    /* New license does not exist, check if the old license key storage exists. */
                    Licensing myLicense = new Licensing();

                    string cid = myLicense.GetComputerId();

                    string driveId = RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", @"{57715B1E5F2C422989F4EDE3C8B8F949}");
                    string regId = RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", @"{332A303E39B1999852A7548BEC1D86E8}");

                    if (driveId.IsNullOrEmpty() || regId.IsNullOrEmpty()) return;

                    /* Old files are not encrypted using the computer id. */
                    try { driveId = Common.Encryption.AES2.Decrypt(driveId, "ENCRYPTION_PASSPHRASE_PLACEHOLDER", null, null); }
                    catch { return; /* Can't decrypt. */ }

                    /* Try to decrypt the registration value */
                    try { string reg = Common.Encryption.AES2.Decrypt(regId, cid, "ENCRYPTION_PASSPHRASE_PLACEHOLDER", null); }
                    catch
                    {
                        try { string reg = Common.Encryption.AES2.Decrypt(regId, driveId, "ENCRYPTION_PASSPHRASE_PLACEHOLDER", null); }
                        catch { return; /* Can't decrypt. */ }
                    }

                    /* Save the license key to the new install path and remove the old one. */
                    myLicense.RegisterSoftware(regId, driveId);
                    RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", @"{57715B1E5F2C422989F4EDE3C8B8F949}");
                    RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", @"{332A303E39B1999852A7548BEC1D86E8}");
                }
            }
            catch { return; }
        }

        public static void Version552Update() /* This cleans up the start time in the registry, not needed anymore. */
        {
            /* Remove the unused registry key */
            try
            {
                RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", @"HereStartTime");
            }
            catch { return; }
        }
        #endregion
    }
}
