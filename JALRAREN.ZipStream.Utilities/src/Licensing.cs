/*
 * Keeps license, trial and demo state for the local machine in files under the common
 * application-data folder and in encrypted values under one registry key. The constructor reads
 * the .lic file through IsCustomerRegistered to fill the registration fields, then reads the .map
 * file through ValidateMaptitudeDemo to set the demo properties. GetTrialDays keeps an install
 * date and a last-use date in the registry, backed by a .dat file, and turns them into remaining
 * trial days. The validate, reset and enable methods decrypt caret-separated codes against a
 * computer id, check their fields, and then write the registry flags and files that the Is...
 * readers later decrypt.
 */
using System;
using System.Linq;
using System.IO;
using System.Net;
using System.Globalization;
using JALRAREN.Common.Extensions;

namespace JALRAREN.ZipStream.Utilities
{
	/// <summary>
	/// Every registry value and file written here is encrypted through AES2 with the same _salt, so
	/// only methods using that same constant can read them back.
	/// </summary>
	public class Licensing
	{
        /// <summary>
        /// Passed to every AES2 Encrypt and Decrypt call in this class; values already stored were
        /// encrypted with whatever value this held when they were written.
        /// </summary>
        private const string _salt = "SALT_PLACEHOLDER";
		/// <summary>
		/// Backup of the first-run date for the trial; the .lic and .map file names are written
		/// inline in the methods that use them.
		/// </summary>
		private const string _fileName = "JALRAREN.ZipStream.dat";
        /// <summary>
        /// Trial length in days: returned whole on first run, and the base that elapsed days are
        /// subtracted from afterwards.
        /// </summary>
        private const int _trialDuration = 30;

        private bool _isRegistered;
        private bool _isSiteLicense;
        private int _customerId;
        /// <summary>
        /// Filled by IsCustomerRegistered: empty on the failure paths that reset it, otherwise the
        /// machine name with its '*' padding removed, or the id carried in a site-license key.
        /// </summary>
        private string _computerId;
        private string _ipAddress;
        /// <summary>
        /// Holds the GetProductName text of the licensed product, or "Basic ZipCode Data" on the
        /// failure paths of IsCustomerRegistered that reset it.
        /// </summary>
        private string _userDataFeeds;
        private bool _hasPremiumDataTables;
        private bool _hasMaptitude;
        private bool _isMaptitudeDemo;
        private bool _maptitudeDemoExpired;

        public bool IsRegistered
        {
            get { return _isRegistered; }
            set { _isRegistered = value; }
        }

        public bool IsSiteLicense
        {
            get { return _isSiteLicense; }
            set { _isSiteLicense = value; }
        }

        public int CustomerId
		{
            get { return _customerId; }
            set { _customerId = value; }
        }

		public string ComputerId
		{
            get { return _computerId; }
            set { _computerId = value; }
		}

        /// <summary>
        /// Read-only; filled once by the constructor from GetIpAddress.
        /// </summary>
        public string IpAddress
        {
            get { return _ipAddress; }
        }

        public string UserDataFeeds
        {
            get { return _userDataFeeds; }
            set { _userDataFeeds = value; }
        }

        /// <summary>
        /// Worked out from the UserDataFeeds text rather than from _hasPremiumDataTables, e.g.
        /// "Premium ZipCode Data Lite" upper-cases to contain PREMIUM and gives true, while "Basic
        /// ZipCode Data" gives false.
        /// </summary>
        public bool HasPremiumDataTables
        {
            get
            {
                if (UserDataFeeds.ToUpper().Contains("PREMIUM"))
                    return true;
                else
                    return false;
            }
        }

        public bool HasMaptitude
        {
            get { return _hasMaptitude; }
            set { _hasMaptitude = value; }
        }

        public bool IsMaptitudeDemo
        {
            get { return _isMaptitudeDemo; }
            set { _isMaptitudeDemo = value; }
        }

        public bool MaptitudeDemoExpired
        {
            get { return _maptitudeDemoExpired; }
            set { _maptitudeDemoExpired = value; }
        }

        /// <summary>
        /// IsCustomerRegistered fills five backing fields through ref, and its return value goes to
        /// IsRegistered. ValidateMaptitudeDemo runs afterwards, so an unexpired .map file sets
        /// HasMaptitude to true even when the license left it false. Its bool result is discarded;
        /// only its effects on the properties matter.
        /// </summary>
        public Licensing()
        {
            IsRegistered = IsCustomerRegistered(ref _userDataFeeds, ref _computerId, ref _customerId, ref _isSiteLicense, ref _hasMaptitude);
            _ipAddress = GetIpAddress();
            ValidateMaptitudeDemo();
        }

