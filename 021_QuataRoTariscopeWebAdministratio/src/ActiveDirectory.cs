using System;
using System.Net;
using System.DirectoryServices.Protocols;
using System.Text.RegularExpressions;
using System.Runtime.CompilerServices;

namespace QuataRo.Tariscope.WebAdministration.AD
{
    public class ActiveDirectory
    {
        /// <summary>
        /// Returns Success only when Bind completes without throwing; every other outcome maps to a
        /// refusal reason or Unknown.
        /// </summary>
        public static AccountAuthenticationResponse Authenticate(string domain, string username, string password)
        {
            // Una contraseña vacía provocaría un Bind anónimo o con las credenciales del proceso
            if (string.IsNullOrEmpty(password))
                return AccountAuthenticationResponse.InvalidCredentials;

            try
            {
                // Creamos una nueva conexión LDAP al dominio especificado, hacemos un Bind con las credenciales del usuario indicado
                // y si todo fue correcto, significa que el usuario está autenticado
                using (var ldapConnection = new LdapConnection(domain) { Credential = new NetworkCredential(username, password) })
                    ldapConnection.Bind();

                return AccountAuthenticationResponse.Success;
            }
            catch (LdapException ldapException)
            {
                // Nullable
                if (ldapException.ServerErrorMessage != null)
                {
                    // Pasamos el mensaje de error a una expresión regular y capturamos el código de error Win32 asociado
                    string errorCode = ldapErrorCodeCapture.Match(ldapException.ServerErrorMessage).Groups[1].Value.ToUpperInvariant();

                    // The captured code is uppercased so hex letters match these cases whatever
                    // their case in the server message; a message without the pattern yields an
                    // empty string, which matches no case and falls through to Unknown.
                    switch (errorCode)
                    {
                        case "525":
                            return AccountAuthenticationResponse.NotFound;
                        case "52E":
                            return AccountAuthenticationResponse.InvalidCredentials;
                        case "530":
                            return AccountAuthenticationResponse.LoginNotPermittedTime;
                        case "531":
                            return AccountAuthenticationResponse.LoginNotPermittedWorkstation;
                        case "532":
                            return AccountAuthenticationResponse.PasswordExpired;
                        case "533":
                            return AccountAuthenticationResponse.AccountDisabled;
                        case "701":
                            return AccountAuthenticationResponse.AccountExpired;
                        case "773":
                            return AccountAuthenticationResponse.ResetPasswordRequired;
                        case "775":
                            return AccountAuthenticationResponse.AccountLocked;
                    }
                }
            }
            catch { }
            
            return AccountAuthenticationResponse.Unknown;
        }
        /// <summary>
        /// Captures the token between ", data " and the next comma in the server error message,
        /// e.g. "52e" from "..., data 52e, ...".
        /// </summary>
        private static readonly Regex ldapErrorCodeCapture = new Regex(", data (\\w+),", RegexOptions.Compiled | RegexOptions.CultureInvariant | RegexOptions.Singleline);
    }

    /// <summary>
    /// Each value except Success and Unknown equals the hex code the switch matches, so casting the
    /// result to uint yields that code; Unknown is uint.MaxValue.
    /// </summary>
    public enum AccountAuthenticationResponse : uint
    {
        // Login correcto
        Success = 0x000000,
        // Cuenta de usuario no encontrada
        NotFound = 0x525,
        // Credenciales inválidas (la contraseña es incorrecta, nunca se indica cuando el nombre de usuario no es válido)
        InvalidCredentials = 0x52E,
        // El usuario no tiene permisos para acceder en ese horario
        LoginNotPermittedTime = 0x530,
        // En usuario no tiene permisos de acceso desde la computadora en la que se encuentra
        LoginNotPermittedWorkstation = 0x531,
        // La contraseña del usuario expiró
        PasswordExpired = 0x532,
        // Cuenta deshabilitada
        AccountDisabled = 0x533,
        // Cuenta de usuario expirada
        AccountExpired = 0x701,
        // Contraseña expirada, se necesita un cambio de contraseña
        ResetPasswordRequired = 0x773,
        // Cuenta bloqueada
        AccountLocked = 0x775,
        // Valor máximo, indica que el proceso de login falló pero no se obtuvo el error Win32 detallado
        Unknown = 0xFFFFFFFF
    }

    /// <summary>
    /// Values are single bits, so a group can combine a scope with SystemCreated and SecurityGroup.
    /// </summary>
    [Flags]
    public enum ActiveDirectoryGroupType
    {
        None = 0,
        SystemCreated = 1,
        GlobalScope = 2,
        DomainLocalScope = 4,
        UniversalScope = 8,
        /// <summary>
        /// 0x80000000 exceeds int.MaxValue, so unchecked is needed; the value sets the sign bit and
        /// is negative as an int.
        /// </summary>
        SecurityGroup = unchecked((int)0x80000000)
    }
}
