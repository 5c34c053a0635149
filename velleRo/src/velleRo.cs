/*
 * Collects mail settings through validated properties, then builds a MailMessage with optional
 * file attachments and sends it through one SmtpClient kept for the instance's lifetime. Sender,
 * recipient and SMTP server must be set before sending, or the send methods throw
 * ArgumentException. InitSMTP copies the server, SSL and credential settings onto the client, and
 * CreateMailMessage stores the new message in mm. In the asynchronous path, EmailSendProxy
 * disposes that stored message when the send completes and then calls the callback saved in
 * asyncDelegate.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Net;
using System.Net.Mail;
using System.Text.RegularExpressions;

namespace velleRo
{
    public class velleRo
    {
        /// <summary>
        /// Comma-separated directory prefixes, paired by position with the comma-separated names in
        /// sDateiname. Attachments are added only when both fields are non-null.
        /// </summary>
        private string sPfad;
        private string sDateiname;          // the Filename Path
        private string sMailBetreff;        // subject
        private string sMailText;           // Mail body
        private MailAddress sEmpfaenger;    // Recipient
        private MailAddress sAbsender;      // Sender
        private string sSmtp;               // SMTP address of sender
        private string sBenutzername;       // User name of sender
        private string sPasswort;           // Password of user
        private bool blnSSL;                // use SSL
        private SmtpClient smtpC;           // the SMTP-Server/Client
        /// <summary>
        /// Callback saved by sendEmailAsync and called from EmailSendProxy after the message has
        /// been disposed.
        /// </summary>
        private EmailSend asyncDelegate;
        /// <summary>
        /// Holds the message being sent so that the completion handler can dispose it after an
        /// asynchronous send.
        /// </summary>
        private MailMessage mm;

        public string pPfad
        {
            get
            {
                return sPfad;
            }
            set
            {
                sPfad = value;
            }
        }

        public string pDateiname
        {
            get
            {
                return sDateiname;
            }
            set
            {
                // Since null and empty values are rejected here, a name list cannot be cleared
                // through this property once set. Attachments can still be left out by setting
                // pPfad to null.
                if (string.IsNullOrEmpty(value))
                    throw new ArgumentException("Es wurde keine Datei angegeben.");
                sDateiname = value;
            }
        }

        public string pMailBetreff
        {
            get
            {
                return sMailBetreff;
            }
            set
            {
                sMailBetreff = value;
            }
        }

        public string pMailText
        {
            get
            {
                return sMailText;
            }
            set
            {
                sMailText = value;
            }
        }

        public string pEmpfaenger
        {
            get
            {
                if (sEmpfaenger == null)
                    return "";
                return sEmpfaenger.Address;
            }
            set
            {
                // A malformed address raises FormatException, and any other failure (such as null
                // or empty input) gets the "no address given" message. ProjectData.SetProjectError
                // records the exception in the Visual Basic error state before it is wrapped and
                // rethrown. pAbsender follows the same pattern.
                try
                {
                    sEmpfaenger = new MailAddress(value);
                }
                catch (FormatException ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new ArgumentException("Die Adresse hat das falsche Format", ex);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new ArgumentException("Es wurde keine Adresse angegeben", ex);
                }
            }
        }

        public string pAbsender
        {
            get
            {
                if (sAbsender == null)
                    return "";
                return sAbsender.Address;
            }
            set
            {
                try
                {
                    sAbsender = new MailAddress(value);
                }
                catch (FormatException ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new ArgumentException("Die Adresse hat das falsche Format", ex);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new ArgumentException("Es wurde keine Adresse angegeben", ex);
                }
            }
        }

        public string pSmtp
        {
            get
            {
                return sSmtp;
            }
            set
            {
                // The pattern is anchored, so the whole value must be a dotted quad or a host name
                // of one or more dot-separated labels of word characters with inner hyphens. For
                // example "mail.example.com", "mail-1.example" and "localhost" match. A null value
                // throws from Regex.IsMatch rather than with the German message.
                if (Regex.IsMatch(value, "^(?:(?<First>2[0-4]\\d|25[0-5]|[01]?\\d\\d?)\\.(?<Second>2[0-4]\\d|25[0-5]|[01]?\\d\\d?)\\.(?<Third>2[0-4]\\d|25[0-5]|[01]?\\d\\d?)\\.(?<Fourth>2[0-4]\\d|25[0-5]|[01]?\\d\\d?)|(?<Host>\\w(?:[\\w-]*\\w)?(?:\\.\\w(?:[\\w-]*\\w)?)*))\\z"))
                {
                    sSmtp = value;
                }
                else
                {
                    throw new ArgumentException("Der SMTP-Server hat das falsche Format");
                }
            }
        }

        public string pBenutzername
        {
            get
            {
                return sBenutzername;
            }
            set
            {
                sBenutzername = value;
            }
        }

        public string pPasswort
        {
            get
            {
                return sPasswort;
            }
            set
            {
                sPasswort = value;
            }
        }

        public bool pSSL
        {
            get
            {
                return blnSSL;
            }
            set
            {
                blnSSL = value;
            }
        }

        /// <summary>
        /// The client is created once here, while InitSMTP reapplies host, SSL and credentials on
        /// each send, so property changes made between sends take effect.
        /// </summary>
        public velleRo()
        {
            blnSSL = false;
            smtpC = new SmtpClient();
        }

        public void sendEmailSync()
        {
            // The server check runs first, so a missing server throws before any attachment files
            // are opened.
            InitSMTP();
            mm = CreateMailMessage();
            smtpC.Send(mm);
            // If Send throws, these lines are skipped and the message and its files stay open.
            // Mono's MailMessage.Dispose leaves the attachments' files open, so they are closed first.
            mm.Attachments.Dispose();
            mm.Dispose();
        }

        public void sendEmailAsync(ref EmailSend callback)
        {
            asyncDelegate = callback;
            // Removing the handler before adding it keeps exactly one subscription on repeated
            // calls, so each completion calls the callback once.
            smtpC.SendCompleted -= new SendCompletedEventHandler(EmailSendProxy);
            smtpC.SendCompleted += new SendCompletedEventHandler(EmailSendProxy);
            InitSMTP();
            mm = CreateMailMessage();
            // Returns at once, and completion is reported through SendCompleted to EmailSendProxy.
            smtpC.SendAsync(mm, null);
        }

        private void EmailSendProxy(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            mm.Attachments.Dispose();
            mm.Dispose();
            // The callback runs for success, failure and cancellation alike; the event arguments
            // it gets carry any error and the cancellation.
            asyncDelegate(e);
        }

        public delegate void EmailSend(System.ComponentModel.AsyncCompletedEventArgs e);

        private MailMessage CreateMailMessage()
        {
            // Only sender and recipient are checked here, because InitSMTP has already checked the
            // server.
            if (sAbsender == null | sEmpfaenger == null)
                throw new ArgumentException("Absender oder Empfänger wurden nicht gesetzt.");
            MailMessage mailMessage = new MailMessage();
            if (sPfad != null & sDateiname != null)
            {
                string[] pfade = sPfad.Split(',');
                string[] dateinamen = sDateiname.Split(',');
                // The loop runs over the names and uses the path with the same index. With pPfad
                // "C:\a\,C:\b\" and pDateiname "x.txt,y.txt", it attaches "C:\a\x.txt" and
                // "C:\b\y.txt". The strings are joined without a separator, so each path needs its
                // own trailing backslash. There must be at least as many paths as names.
                int num = dateinamen.Length - 1;
                for (int i = 0; i <= num; i = checked(i + 1))
                    mailMessage.Attachments.Add(new Attachment(pfade[i] + dateinamen[i]));
            }
            mailMessage.Subject = sMailBetreff;
            mailMessage.Body = sMailText;
            mailMessage.To.Add(sEmpfaenger);
            mailMessage.From = sAbsender;
            return mailMessage;
        }

        private void InitSMTP()
        {
            if (sSmtp == null)
                throw new ArgumentException("Der SMTP-Server wurde nicht festgelegt");
            smtpC.Host = sSmtp;
            smtpC.EnableSsl = blnSSL;
            // Explicit credentials are used only when both the user name and the password are
            // non-null; empty strings count as set. Otherwise the client falls back to default
            // credentials.
            if (sBenutzername == null | sPasswort == null)
            {
                smtpC.UseDefaultCredentials = true;
                return;
            }
            smtpC.UseDefaultCredentials = false;
            smtpC.Credentials = new NetworkCredential(sBenutzername, sPasswort);
        }
    }
}
