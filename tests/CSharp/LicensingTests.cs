using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using JALRAREN.Common.Encryption;
using JALRAREN.ZipStream.Utilities;
using Microsoft.Win32;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    /// <summary>
    /// Licensing keeps the trial in the registry and in files of the data folder. Each test saves
    /// both and puts them back, so the machine's trial state is left as it was; no licence is made.
    /// </summary>
    public class LicensingTests : IDisposable
    {
        private const string Key = @"SOFTWARE\JALRARENTechnologies\ZalvaRa\";
        // Where Licensing.GetLastUse reads the last use of the trial.
        private const string LastUseValue = "7DCC5E537560C40552A7548BEC1D86E8";
        private static readonly string[] Files = { "JALRAREN.ZipStream.dat", "JALRAREN.ZipStream.lic", "JALRAREN.ZipStream.map" };

        private readonly Dictionary<string, object> savedValues = RegistryValues();
        private readonly Dictionary<string, byte[]> savedFiles;

        public LicensingTests()
        {
            Directory.CreateDirectory(SampleDatabase.DataFolder);
            savedFiles = Files.ToDictionary(f => f, f => File.Exists(Path(f)) ? File.ReadAllBytes(Path(f)) : null);
        }

        public void Dispose()
        {
            using (var key = Registry.CurrentUser.CreateSubKey(Key))
            {
                foreach (var name in key.GetValueNames().Where(n => !savedValues.ContainsKey(n)))
                    key.DeleteValue(name);
                foreach (var value in savedValues)
                    key.SetValue(value.Key, value.Value);
            }
            foreach (var file in savedFiles)
                if (file.Value == null) File.Delete(Path(file.Key)); else File.WriteAllBytes(Path(file.Key), file.Value);
        }

        private static string Path(string file) => SampleDatabase.DataFolder + file;

        private static Dictionary<string, object> RegistryValues()
        {
            using (var key = Registry.CurrentUser.OpenSubKey(Key))
                return key == null ? new Dictionary<string, object>() : key.GetValueNames().ToDictionary(n => n, n => key.GetValue(n));
        }

        /// <summary>A machine that never ran the trial: no trial values and no install-date file.</summary>
        private static void ClearTrial()
        {
            // Under Mono a key's values are saved seconds after a change, even once the key has been
            // deleted and made again: save them first, so that they are not written back afterwards.
            using (var key = Registry.CurrentUser.OpenSubKey(Key))
                key?.Flush();
            Registry.CurrentUser.DeleteSubKeyTree(Key, false);
            File.Delete(Path("JALRAREN.ZipStream.dat"));
        }

        [Fact]
        public void NotRegisteredWithoutALicenceFile()
        {
            File.Delete(Path("JALRAREN.ZipStream.lic"));
            var licensing = new Licensing();
            Assert.False(licensing.IsRegistered);
            Assert.Equal("Basic ZipCode Data", licensing.UserDataFeeds);
            Assert.Equal("", licensing.ComputerId);
        }

        [Fact]
        public void FirstRunStartsAThirtyDayTrialThatCountsFromThatDay()
        {
            ClearTrial();
            Assert.Equal(30, new Licensing().GetTrialDays());
            Assert.True(File.Exists(Path("JALRAREN.ZipStream.dat")));
            Assert.Equal(30, new Licensing().GetTrialDays());
        }

        [Fact]
        public void ALastUseInTheFutureEndsTheTrial()
        {
            ClearTrial();
            new Licensing().GetTrialDays();
            string salt = (string)typeof(Licensing).GetField("_salt", BindingFlags.NonPublic | BindingFlags.Static).GetRawConstantValue();
            Registry.CurrentUser.CreateSubKey(Key).SetValue(LastUseValue, AES2.Encrypt(DateTime.Now.AddDays(3).ToShortDateString(), salt));
            Assert.Equal(0, new Licensing().GetTrialDays());
        }

        [Fact]
        public void WrongCodesAreRefusedAndChangeNothing()
        {
            var licensing = new Licensing();
            string computerId = licensing.GetComputerId();

            Assert.Equal(Tuple.Create(false, "Invalid License Code"), licensing.ValidateManualRegistrationLicense("not a code"));
            Assert.Equal(Tuple.Create(false, "Invalid Reset Code"), licensing.ResetDemo("not a code", computerId));
            Assert.Equal(Tuple.Create(false, "Invalid Code"), licensing.EnableMaptitudeDemo("not a code", computerId));
            Assert.Equal(savedValues, RegistryValues());
            Assert.Equal(savedFiles.Values, Files.Select(f => File.Exists(Path(f)) ? File.ReadAllBytes(Path(f)) : null));
        }
    }
}