        /// <summary>
        /// Appends one line to a log in the same application-data folder that FilePath uses; the
        /// append flag keeps earlier lines, and the folder has to exist already.
        /// </summary>
        protected void LogEvent(string message)
        {
            string appDataDir = string.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString(), @"JALRARENTechnologies\ZalvaRa");
            using (StreamWriter w = new StreamWriter(string.Format(@"{0}\{1}", appDataDir, "ZalvaRaUtilities.log"), true))
            {
                w.WriteLine(message);
            }
        }

        /// <summary>
        /// Pads the machine name on the right with '*' to at least 15 characters, e.g. "PC1"
        /// becomes "PC1************"; longer names are kept whole. Codes are decrypted against, and
        /// compared with, this padded form, while _computerId holds it with the stars removed.
        /// </summary>
        public string GetComputerId()
        {
            return Environment.MachineName.ToString().PadRight(15, '*');
        }

        /// <summary>
        /// Looks up this host's own name through DNS and returns the textual form of the last
        /// address in the resolved list, whatever its address family.
        /// </summary>
        public string GetIpAddress()
        {
            String strHostName = Dns.GetHostName();
            // Then using host name, get the IP address list..
            IPHostEntry ipEntry = Dns.GetHostEntry(strHostName);
            IPAddress[] addr = ipEntry.AddressList;
            return (addr[addr.Length - 1].ToString());
        }

        /// <summary>
        /// Returns the remaining trial days, or 0 for tampered, inconsistent or failing state. The
        /// two dates come back as date strings or as the sentinels FIRSTRUN (nothing stored) and
        /// HACKED (stored text that is not a date).
        /// </summary>
        public int GetTrialDays()
        {
            string installDate = "";
            string lastUse = "";
            try
            {
                installDate = GetInstallDate();
                lastUse = GetLastUse();
                // First run: no install date in the registry or the .dat file, and no last use in
                // the registry. The .dat file gets today's date if it is missing; an existing file
                // that does not hold a date ends the trial. Both registry dates are then set to
                // today and the full duration is returned.
                if (installDate == "FIRSTRUN" && lastUse == "FIRSTRUN")
                {
                    // Stores the encrypted short date so GetInstallDate can fall back to this file
                    // when the registry install value is missing.
                    if (!File.Exists(FilePath(_fileName)))
                    {
                        File.WriteAllText(FilePath(_fileName), JALRAREN.Common.Encryption.AES2.Encrypt(DateTime.Now.ToShortDateString(), _salt));
                    }
                    else
                    {
                        if (GetInstallDateFromFile() == "HACKED")
                        {
                            return 0;
                        }
                    }
                    // SetLastUse(false) skips its install-date check, so today's date is written
                    // as last use unconditionally.
                    SetInstallDate(DateTime.Now.ToShortDateString());
                    SetLastUse(false);
                    if (!JALRAREN.Common.Extensions.StringExtensions.IsNullOrEmpty(installDate) && !installDate.Contains("FIRSTRUN"))
                        lastUse = GetLastUse();
                    return _trialDuration;
                }

                // An install date is known, from the registry or the .dat file, but no last use
                // exists: the install date is written back to the registry, used as last use, and
                // the normal calculation below continues.
                if (installDate.IsDate() && lastUse == "FIRSTRUN")
                {
                    //handle a scenario where we have an install but no last use so the record was not written it out when original code failed
                    SetInstallDate(installDate);
                    lastUse = installDate;
                    SetLastUse(false);
                }
                else
                {
                    // Otherwise a HACKED sentinel in either date, or exactly one of the two dates
                    // empty, ends the trial with 0.
                    if (installDate == "HACKED" || lastUse == "HACKED")
                    {
                        return 0;
                    }
                    else if (!installDate.IsNullOrEmpty() && lastUse.IsNullOrEmpty())
                    {
                        return 0;
                    }
                    else if (installDate.IsNullOrEmpty() && !lastUse.IsNullOrEmpty())
                    {
                        //hacked
                        return 0;
                    }
                }

                // A stored last use later than now gives 0, so setting the system clock back after
                // a use does not add days.
                if (lastUse.ToDateTime() > DateTime.Now)
                {
                    return 0;
                }

                //update last use
                SetLastUse(true);

                //calculate remaining days
                int daysLeft = _trialDuration - (DateTime.Now).DifferenceInDays(installDate.ToDateTime());
                // e.g. when DifferenceInDays counts 10 days since install, the result is 30 - 10 =
                // 20; after more than 30 days it goes below zero and is returned as is.
                return daysLeft;
            }
            catch (Exception ex)
            {
                // Any exception raised while reading, decrypting, parsing or writing yields 0, so
                // a failure counts as an expired trial.
                return 0;
            }
        }

