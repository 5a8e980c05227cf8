using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    /// <summary>
    /// Ответ успешной аутентификации
    /// </summary>
    public class AuthenticateResponse
    {
        /// <summary>
        /// ID пользователя
        /// </summary>
        public int user_id { get; set; }

        /// <summary>
        /// Токен пользователя
        /// </summary>
        public string token { get; set; }

        /// <summary>
        /// Временной отрезок использования токена
        /// </summary>
        public TimeSpan valid_time { get; set; }
    }
}
