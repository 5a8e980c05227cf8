/*
 * Declares adding a notification and checking for one by abonent and DID.
 */
using QuataRo.Fraud.Models;

namespace QuataRo.Fraud.Connector.Interfaces
{
    public interface INotificator
    {
        void CreateNotification(NotificationModel model);
        bool IsExist(int AbonentID, int DID);
    }
}
