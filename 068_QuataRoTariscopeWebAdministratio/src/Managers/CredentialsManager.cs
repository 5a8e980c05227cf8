/*
 * Keeps the PostgreSQL login in the Windows credential store under one fixed target name, written
 * with machine-wide persistence and read back as a user name and password pair.
 */
using Meziantou.Framework.Win32;
using System;

namespace QuataRo.Tariscope.WebAdministration.TCX.Integration.Managers
{
    public static class CredentialsManager
    {
        private const string APP_NAME = "QuataRo.Tariscope.WebAdministration.TCX.Integration";

        public static (string UserName, string Password) GetCredentials()
        {
            var cred = CredentialManager.ReadCredential(APP_NAME);
            // When nothing is stored, a fixed default pair is returned, so ConnectionManager
            // always has a login to try.
            if (cred != null) { return (cred.UserName, cred.Password); }
            else { return ("phonesystem", ""); }
        }

        public static Tuple<string, string> GetCredentialsOld()
        {
            var cred = CredentialManager.ReadCredential(APP_NAME);
            if (cred != null) { return new Tuple<string, string>(cred.UserName, cred.Password); }
            else { return new Tuple<string, string>("phonesystem", ""); }
        }

        public static void UpdateCredentials(string UserName, string Password)
        {
            CredentialManager.WriteCredential(APP_NAME, UserName, Password, CredentialPersistence.LocalMachine);
        }
    }
}