        /// <summary>
        /// Deletes any existing license and the demo .map file, then writes the .lic file as the
        /// encrypted username, '|', and the key code unchanged. IsCustomerRegistered later splits
        /// that text on '|', decrypts the username part, and decrypts the key against the padded
        /// computer id or, if that fails, the username.
        /// </summary>
        public void RegisterSoftware(string keyCode, string username)
        {
            if (File.Exists(FilePath("JALRAREN.ZipStream.lic")))
                File.Delete(FilePath("JALRAREN.ZipStream.lic"));

            if (File.Exists(FilePath("JALRAREN.ZipStream.map")))
                File.Delete(FilePath("JALRAREN.ZipStream.map"));

            // encrypt username
            string computerId = JALRAREN.Common.Encryption.AES2.Encrypt(username, _salt) + "|" + keyCode;
            File.WriteAllText(FilePath("JALRAREN.ZipStream.lic"), computerId);
        }

        /// <summary>
        /// Deletes only the .lic file; registry flags and trial records stay, and the next
        /// Licensing instance reads as unregistered.
        /// </summary>
        public void DeactivateComputer()
        {
            if (File.Exists(FilePath("JALRAREN.ZipStream.lic")))
                File.Delete(FilePath("JALRAREN.ZipStream.lic"));
        }

        /// <summary>
        /// Decrypts the key against this machine's padded computer id and expects three
        /// caret-separated fields: username, computer id and usage type. It writes the feature
        /// flags in the registry but not the .lic file, which RegisterSoftware writes separately.
        /// </summary>
        public Tuple<bool, string> ValidateManualRegistrationLicense(string keyCode)
        {
            //username^computerid^usagetype
            try
            {
                keyCode = JALRAREN.Common.Encryption.AES2.Decrypt(keyCode, GetComputerId(), _salt);
            }
            catch (Exception ex)
            {
                // A key encrypted for another machine, or malformed, fails to decrypt and returns
                // the failure pair before any state is touched.
                return new Tuple<bool, string>(false, "Invalid License Code");
            }

            string usagedescription = "";
            var keycodeList = keyCode.Split('^').ToList();
            if (keycodeList.Count != 3)
                return new Tuple<bool, string>(false, "Invalid License Code");
            
            // The second field must equal the padded form from GetComputerId, such as
            // "PC1************", not the trimmed _computerId.
            if (keycodeList[1].ToString() != GetComputerId())
                return new Tuple<bool, string>(false, "Invalid Computer ID");

            // check if has maptitude code
            if (keycodeList[2].Contains("HASMAPTITUDE"))
            {
                keycodeList[2] = keycodeList[2].Replace("HASMAPTITUDE", "");
                HasMaptitude = true;

                RemoveMaptitudeDemo();
            }

            // The four listed codes, compared upper-cased, put all three flag pairs into available
            // and non-demo. Any other code sets the Here and Google pairs to unavailable and demo,
            // and the Maptitude pair to unavailable and non-demo. These writes happen before
            // GetProductName is checked.
            if (keycodeList[2].ToUpper() == "BASIC_ZIPCODE_DATA" || keycodeList[2].ToUpper() == "BASIC_ZIPCODE_DATA_MAPPOINT" ||
                keycodeList[2].ToUpper() == "PREMIUM_ZIPCODE_DATA_LITE" || keycodeList[2].ToUpper() == "PREMIUM_ZIPCODE_DATA")
            {
                SetHereApiAvailability(true);
                SetHereToDemo(false);

                SetMaptitudeAvailability(true);
                SetMaptitudeToDemo(false);

                SetGoogleApiAvailability(true);
                SetGoogleToDemo(false);
            }
            else
            {
                SetHereApiAvailability(false);
                SetHereToDemo(true);

                SetMaptitudeAvailability(false);
                SetMaptitudeToDemo(false);

                SetGoogleApiAvailability(false);
                SetGoogleToDemo(true);
            }

            // GetProductName matches codes case-sensitively and returns an empty string for any
            // code it does not know, which is the only failure left at this point.
            usagedescription = GetProductName(keycodeList[2]);
            if (usagedescription.IsNullOrEmpty())
                return new Tuple<bool, string>(false, "Invalid License Code");
            else
                return new Tuple<bool, string>(true, "Success");
        }

