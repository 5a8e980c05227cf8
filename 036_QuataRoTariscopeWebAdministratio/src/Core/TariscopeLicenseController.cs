/*
 * Wraps a LicenseController built from an embedded encoded string and the caller's hardware ID,
 * then loads, verifies and reads a license key. The usual order is construct, Load, then Validate
 * or GetElement; ExpireDate, Key and the getters all read the wrapped controller, so their results
 * depend on what Load parsed. StartActivationLookup and UploadKey share the static
 * ActivationLookuper timer: the first sets the awaited request ID and starts it, and the second
 * stops it after saving the key and recording its path in the registry for later Load calls.
 */
using System;
using System.IO;
using System.Threading;
using QuataRo.Tariscope.WebAdministration.Share;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.WebAdministration.License.Enums;
using QuataRo.Tariscope.WebAdministration.License.Events;
using QuataRo.Tariscope.WebAdministration.License.Models;

namespace QuataRo.Tariscope.WebAdministration.License.Core
{
    class TariscopeLicenseController
    {
        // Registry
        public const string REG_TSKEY = "TariscopeKey";

        public const string TARISCOPE_KEY_NAME = "tariscope.key";
        const string TrialKeyFileName = "trial.key";
        const string keydata = "qRskRjFmOVyYVUY4GQDEM4cqfdsgHr3l/xXvLGUnrW+HhM+fH5TPKu3sc51RRn71LMlREuMrrHinrTvwZD8nv8EvQUxCTWdsP7GKAi6zyzruYgrnvlVqkAX7RnFl0gvTrQBNjcI4Ve4EHWvxXRZr2/KZatRPBzqo/wgMah8WDWqbNGgly4QDkcjgxrUpiu/cw8pMZyQrto+90d23ZmmnWED1RYCFB33zT/8CF1AJ2RsKwpiW9hedyTDE0CVlYQenXhk6bskdlIQv1aqUkbqKWkZh1KH6+LI3qPT8kur8GTdEmamvZXOtnbYhp7NVDDDHwCQ3bzjxPJNnN9thMJNq0n2k9eg+/oFl97+ruMcvPVB4Ah9mAeKoaXt+BXKT8LuKn3L69cm5n5Xoeyg1BFCwHPC5E/S16NKboJqBRWfSVrVPEIq2wA3NCYT0k4ZSY/ayEPFsf9ZRjnjzCRShKWp/3e+azL/bDUl3tS/EC/H4qQiXPfpRb+1gGB5d5ybGSH/gVzE+Wd5yMGFTZfXQdF4RbaY/IbIiJvfpJy2pIl7xIy0rJcuRi9a7v29Kg8N+LceHOF2Ala8sjEBeDiB3mUSO3wBVSSNtbcMX1sSFQG537wDR5I15qua87P6MsUS/ewyn";

        LicenseController Controller { get; set; }

        public DateTime? ExpireDate { get => Controller.GetExpireDate(); }

        public ApplicationKey Key { get => Controller.Key; }

        public TariscopeLicenseController(string HardwareId)
        {
            // The decoded embedded string goes to the wrapped controller, and the hardware ID is
            // set through the initializer right after construction.
            Controller = new LicenseController(LicenseController.DecodeString(keydata), false)
            {
                ID = HardwareId
            };
        }

        /// <summary>
        /// Takes the path stored under REG_TSKEY; if that file is absent, trial.key in the common
        /// folder is used. Any failure, including a missing trial file, is logged by message only
        /// and returns false instead of throwing.
        /// </summary>
        public bool Load()
        {
            try
            {
                string KeyFileName = RegistryHelper.ReadValue(REG_TSKEY, Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), TARISCOPE_KEY_NAME));

                if (!File.Exists(KeyFileName))
                {
                    // Try trial
                    KeyFileName = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), TrialKeyFileName);

                    Logger.Debug($"Key file not found, using trial: {KeyFileName}");
                }

                // Only the file name is logged; the folder is replaced by a placeholder.
                Logger.Debug($"Request key file name: <fake path>\\{Path.GetFileName(KeyFileName)}");

                // Read content
                string KeyContent = File.ReadAllText(KeyFileName);
                // Whitespace-only content counts as no key and takes the false path through the
                // catch.
                if (string.IsNullOrWhiteSpace(KeyContent))
                {
                    // No key? No.
                    throw new InvalidDataException("No key received");
                }

                // Parse key
                Controller.Load(KeyContent);
                return true;
            }
            catch (Exception e)
            {
                Logger.Status("Load exception: " + e.Message);
                return false;
            }
        }

        public EnumVerifyResult Validate()
        {
            return Controller.Verify();
        }


        public void StartActivationLookup(string ID)
        {
            ActivationLookuper.RequestID = ID;
            Logger.Debug($"Key request sent, waiting for: {ID}");

            ActivationLookuper.Attempts = 0;
            // Attempts is reset first so counting starts fresh; the timer first fires after 1
            // second and then every 100 seconds until UploadKey stops it.
            ActivationLookuper.Timer.Change(1000, 100000);
        }

        public void UploadKey(byte[] KeyContent)
        {
            string KeyFileName = Path.Combine(TariscopeCommonPath.GetTariscopeCommonFolder(), TARISCOPE_KEY_NAME);
            Logger.Debug($"Set key content from file: {KeyFileName}");

            // Overwrites any existing key file; the registry entry written next points Load at
            // this file from then on.
            File.WriteAllBytes(KeyFileName, KeyContent);
            // store the key file path in the registry
            RegistryHelper.WriteValue(REG_TSKEY, KeyFileName);

            ActivationLookuper.Timer?.Change(Timeout.Infinite, Timeout.Infinite); // STOP
        }

        public string GetElement(string ElementName)
        {
            if (ElementName is null) { throw new ArgumentNullException(nameof(ElementName)); }

            try
            {
                // Any exception from this lookup is logged and turned into an empty string, so
                // callers cannot tell a failed lookup from an empty attribute.
                return Controller.Key.Attributes[ElementName];
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                return string.Empty;
            }
        }

        public T GetElement<T>(string ElementName)
        {
            if (ElementName is null) { throw new ArgumentNullException(nameof(ElementName)); }

            try
            {
                // Converts the string result with Convert.ChangeType: "5" requested as int gives
                // 5, while "abc" throws and returns default(T), which is 0 for int.
                return (T)Convert.ChangeType(GetElement(ElementName), typeof(T));
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                return default(T);
            }
        }
    }
}
