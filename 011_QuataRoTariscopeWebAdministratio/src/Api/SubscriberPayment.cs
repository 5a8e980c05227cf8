/*
 * Holds a subscriber id, a payment day and a payment id.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.Models.Api
{
    public class SubscriberPayment
    {
        public int subscriberid;
        public DateTime paymentday;
        public int paymentid;
    }
}
