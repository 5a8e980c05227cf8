/*
 * Declares the callback signature that receives a MessageEventArgs notification.
 */
using System;

namespace QuataRo.Tariscope.WebAdministration.SureTax.EventArgs
{
    public delegate void MessageEventHandler(object sender, MessageEventArgs e);
}
