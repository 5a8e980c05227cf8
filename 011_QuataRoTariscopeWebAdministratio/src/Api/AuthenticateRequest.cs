using System.ComponentModel.DataAnnotations;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Запрос для аутентификации
    /// </summary>
    public class AuthenticateRequest
    {
        /// <summary>
        /// Имя пользователя
        /// </summary>
        [Required]
        public string username { get; set; }

        /// <summary>
        /// Пароль пользователя
        /// </summary>
        [Required]
        public string password { get; set; }
    }
}
