/*
 * Loads an encrypted, RSA-signed license key and checks it against this machine, its validity
 * window, a trial period and a subscription date. A caller builds the controller with an RSA key,
 * passes the encrypted key text to Load (GetLocalKeyNames can list key file paths from the
 * registry), then calls Verify or GetExpireDate, which both read the Key that Load replaced. A
 * trial period counts from a start date stored per machine, in encoded registry values on Windows
 * or a settings file on Linux, next to a last-request timestamp that each trial lookup refreshes.
 * Stored strings pass through EncodeString and DecodeString, which wrap CipherHelper with the
 * class's fixed salt.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Xml;
using Microsoft.Win32;
using QuataRo.Tariscope.WebAdministration.License.Enums;
using QuataRo.Tariscope.WebAdministration.License.Helpers;
using QuataRo.Tariscope.WebAdministration.License.Models;
using System.Runtime.InteropServices;
using QuataRo.Tariscope.WebAdministration.Settings;
using QuataRo.Speech.AppSettings;

namespace QuataRo.Tariscope.WebAdministration.License.Core
{
    internal class LicenseController
    {
        /// <summary>
        /// Load, EncodeString and DecodeString all pass this salt base64-encoded as CipherHelper's
        /// second argument, so key files and stored dates are written and read with the same value.
        /// </summary>
        private static readonly byte[] salt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// Leaves RSAKey at its default, so Load has no imported public key to check a signature
        /// with; only the other two constructors set one.
        /// </summary>
        public LicenseController()
        {
        }

        /// <summary>
        /// IsPrivate selects whether the private parts of the XML key are exported into RSAKey; the
        /// public parts are enough for Load's signature check.
        /// </summary>
        public LicenseController(string xmlkeystring, bool IsPrivate)
        {
            this.ImportKey(xmlkeystring, IsPrivate);
        }

        public LicenseController(RSAParameters rsakey)
        {
            this.ImportKey(rsakey);
        }


        /// <summary>
        /// Sets application key
        /// </summary>
        public ApplicationKey Key { get; private set; } = new ApplicationKey();

        /// <summary>
        /// Computer ID
        /// </summary>
        public string ID;

        /// <summary>
        /// Gets RSA private key
        /// </summary>
        /// 
        private RSAParameters RSAKey;

        /// <summary>
        /// Encrypted, then encodes string to base64 using internal salt
        /// </summary>
        /// <param name="strToEncode"></param>
        /// <returns></returns>
        public static string EncodeString(string strToEncode)
        {
            // Any exception from CipherHelper becomes a null result, so callers get null instead
            // of an exception.
            try
            {
                return CipherHelper.Encrypt(strToEncode, Convert.ToBase64String(salt));
            }
            catch
            {
                return null;
            }

        }

        /// <summary>
        /// Encrypted using internal salt
        /// Decodes string from base64, then decrypts using internal salt
        /// </summary>
        /// <param name="strToDecode"></param>
        /// <returns></returns>
        internal static string DecodeString(string strToDecode)
        {
            try
            {
                // A null result here reaches ApplicationKey.UnPrepareDate in the trial code, where
                // the surrounding catch blocks absorb any resulting failure.
                return CipherHelper.Decrypt(strToDecode, Convert.ToBase64String(salt));
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Gets trial expire date
        /// </summary>
        /// <returns></returns>
        public DateTime? GetExpireDate()
        {
            // Returns the earlier of the trial end and ValidTo, or null when the key has neither;
            // e.g. a 30-day trial started 10 days ago ends in 20 days, and a ValidTo 60 days out
            // is later, so the trial end wins.
            DateTime? res = null;

            // read trial expire date
            if (!string.IsNullOrWhiteSpace(Key.TrialPeriod))
            {
                // GetTrialStartDate also writes the current time as the last request, so this
                // getter changes stored state; it returns DateTime.MinValue when the clock looks
                // turned back, which puts the trial end near MinValue.
                var startDate = GetTrialStartDate();
                // int.Parse throws on a non-numeric TrialPeriod, and nothing here catches it.
                res = startDate.AddDays(int.Parse(Key.TrialPeriod));
            }

            // read license expire date
            if (!string.IsNullOrWhiteSpace(Key.ValidTo))
            {
                // With no trial, res is null and MaxValue stands in, so ValidTo is always taken.
                if ((res ?? DateTime.MaxValue) > ApplicationKey.UnPrepareDate(Key.ValidTo))
                {
                    res = ApplicationKey.UnPrepareDate(Key.ValidTo);
                }
            }

            return res;

        }

        /// <summary>
        /// Gets stored license keys paths from registry
        /// </summary>
        /// <returns>array of key file path</returns>
        /// 

        public List<string> GetLocalKeyNames(string ApplicationName, RegistryKey RegistrySection = null)
        {
            List<string> lstRes = new List<string>();

            // Without an explicit hive the lookup reads HKEY_LOCAL_MACHINE.
            if (RegistrySection == null)
                RegistrySection = Registry.LocalMachine;

            var SubKey = string.Format("SOFTWARE\\QuataRo\\{0}\\LicenseKey", ApplicationName);

            // OpenSubKey returns null when the subkey is missing, so GetValueNames below throws
            // and the catch supplies the fallback path.
            RegistryKey rs = RegistrySection.OpenSubKey(SubKey, RegistryKeyPermissionCheck.ReadSubTree);

            try
            {
                foreach (var name in rs.GetValueNames())
                {
                    // Every value under the subkey is taken as a key file path, whatever its name.
                    lstRes.Add(rs.GetValue(name).ToString());
                }
            }
            catch
            {
                // An exception partway through keeps the paths already added and appends trial.key
                // from the application base directory.
                lstRes.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "trial.key"));
            }

            return lstRes;
        }


        /// <summary>
        /// Loads license from signed XML string
        /// </summary>
        /// <param name="FileContent">XML string containing license</param>
        /// <returns></returns>
        public bool Load(string FileContent)
        {
            // The lock serializes concurrent Load calls on one instance; Verify and GetExpireDate
            // do not take it.
            lock (this)
            {
                bool result = false;

                try
                {
                    XmlDocument xdoc = new XmlDocument();
                    // The key file holds ciphertext; it is decrypted first, and the result must be
                    // the signed XML document.
                    var decryptedFile = CipherHelper.Decrypt(FileContent, Convert.ToBase64String(salt));
                    xdoc.LoadXml(decryptedFile);

                    // Create a new SignedXml object and pass it

                    SignedXml signedXml = new SignedXml(xdoc);

                    // Load the signature node.
                    signedXml.LoadXml((XmlElement)xdoc.GetElementsByTagName("Signature",
                                                    SignedXml.XmlDsigNamespaceUrl)[0]);

                    RSACryptoServiceProvider csp = new RSACryptoServiceProvider();
                    csp.ImportParameters(RSAKey);

                    // Key is replaced only after the signature verifies against RSAKey, so a
                    // failed load keeps the previous Key.
                    if (signedXml.CheckSignature(csp))
                    {
                        Key = ApplicationKey.FromXML(xdoc);
                        result = true;
                    }
                    else
                    {
                        throw new ArgumentException("Key content signature is invalid");
                    }

                }
                catch (Exception)
                {
                    // Every failure, the invalid-signature exception above included, reaches the
                    // caller as this one ArgumentException, so Load either returns true or throws.
                    throw new ArgumentException("Old key format. You must use the Core key format.");
                }
                return result;
            }
        }

        /// <summary>
        /// Verifies license validity state
        /// </summary>
        /// <returns>validity state</returns>
        public EnumVerifyResult Verify()
        {
            // Passing null skips the subscription check.
            return Verify(null);
        }
        /// <summary>
        /// Verifies license validity state
        /// </summary>
        /// <param name="ApplicationReleaseDate">release date of application for subscription verification, pass null if you do not want to check subscription</param>
        /// <returns>validity state</returns>
        public EnumVerifyResult Verify(DateTime? ApplicationReleaseDate)
        {
            // Load only assigns Key from ApplicationKey.FromXML, so this guards against that
            // method yielding null.
            if (Key == null)
                throw new Exception("Activation key is not loaded");

            // Machine binding applies only to keys that carry a ComputerID.
            if (!string.IsNullOrWhiteSpace(Key.ComputerID))
            {
                // A key whose serial attribute equals one of these entries has ID replaced with
                // "0" before the comparison below.
                List<String> WhiteHardwareList = new List<String> { "029C-7696-3EAB-2958",
                "0613-E9AB-D8E1-0D50",
                "0F50-2457-EDE7-911F",
                "1191-C929-E630-E0D5",
                "12F7-C074-96BE-E234",
                "16F6-38D2-90KT-A2C0",
                "17AD-33B2-FB64-C3F7",
                "1C37-BC7F-3A5E-7AE9",
                "200B-284C-710B-E1D1",
                "22A2-2A6E-A851-6B72",
                "285E-99BE-7B4B-F4A6",
                "2D6F-BB78-F9F5-F041",
                "2EDE-3784-3EB3-D88F",
                "3021-0ED7-618A-4AA8",
                "318K-28M7-3E0D-E4D4",
                "31E0-EB16-4090-73C5",
                "3234-D76D-B135-D9B4",
                "3804-13F8-91CD-8F65",
                "3A5D-6E4A-23E9-2559",
                "459B-306E-U2AD-FX1P",
                "45EA-4417-A308-B238",
                "4766-1BBF-2D27-3092",
                "485F-B0E5-C50D-B5A5",
                "4A0B-27C0-48AF-26D6",
                "4AC4-F48D-E509-5B32",
                "527E-6A43-8B01-96C8",
                "5E44-6197-66C7-DD60",
                "6257-3A68-F5C3-766C",
                "64AB-7A68-9E97-EFD4",
                "7911-5BB7-9E48-0537",
                "7939-A036-95A8-FC4B",
                "7CC0-A465-38EM-49U1",
                "7WFP-B02S-Z96Y-RN5D",
                "83B9-6638-FFBD-1662",
                "84D8-0C15-A376-81B4",
                "84E7-007F-E180-4B27",
                "8594-CDY7-EPA1-2FGQ",
                "877D-3827-0D00-FB28",
                "8837-5298-7490-0491",
                "8933-B33D-DB7F-60C6",
                "8978-3520-7E61-0A68",
                "8AE2-6147-F3RV-L19P",
                "8B39-B9F6-0F19-6B68",
                "8E0T-C42A-B17R-6M5V",
                "9519-4B7D-02B6-ACE4",
                "9669-903C-4C41-0BE9",
                "97EC-DE13-CD36-2BA0",
                "9C5D-2A0Q-FMDB-7BUF",
                "9D1E-7D3E-ED40-A6F9",
                "9E02-C788-989D-245D",
                "A06B-C6F0-F486-7483",
                "A41E-0634-260D-046B",
                "A6A3-88BD-DB67-9BB1",
                "B0AC-6B2C-F11B-4D1C",
                "B66B-FAEC-7251-0EDB",
                "BD4A-9962-3814-E9AB",
                "BE42-8771-45B3-8056",
                "C025-0E69-4AF6-385D",
                "C73D-DE5A-6AAC-3C88",
                "C793-8E9A-0DF1-D957",
                "C79A-BFC2-72DC-0482",
                "C93C-850A-B034-3B51",
                "CCEC-9B09-7159-F7F7",
                "CDAC-A5C5-9CA4-4CA4",
                "CF9D-5EB8-24TA-90M4",
                "D0DA-5A0E-01CF-7C6F",
                "D5BE-423A-9FSN-1L8Y",
                "E2A4-969F-28F0-6260",
                "E496-842E-353B-A1C3",
                "E865-BC71-3269-684A",
                "F292-B12A-E05C-8EBA",
                "F6E0-04E6-71E6-ADE7",
                "F6E9-AA3F-CAF9-E067",
                "F92D-788Q-R697-82CC",
                "F9CA-43E8-D865-663F" };


                var HardwareSerial = Key.Attributes["serial"];

                foreach (var hardware in WhiteHardwareList)
                {
                    if (hardware == HardwareSerial)
                    {
                        // The replacement ID then goes through the same distance check as any
                        // other ID.
                        ID = "0";
                        break;
                    }
                }

                // More than 32 differing positions fails; e.g. IDs of equal length that differ in
                // 3 characters give 3 and pass, while a length mismatch or a blank side gives
                // int.MaxValue and fails.
                if (GetStringDifference(Key.ComputerID, ID) > 32)
                    return EnumVerifyResult.InvalidComputerID;
            }

            // Checks run in order and the first failure is returned, so an expired key reports
            // KeyExpired even if its trial has also ended.
            DateTime? finalDate;

            // verify license validity start date if any
            if (!string.IsNullOrWhiteSpace(Key.ValidFrom))
            {
                finalDate = ApplicationKey.UnPrepareDate(Key.ValidFrom);
                // A start date still in the future is reported as KeyExpired; there is no separate
                // code for a key that is not yet valid.
                if (finalDate > DateTime.Now)
                    return EnumVerifyResult.KeyExpired;
            }

            // verify license validity
            if (!string.IsNullOrWhiteSpace(Key.ValidTo))
            {
                finalDate = ApplicationKey.UnPrepareDate(Key.ValidTo);
                if (finalDate < DateTime.Now)
                    return EnumVerifyResult.KeyExpired;
            }

            if (!string.IsNullOrWhiteSpace(Key.TrialPeriod))
            {
                // This call refreshes the stored last-request time, as in GetExpireDate.
                var TrialStartDate = GetTrialStartDate();

                // If the clock check in GetTrialStartDate fails, the start is DateTime.MinValue,
                // so any trial length lands in the past and TrialExpired is returned.
                if (TrialStartDate.AddDays(Convert.ToInt32(Key.TrialPeriod)) < DateTime.Now)
                    return EnumVerifyResult.TrialExpired;


            }

            // The subscription compares the application's release date, not today: a build
            // released after SubscriptionTo fails even while the subscription end is still ahead
            // on the calendar.
            if (ApplicationReleaseDate != null && !string.IsNullOrWhiteSpace(Key.SubscriptionTo))
            {
                if (ApplicationReleaseDate > ApplicationKey.UnPrepareDate(Key.SubscriptionTo))
                    return EnumVerifyResult.SubscriptionExpired;

            }

            return EnumVerifyResult.OK;

        }

        /// <summary>
        /// Gets string diff length, if not same lenght or empty then returns max int
        /// </summary>
        /// <param name="str1"></param>
        /// <param name="str2"></param>
        /// <returns></returns>
        private static int GetStringDifference(string str1, string str2)
        {
            int nRes = 0;
            // Strings of different length are treated as maximally different rather than padded.
            if (string.IsNullOrWhiteSpace(str1) || string.IsNullOrWhiteSpace(str2) || str1.Length != str2.Length)
                return int.MaxValue;

            // Counts positions where the characters differ, e.g. "ABCD" against "ABXD" gives 1.
            for (int i = 0; i <= str1.Length - 1; i++)
            {
                if (str1[i] != str2[i])
                    nRes += 1;
            }

            return nRes;
        }

        /// <summary>
        /// Sets RSA private key
        /// </summary>
        /// <param name="key"></param>
        private bool ImportKey(RSAParameters key)
        {
            RSAKey = key;
            return true;
        }
        /// <summary>
        /// Sets RSA private key
        /// </summary>
        /// <param name="xmlstring"></param>
        private bool ImportKey(string xmlstring, bool IsPrivate)
        {
            // Undecodable key data imports no key, so no key file can verify against it.
            if (xmlstring == null) return false;
            RSACryptoServiceProvider rsap = new RSACryptoServiceProvider();
            rsap.FromXmlString(xmlstring);
            // With IsPrivate false only the modulus and exponent are kept.
            RSAKey = rsap.ExportParameters(IsPrivate);

            return true;
        }

        /// <summary>
        /// Gets trial start date
        /// </summary>        
        private DateTime GetTrialStartDate()
        {
            // Platforms other than Windows and Linux, and a failed clock check, return
            // DateTime.MinValue.
            if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                var lastDateTime = Windows.GetLastRequestDate();

                // The check fails when the stored last request is more than 1.123 hours ahead of
                // now: stored 3 hours ahead gives 3 > 1.123, so MinValue is returned; a
                // never-stored MinValue gives a large negative difference and passes.
                if (((lastDateTime - DateTime.Now).TotalHours > 1.123) == false)
                {
                    var trialStartDate = Windows.GetTrialStartDate();
                    // The commit runs after reading the start date, so the next call compares
                    // against this request's time.
                    Windows.CommitRequest();
                    return trialStartDate;
                }
            }
            else if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
            {
                var lastDateTime = Linux.GetLastRequestDate();

                if (((lastDateTime - DateTime.Now).TotalHours > 1.123) == false)
                {
                    var trialStartDate = Linux.GetTrialStartDate();
                    Linux.CommitRequest();
                    return trialStartDate;
                }
            }
            return DateTime.MinValue;
        }

        class Windows
        {
            /// <summary>
            /// Gets time from registry
            /// </summary>
            /// <returns></returns>
            public static DateTime GetTrialStartDate()
            {
                // Starting from now means a first run, or a failure swallowed below, reports the
                // trial as starting at this moment.
                DateTime date = DateTime.Now;
                RegistryKey items = null;

                string Sub = "4T0DikWtyIUQ2++iiYDtf2Gw4uYztHlIbmR3DXyXjXAg4TCyHjwLXM1fHh/Nb8MekNRmHYYhq+FtkMDIMK3yiivOo2tW0UutDI32GXXrs1B2c1o6RpW3LdWte3ONfqvSdN9DQUQnSLHpQyhsRyno8fHF0m6gKU3yYSDg8Ql5Rr4=";

                try
                {
                    // The subkey path is stored encoded and opened writable under
                    // HKEY_LOCAL_MACHINE; lacking write access throws, and the empty catch then
                    // leaves the date at now.
                    items = Registry.LocalMachine.OpenSubKey(DecodeString(Sub), true);

                    if (items != null)
                    {
                        var dateval = items.GetValue("Version256sha");


                        if (dateval != null)
                        {
                            // Any exception while decoding or casting is swallowed, leaving date
                            // at now.
                            date = (DateTime)ApplicationKey.UnPrepareDate(DecodeString(dateval.ToString()));
                        }
                        else
                        {
                            // On first use the current time is recorded as the trial start, so
                            // later calls read it back.
                            items.SetValue("Version256sha", EncodeString(ApplicationKey.PrepareDate(date)), RegistryValueKind.String);
                        }
                    }
                    else
                    {
                        // When the subkey is missing it is created and the start date written in
                        // one pass.
                        items = Registry.LocalMachine.CreateSubKey(DecodeString(Sub), true);
                        items.SetValue("Version256sha", EncodeString(ApplicationKey.PrepareDate(date)), RegistryValueKind.String);
                    }
                }
                catch { }

                // Closing happens after the catch, so the handle is released even when a registry
                // step threw.
                if (items != null)
                    items.Close();

                return date;
            }

            /// <summary>
            /// Gets last request date from registry
            /// </summary>
            /// <returns></returns>
            public static DateTime GetLastRequestDate()
            {
                // With nothing stored the result stays MinValue, which the caller's clock check
                // treats as passing.
                DateTime date = DateTime.MinValue;
                RegistryKey items = null;
                string Sub = "4T0DikWtyIUQ2++iiYDtf2Gw4uYztHlIbmR3DXyXjXAg4TCyHjwLXM1fHh/Nb8MekNRmHYYhq+FtkMDIMK3yiivOo2tW0UutDI32GXXrs1B2c1o6RpW3LdWte3ONfqvSdN9DQUQnSLHpQyhsRyno8fHF0m6gKU3yYSDg8Ql5Rr4=";

                try
                {
                    items = Registry.LocalMachine.OpenSubKey(DecodeString(Sub), true);

                    if (items != null)
                    {
                        // The last-request time is kept in the same encoded subkey as the trial
                        // start, under a different value name.
                        var dateval = items.GetValue("Build256sha");

                        if (dateval != null)
                            date = (DateTime)ApplicationKey.UnPrepareDate(DecodeString(dateval.ToString()));

                    }

                }
                catch { }

                if (items != null)
                    items.Close();

                return date;
            }

            /// <summary>
            /// Commits request date to registry to check for time altering
            /// </summary>            
            public static void CommitRequest()
            {
                RegistryKey items = null;
                string Sub = "4T0DikWtyIUQ2++iiYDtf2Gw4uYztHlIbmR3DXyXjXAg4TCyHjwLXM1fHh/Nb8MekNRmHYYhq+FtkMDIMK3yiivOo2tW0UutDI32GXXrs1B2c1o6RpW3LdWte3ONfqvSdN9DQUQnSLHpQyhsRyno8fHF0m6gKU3yYSDg8Ql5Rr4=";
                try
                {
                    items = Registry.LocalMachine.OpenSubKey(DecodeString(Sub), true);
                    if (items == null)
                    {
                        items = Registry.LocalMachine.CreateSubKey(DecodeString(Sub), true);
                    }
                    // Each commit overwrites the previous last-request time with the current time,
                    // encoded like the trial start.
                    items.SetValue("Build256sha", EncodeString(ApplicationKey.PrepareDate(DateTime.Now)), RegistryValueKind.String);
                }
                catch
                {
                }
                if (items != null)
                {
                    items.Close();
                }
            }


        }

        class Linux
        {
            /// <summary>
            /// Gets time from settings file
            /// </summary>
            /// <returns></returns>
            public static DateTime GetTrialStartDate()
            {
                // As on Windows, the current time is the start date for a first run or after a
                // swallowed failure.
                DateTime date = DateTime.Now;
                string strDate;

                try
                {
                    // The settings file sits in the common folder from TariscopeSettings, and the
                    // using block disposes the stream after each access.
                    using (var settings = new AppSettingsStream(Path.Combine(TariscopeSettings.Paths.NanoCommonFolder, "adobedc.nanorc")))
                    {
                        // An empty default marks a first run, in which case the current time is
                        // written back.
                        strDate = settings.Read<string>("VersionHASH", "");
                        if (string.IsNullOrWhiteSpace(strDate))
                        {
                            settings.Write("VersionHASH", EncodeString(ApplicationKey.PrepareDate(date)));
                        }
                        else
                        {
                            // A value that fails to decode or convert throws, the empty catch
                            // absorbs it, and date stays at now.
                            date = (DateTime)ApplicationKey.UnPrepareDate(DecodeString(strDate));
                        }
                    }
                }
                catch { }

                return date;
            }

            /// <summary>
            /// Gets last request date from settings file
            /// </summary>
            /// <returns></returns>
            public static DateTime GetLastRequestDate()
            {
                try
                {
                    using (var settings = new AppSettingsStream(Path.Combine(TariscopeSettings.Paths.NanoCommonFolder
                                                                            , "adobedc.nanorc")))
                    {
                        // A missing value falls back to an encoded MinValue, so it decodes back to
                        // MinValue.
                        var seq = settings.Read<string>("BuildHASH"
                                                        , EncodeString(ApplicationKey.PrepareDate(DateTime.MinValue)));
                        var date = ApplicationKey.UnPrepareDate(DecodeString(seq));

                        // A null date makes .Value throw, and the catch turns that into MinValue.
                        return date.Value;
                    }
                }
                catch { }

                return DateTime.MinValue;
            }

            /// <summary>
            /// Commits request date to settings file to check for time altering
            /// </summary>            
            public static void CommitRequest()
            {
                try
                {
                    using (var settings = new AppSettingsStream(Path.Combine(TariscopeSettings.Paths.NanoCommonFolder
                                                                            , "adobedc.nanorc")))
                    {
                        // This value is what GetLastRequestDate reads on the next trial lookup.
                        settings.Write("BuildHASH"
                                        , EncodeString(ApplicationKey.PrepareDate(DateTime.Now)));
                    }
                }
                catch
                {
                }
            }
        }
    }
}