        /// <summary>
        /// Same three-field layout as the manual license, but decrypted against the computerId
        /// argument rather than GetComputerId, and the usage field must carry SITELICENSE or false
        /// is returned. It reports only a bool, with no message.
        /// </summary>
        public bool ValidateSiteLicense(string keyCode, string computerId)
        {
            try
            {
                // this would be the restriction key previously computered in order to decrypt it
                keyCode = JALRAREN.Common.Encryption.AES2.Decrypt(keyCode, computerId, _salt);
            }
            catch(Exception ex)
            {
                return false;
            }
            string tempDescription = "";
            var list = keyCode.Split('^').ToList();

            if (list.Count != 3)
                return false;

            // Markers are removed in order, e.g. "PREMIUM_ZIPCODE_DATASITELICENSEHASMAPTITUDE"
            // becomes "PREMIUM_ZIPCODE_DATAHASMAPTITUDE" and then "PREMIUM_ZIPCODE_DATA".
            if (list[2].Contains("SITELICENSE"))
            {
                list[2] = list[2].Replace("SITELICENSE", "");

                //Site License containue Maptitude
                if (list[2].Contains("HASMAPTITUDE"))
                {
                    list[2] = list[2].Replace("HASMAPTITUDE", "");
                    HasMaptitude = true;

                    RemoveMaptitudeDemo();
                }

                // Both are set available first and then written again by whichever branch below
                // runs, so only the branch's values remain.
                SetHereApiAvailability(true);
                SetGoogleApiAvailability(true);

                if (list[2].ToUpper() == "BASIC_ZIPCODE_DATA" || list[2].ToUpper() == "BASIC_ZIPCODE_DATA_MAPPOINT" ||
                    list[2].ToUpper() == "PREMIUM_ZIPCODE_DATA_LITE" || list[2].ToUpper() == "PREMIUM_ZIPCODE_DATA")
                {
                    SetHereApiAvailability(true);
                    SetHereToDemo(false);

                    SetMaptitudeAvailability(true);
                    SetMaptitudeToDemo(false);

                    SetGoogleApiAvailability(true);
                    SetGoogleToDemo(false);
                }
                else
                {
                    SetHereApiAvailability(false);
                    SetHereToDemo(true);

                    SetMaptitudeAvailability(false);
                    // For a code outside the four listed, the Maptitude demo flag follows
                    // HasMaptitude as it stands on this instance at this point.
                    if (HasMaptitude)
                        SetMaptitudeToDemo(true);
                    else
                        SetMaptitudeToDemo(false);

                    SetGoogleApiAvailability(false);
                    SetGoogleToDemo(true);
                }

                // True only when the code, with its markers removed, names one of the products in
                // GetProductName.
                tempDescription = GetProductName(list[2]);
                if (tempDescription.IsNullOrEmpty())
                    return false;
                else
                    return true;
            }
            else
                return false;
        }

