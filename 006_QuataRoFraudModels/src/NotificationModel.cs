using QuataRo.Fraud.Models.Enums;

namespace QuataRo.Fraud.Models
{
    /// <summary>
    /// Модел для отправки события через TCP на сторону UI
    /// </summary>
    public class NotificationModel
    {
        /// <summary>
        /// Тип оповещения
        /// </summary>
        public NotificationType Type { get; set; }

        /// <summary>
        /// Идентификатор, связанный с ошибочно пропущенным вызовом. Это может
        /// произойти только при использовании второго алгоритма
        /// </summary>
        public long CallID { get; set; }

        /// <summary>
        /// Идентификатор УАТС с ошибочно пропущенным вызовом. Это может
        /// произойти только при использовании второго алгоритма
        /// </summary>
        public int PBXID { get; set; }

        /// <summary>
        /// Идентитификатор направления, куда был совершен ошибочно пропущенный 
        /// вызов. Это может произойти только при использовании второго алгоритма
        /// </summary>
        public int DID { get; set; }

        /// <summary>
        /// Идентификатор абонента, для которого был ошибочно пропущен вызов. Это
        /// может произойти только при использовании второго алгоритма
        /// </summary>
        public int AbonentID { get; set; }
    }
}
