/*
 * Sends one HTML email per call using the SMTP profile supplied at construction. SendAsync builds
 * the message and client, sets credentials and SSL from the authentication type, and awaits the
 * send. A failed send is returned inside a SendEmailResult rather than thrown, and the message and
 * client are disposed after every send attempt.
 */
using QuataRo.Tariscope.WebAdministration.Mailer.Enums;
using QuataRo.Tariscope.WebAdministration.Mailer.Models;
using System;
using System.Net;
using System.Net.Mail;
using System.Text;
using System.Threading.Tasks;

namespace QuataRo.Tariscope.WebAdministration.Mailer
{
    public class Mailer
    {
        private readonly MailerConfiguration Profile;

        /// <summary>
        /// Kept private so a Mailer cannot be created without a profile.
        /// </summary>
        private Mailer()
        {

        }

        public Mailer(MailerConfiguration Profile)
        {
            this.Profile = Profile;
        }

        public async Task<SendEmailResult> SendAsync(string Destination, string Subject, string Body, params string[] Attachments)
        {
            var result = new SendEmailResult();

            var message = new MailMessage();
            var smtp = new SmtpClient(Profile.SmtpServer, Profile.SmtpPort);

            message.From = new MailAddress(Profile.SenderAddress, Profile.SenderName, Encoding.UTF8);
            message.IsBodyHtml = true;

            // MailAddressCollection.Add splits on commas, so "a@x;b@y" becomes two recipients.
            message.To.Add(Destination.Replace(";", ","));
            message.Subject = Subject;

            // The template must contain {0} for the body, and any other literal braces must be
            // doubled, or string.Format throws here, outside the try below.
            message.Body = string.Format(Profile.MessageTemplate, Body);

            foreach (var Attachment in Attachments)
            {
                message.Attachments.Add(new Attachment(Attachment));
            }

            if (Profile.SmtpAuthenticationType != SMTPAuthenticationType.None)
            {
                smtp.Credentials = new NetworkCredential(Profile.UserName, Profile.Password);
                // Basic sends credentials without encryption; only SSL turns encryption on.
                smtp.EnableSsl = (Profile.SmtpAuthenticationType == SMTPAuthenticationType.SSL);
            }
            else
            {
                smtp.EnableSsl = false;
            }

            var Task = smtp.SendMailAsync(message);

            try
            {
                await Task;

                result.IsSuccess = true;
            }
            catch (Exception)
            {
                // A cancelled send reaches this point without faulting, so IsSuccess stays false
                // and Exception stays null; a faulted send stores the AggregateException.
                if (Task.IsFaulted)
                {
                    result.IsSuccess = false;
                    result.Exception = Task.Exception;
                }
            }
            finally
            {
                message.Dispose();
                smtp.Dispose();
            }

            return result;
        }
    }
}