        /// <summary>
        /// The decrypted code must read computerId^DEMORESET^date. On success it clears the stored
        /// trial records so GetTrialDays treats the next call as a first run.
        /// </summary>
        public Tuple<bool, string> ResetDemo(string userCode, string computerId)
        {
            string decryptedUserCode = string.Empty;
            try
            {
                decryptedUserCode = JALRAREN.Common.Encryption.AES2.Decrypt(userCode, computerId, _salt);
            }
            catch (Exception ex)
            {
                return new Tuple<bool, string>(false, "Invalid Reset Code");
            }

            var list = decryptedUserCode.Split('^').ToList();
            if (list.Count != 3)
            {
                return new Tuple<bool, string>(false, "Invalid Reset Code");
            }
            // The first field must equal the same computerId argument used for decryption.
            if (list[0].ToString() != computerId)
            {
                return new Tuple<bool, string>(false, "Invalid username");
            }
            if (list[1].ToString() != "DEMORESET")
            {
                return new Tuple<bool, string>(false, "Invalid Reset Code");
            }

            // Parsed with en-US rules, so the date field is read in month/day/year order. The
            // parse sits outside any try, so an unreadable date throws to the caller instead of
            // returning a pair.
            var resetDate = DateTime.Parse(list[2].ToString(), CultureInfo.GetCultureInfo("en-US"));
            try
            {
                // The parsed date is midnight, so a code dated today already counts as expired
                // once the day has begun; only later dates pass.
                if (resetDate < DateTime.Now)
                {
                    return new Tuple<bool, string>(false, "Reset Code Expired");
                }
            }
            catch (Exception ex)
            { }
            try
            {
                // Removing the .dat file and the install and last-use registry values makes
                // GetInstallDate and GetLastUse both return FIRSTRUN, and two more registry values
                // are also deleted. The code used for the reset is stored under a separate value.
                if (File.Exists(FilePath(_fileName)))
                    File.Delete(FilePath(_fileName));

                string installDate = DateTime.Now.ToShortDateString();

                Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "{078FT03E39B1999852A7548BEP9U765T}", userCode);
                Helpers.RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "69A73D62A69203227D67126B5E989B39");
                Helpers.RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "7DCC5E537560C40552A7548BEC1D86E8");
                Helpers.RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "{57715B1E5F2C422989F4EDE3C8B8F949}");
                Helpers.RegistryHelper.DeleteValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "{332A303E39B1999852A7548BEC1D86E8}");

                return new Tuple<bool, string>(true, "Your demo copy of ZipStream has been successfully reset on your computer.");
            }
            catch (Exception ex)
            {
                return new Tuple<bool, string>(false, "An unexpected error occurred while attempting to reset your demo.");
            }
        }
        
        /// <summary>
        /// Refuses a code identical to the one stored by the last successful call, so the same code
        /// cannot be applied twice in a row. Otherwise it expects
        /// computerId^ENABLEMAPTITUDE^expiry, writes the expiry encrypted to the .map file and
        /// records the code.
        /// </summary>
        public Tuple<bool, string> EnableMaptitudeDemo(string userCode, string computerId)
        {
            string demoMappRegCA3C = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "{M87FT03E39B1999852A7548B7YEWD45M}");
            if (demoMappRegCA3C == userCode)
                return new Tuple<bool, string>(false, "The supplied code has already been used");                 

            string decryptedUserCode = string.Empty;
            try
            {
                decryptedUserCode = JALRAREN.Common.Encryption.AES2.Decrypt(userCode, computerId, _salt);
            }
            catch (Exception ex)
            {
                return new Tuple<bool, string>(false, "Invalid Code");
            }

            var list = decryptedUserCode.Split('^').ToList();
            if (list.Count != 3)
                return new Tuple<bool, string>(false, "Invalid Code");
            // The first field must equal the computerId argument that the code was decrypted with.
            if (list[0].ToString() != computerId)
                return new Tuple<bool, string>(false, "Invalid username");
            if (list[1].ToString() != "ENABLEMAPTITUDE")
                return new Tuple<bool, string>(false, "Invalid Code");

            var demoDate = list[2].ToString().ToDateTime();
            // An expiry earlier than now is refused before any file or registry write.
            if (demoDate < DateTime.Now)
            {
                return new Tuple<bool, string>(false, "Enable Maptitude Code Expired");
            }

            try
            {
                if (File.Exists(FilePath("JALRAREN.ZipStream.map")))
                    File.Delete(FilePath("JALRAREN.ZipStream.map"));

                // ValidateMaptitudeDemo parses this text with en-US rules, so the date must be
                // written in a form that culture reads back.
                string mapdate = JALRAREN.Common.Encryption.AES2.Encrypt(demoDate.ToString(), _salt);
                File.WriteAllText(FilePath("JALRAREN.ZipStream.map"), mapdate);

                // Stored only after the file write succeeds, so a failed write leaves the code
                // usable for another attempt.
                Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "{M87FT03E39B1999852A7548B7YEWD45M}", userCode);
                return new Tuple<bool, string>(true, "Your demo of ZalvaRa Maptitude Support has been successfully activated on your computer.");
            }
            catch (Exception ex)
            {
                return new Tuple<bool, string>(false, "An unexpected error occurred while attempting to activate your demo of ZalvaRa Maptitude Support.");
            }
        }

        /// <summary>
        /// Any .map file that decrypts to a date sets IsMaptitudeDemo. An expiry on or after today
        /// sets HasMaptitude and returns true; an earlier one sets MaptitudeDemoExpired and returns
        /// false. A missing or unreadable file returns false and leaves the properties as they
        /// were.
        /// </summary>
        public bool ValidateMaptitudeDemo()
        {
            try
            {
                if (!File.Exists(FilePath("JALRAREN.ZipStream.map")))
                    return false;

                string mapdate = File.ReadAllText(FilePath("JALRAREN.ZipStream.map"));

                DateTime decryptdate;
                try
                {
                    decryptdate = DateTime.Parse(JALRAREN.Common.Encryption.AES2.Decrypt(mapdate, _salt), CultureInfo.GetCultureInfo("en-US"));
                }
                catch (Exception ex)
                {
                    return false;
                }

                try
                {
                    IsMaptitudeDemo = true;
                    // Compared with today's midnight, e.g. an expiry parsed as this morning's
                    // midnight still passes for the whole day.
                    if (decryptdate >= DateTime.Now.Date)
                    {
                        HasMaptitude = true;
                        return true;
                    }

                    MaptitudeDemoExpired = true;
                    return false;
                }
                catch (Exception ex)
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Deletes the .map file and clears the three demo properties. Exceptions are swallowed, so
        /// a delete that throws leaves the properties unchanged.
        /// </summary>
        public void RemoveMaptitudeDemo()
        {
            try
            {
                if (File.Exists(FilePath("JALRAREN.ZipStream.map")))
                    File.Delete(FilePath("JALRAREN.ZipStream.map"));

                IsMaptitudeDemo = false;
                MaptitudeDemoExpired = false;
                HasMaptitude = false;
            }
            catch (Exception ex) { }
        }

        /// <summary>
        /// Each Set/Is pair shares one registry value name and stores the bool's text, "True" or
        /// "False", encrypted with _salt; Convert.ToBoolean reads it back.
        /// </summary>
        public void SetMaptitudeAvailability(bool isActive)
        {
            Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "7G5477D757G3437P9E0E4A5GF5EPPA43", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));        
        }
        /// <summary>
        /// Writes the Maptitude demo flag read back by IsMaptitudeInDemo.
        /// </summary>
        public void SetMaptitudeToDemo(bool isActive)
        {
            Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "K1873PE0A73K0036807K50513950508F", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));            
        }
        /// <summary>
        /// Defaults to false, so a machine with no stored value reads as unavailable.
        /// </summary>
        public bool IsMaptitudeAvailable()
        {
            bool result = false;
            string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "7G5477D757G3437P9E0E4A5GF5EPPA43");
            if (!tempValue.IsNullOrEmpty())
                result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
            return result;
        }

        /// <summary>
        /// Defaults to true, so a machine with no stored value reads as being in demo mode.
        /// </summary>
        public bool IsMaptitudeInDemo()
        {
            bool result = true;
            string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "K1873PE0A73K0036807K50513950508F");
            if (!tempValue.IsNullOrEmpty())
                result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
            return result;
        }

		/// <summary>
		/// Same storage scheme as SetMaptitudeAvailability, under its own value name.
		/// </summary>
		public void SetHereApiAvailability(bool isActive)
		{
			Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "2C5472D257C3437B9E0E4A5CF5EBBA43", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));
		}
		
        /// <summary>
        /// Writes the flag read back by IsHereInDemo.
        /// </summary>
        public void SetHereToDemo(bool isActive)
		{
			Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "b1873de4a73b4436847b54513954548f", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));
		}
		
        /// <summary>
        /// Missing value means false (unavailable).
        /// </summary>
        public bool IsHereApiAvailable()
		{
			bool result = false;
			string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "2C5472D257C3437B9E0E4A5CF5EBBA43");
			if (!tempValue.IsNullOrEmpty())
				result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
			return result;
		}
		
        /// <summary>
        /// Missing value means true (demo).
        /// </summary>
        public bool IsHereInDemo()
		{
			bool result = true;
			string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "b1873de4a73b4436847b54513954548f");
			if (!tempValue.IsNullOrEmpty())
				result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
			return result;
		}
		
		/// <summary>
		/// Same storage scheme as the other availability setters, under its own value name.
		/// </summary>
		public void SetGoogleApiAvailability(bool isActive)
		{
			Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "HcGPX522VE8W8VOD2Z07TABL0UT0QBT8", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));
		}
		
        /// <summary>
        /// Writes the flag read back by IsGoogleInDemo.
        /// </summary>
        public void SetGoogleToDemo(bool isActive)
		{
			Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "6n31DI167R1SM4JYKSMJ9N1GFYIWWYEZ", JALRAREN.Common.Encryption.AES2.Encrypt(isActive.ToString(), _salt));
		}
		
        /// <summary>
        /// Missing value means false (unavailable).
        /// </summary>
        public bool IsGoogleApiAvailable()
		{
			bool result = false;
			string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "HcGPX522VE8W8VOD2Z07TABL0UT0QBT8");
			if (!tempValue.IsNullOrEmpty())
				result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
			return result;
		}
		
        /// <summary>
        /// Missing value means true (demo).
        /// </summary>
        public bool IsGoogleInDemo()
		{
			bool result = true;
			string tempValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "6n31DI167R1SM4JYKSMJ9N1GFYIWWYEZ");
			if (!tempValue.IsNullOrEmpty())
				result = Convert.ToBoolean(JALRAREN.Common.Encryption.AES2.Decrypt(tempValue, _salt));
			return result;
		}

		/// <summary>
		/// Joins the common application-data folder, a fixed two-level subfolder and the file name;
		/// the folder is not created here, so writes fail if it does not exist.
		/// </summary>
		private string FilePath(string fileName)
        {
            return string.Format(@"{0}\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString(), @"JALRARENTechnologies\ZalvaRa", fileName);
        }

        private void SetInstallDate(string installDate)
        {
            // An empty or FIRSTRUN argument, in any case, becomes today's short date, so that
            // sentinel is never written to the registry.
            if (installDate.Length == 0 || installDate.ToUpper() == "FIRSTRUN")
                installDate = DateTime.Now.ToShortDateString();

            Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "69A73D62A69203227D67126B5E989B39", JALRAREN.Common.Encryption.AES2.Encrypt(installDate, _salt));
        }

        /// <summary>
        /// Reads the registry first and falls back to the .dat file only when the registry gives
        /// nothing. Returns a date string, HACKED when the stored text is not a date, or FIRSTRUN
        /// when neither source holds anything; decryption errors propagate to the caller.
        /// </summary>
        private string GetInstallDate()
        {
            string regValue = "";
            string decryptRegValue = "";
            string fileValue = "";

            regValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "69A73D62A69203227D67126B5E989B39");
            if (!regValue.IsNullOrEmpty())
                decryptRegValue = JALRAREN.Common.Encryption.AES2.Decrypt(regValue, _salt);

            // if install not saved then check to see if there is an installdate file
            if (decryptRegValue.IsNullOrEmpty())
            {
                //check to see if the file has install date
                fileValue = GetInstallDateFromFile();

                // if value is null/empty then do first time install
                if (!fileValue.IsNullOrEmpty())
                {
                    return fileValue;
                }
                else
                {
                    return "FIRSTRUN";
                }
            }
            else
            {
                if (!decryptRegValue.IsDate())
                {
                    return "HACKED";
                }
                else
                {
                    return decryptRegValue;
                }
            }
        }

        /// <summary>
        /// Returns an empty string when the file is absent, the decrypted text when it is a date,
        /// and HACKED otherwise; an exception from Decrypt reaches the caller.
        /// </summary>
        private string GetInstallDateFromFile()
        {
            string fileValue = "";
            if (File.Exists(FilePath(_fileName)))
            {
                using (StreamReader sr = new StreamReader(FilePath(_fileName)))
                {
                    fileValue = JALRAREN.Common.Encryption.AES2.Decrypt(sr.ReadToEnd(), _salt);
                    sr.Close();
                }
                if (fileValue.IsDate())
                {
                    return fileValue;
                }
                else
                {
                    return "HACKED";
                }
            }
            else
            {
                return "";
            }
        }

        private void SetLastUse(bool checkInstall)
        {
            string lastUse = "";
            // With checkInstall true, the write is skipped whenever DifferenceInDays from the
            // install date to now is above zero; with false, today's short date is always written.
            if (checkInstall && (GetInstallDate().ToDateTime()).DifferenceInDays(DateTime.Now) > 0)
                return;

            lastUse = DateTime.Now.ToShortDateString();
            Helpers.RegistryHelper.SetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "7DCC5E537560C40552A7548BEC1D86E8", JALRAREN.Common.Encryption.AES2.Encrypt(lastUse, _salt));
        }

        /// <summary>
        /// Registry only, with no file fallback: FIRSTRUN when nothing is stored, HACKED when the
        /// text is not a date, otherwise the date string.
        /// </summary>
        private string GetLastUse()
        {
            string regValue = "";
            string decryptRegValue = "";
            string fileValue = "";

            regValue = Helpers.RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\ZalvaRa\", "7DCC5E537560C40552A7548BEC1D86E8");
            if (!regValue.IsNullOrEmpty())
                decryptRegValue = JALRAREN.Common.Encryption.AES2.Decrypt(regValue, _salt);

            if (decryptRegValue.IsNullOrEmpty())
            {
                //no registry record
                return "FIRSTRUN";
            }
            else
            {
                if (!decryptRegValue.IsDate())
                {
                    return "HACKED";
                }
                else
                {
                    return decryptRegValue;
                }
            }
        }

        private string GetProductName(string productCode)
        {
            // Exact, case-sensitive match over eight codes; any other code, including one with a
            // marker left in it, gives an empty string, which callers treat as invalid.
            switch (productCode)
            {
                case "BASIC_ZIPCODE_DATA_FINDZIP":
                    return "Basic ZipCode Data FindZip";
                case "BASIC_ZIPCODE_DATA_LITE":
                    return "Basic ZipCode Data Lite";
                case "BASIC_ZIPCODE_DATA":
                    return "Basic ZipCode Data";
                case "PREMIUM_ZIPCODE_DATA_LITE":
                    return "Premium ZipCode Data Lite";
                case "PREMIUM_ZIPCODE_DATA":
                    return "Premium ZipCode Data";
                case "BASIC_ZIPCODE_DATA_MAPPOINT":
                    return "Basic ZipCode Data MapPoint";
                case "PREMIUM_DATA_POPULATION":
                    return "Premium Data Population";
                case "PREMIUM_DATA_EXPRESS":
                    return "Premium Data Express";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Reads the .lic file, decrypts the name and then the key, and on success fills the ref
        /// arguments. Most failure paths set computerId to empty and userDataFeeds to "Basic
        /// ZipCode Data" before returning false.
        /// </summary>
        private bool IsCustomerRegistered(ref string userDataFeeds, ref string computerId, ref int customerId, ref bool isSiteLicense, ref bool hasMaptitude)
        {
            // Set first so the padded id is in place; the early exits below overwrite it with
            // empty.
            computerId = GetComputerId();

            if (!File.Exists(FilePath("JALRAREN.ZipStream.lic")))
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";                
                return false;
            }

            string readText = "";
            string customerName = null;
            string encryptedRestrictionKey = null;

            try
            {
                // A file without '|' throws on readList[1]; the empty catch leaves
                // encryptedRestrictionKey null, which the check below rejects.
                using (StreamReader sr = new StreamReader(FilePath("JALRAREN.ZipStream.lic")))
                {
                    readText = sr.ReadToEnd();
                    sr.Close();
                }

                var readList = readText.Split('|');
                customerName = readList[0];
                encryptedRestrictionKey = readList[1];
            }
            catch { }

            if (customerName.IsNullOrEmpty() || encryptedRestrictionKey.IsNullOrEmpty())
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";                
                return false;
            }

            try
            {
                customerName = JALRAREN.Common.Encryption.AES2.Decrypt(customerName, _salt);
            }
            catch (Exception ex)
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";                
                return false;
            }

            //decrypt restriction key            
            try //attempt the encrypted GetComputerID
            {
                // Decryption is tried against the padded computer id first; only if that throws is
                // the decrypted customer name used instead.
                encryptedRestrictionKey = JALRAREN.Common.Encryption.AES2.Decrypt(encryptedRestrictionKey, GetComputerId(), _salt);
            }
            catch (Exception ex)
            {
                // attempt to decrypt with the customer name (old style)
                try
                {
                    encryptedRestrictionKey = JALRAREN.Common.Encryption.AES2.Decrypt(encryptedRestrictionKey, customerName, _salt);
                }
                catch (Exception)
                {
                    computerId = "";
                    userDataFeeds = "Basic ZipCode Data";
                    return false;
                }
            }

            if (encryptedRestrictionKey.IsNullOrEmpty())
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";
                return false;
            }

            string tempDescription = "";
            // The decrypted key holds customer id, computer id, and product code with optional
            // markers.
            var keycodeList = encryptedRestrictionKey.Split('^').ToList();
            if (keycodeList.Count != 3)
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";
                return false;
            }

            // TryParse writes straight into the ref argument, so a non-numeric field leaves 0
            // there and fails the check below.
            int.TryParse(keycodeList[0], out customerId);
            if (customerId == 0)
            {
                computerId = "";
                userDataFeeds = "Basic ZipCode Data";
                return false;
            }

            // Site license: SITELICENSE, HASMAPTITUDE and HASHERE are removed in turn, e.g.
            // "PREMIUM_ZIPCODE_DATASITELICENSEHASHERE" becomes "PREMIUM_ZIPCODE_DATA", which maps
            // to "Premium ZipCode Data". The key's computer field is not compared with this
            // machine.
            if (keycodeList[2].Contains("SITELICENSE"))
            {
                keycodeList[2] = keycodeList[2].Replace("SITELICENSE", "");

                //check if Maptitude support
                if (keycodeList[2].Contains("HASMAPTITUDE"))
                {
                    keycodeList[2] = keycodeList[2].Replace("HASMAPTITUDE", "");
                    hasMaptitude = true;
                }

                if (keycodeList[2].Contains("HASHERE"))
                {
                    keycodeList[2] = keycodeList[2].Replace("HASHERE", "");
                }

                tempDescription = GetProductName(keycodeList[2]);
                if (tempDescription.IsNullOrEmpty())
                {
                    computerId = "";
                    userDataFeeds = "Basic ZipCode Data";
                    // hasMaptitude may have been set by the marker above, so it is reset when the
                    // product code is unknown.
                    hasMaptitude = false;
                    return false;
                }
                else
                {
                    // Stars removed, e.g. "PC1************" becomes "PC1".
                    computerId = keycodeList[1].Replace("*", "");
                    userDataFeeds = tempDescription;
                    isSiteLicense = true;
                    return true;
                }
            }
            else
            {
                //check if Maptitude support
                if (keycodeList[2].Contains("HASMAPTITUDE"))
                {
                    keycodeList[2] = keycodeList[2].Replace("HASMAPTITUDE", "");
                    hasMaptitude = true;
                }

                if (keycodeList[2].Contains("HASHERE"))
                {
                    keycodeList[2] = keycodeList[2].Replace("HASHERE", "");
                }

                tempDescription = GetProductName(keycodeList[2]);
                if (tempDescription.IsNullOrEmpty())
                {
                    computerId = "";
                    userDataFeeds = "Basic ZipCode Data";
                    hasMaptitude = false;
                    return false;
                }
                else
                {
                    // A per-machine license must carry this machine's padded id exactly; a
                    // mismatch returns false without resetting the ref arguments.
                    if (keycodeList[1] == GetComputerId())
                    {
                        computerId = GetComputerId().Replace("*", "");
                        userDataFeeds = tempDescription;
                        return true;
                    }
                    else
                        return false;
                }
            }
        }
	}
}
