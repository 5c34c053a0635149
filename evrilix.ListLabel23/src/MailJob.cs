/*
 * Wraps a native mail job handle opened in the constructor and closed on disposal. Each property
 * setter caches its value and immediately writes the matching "Export.Mail.*" option string to the
 * handle. Attachments and additional options are only collected in memory and are written to the
 * handle when Send runs, just before the send call. Property getters return the cached field and
 * do not read anything back from the handle.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Collections.Generic;

namespace evrilix.ListLabel23
{
    public class MailJob : IDisposable
    {
        #region variables

        /// <summary>
        /// Handle returned by LsMailJobOpen(-1); every option call and the final close use it.
        /// </summary>
        private IntPtr hMailJob;

        private Collection<string> _attachmentList = new Collection<string>();
        private Dictionary<string, string> _additionalOptions = new Dictionary<string, string>();
        /// <summary>
        /// Created with the job; it is disposed only on an explicit Dispose, not from the
        /// finalizer.
        /// </summary>
        private LlCore m_Core;
        private string sTo;
        private string sCC;
        private string _from;
        private string sBCC;
        private string sSubject;
        private string sBody;
        private string sBodyHtml;
        private string sBodyRtf;
        private string sProvider;
        private bool bShowDialog;
        private bool _useMapiNameResolving;//NET-772

        private bool disposed;


        #endregion

        #region public properties

        public Collection<string> AttachmentList
        {
            get { return _attachmentList; }
        }

        public Dictionary<string, string> AdditionalOptions
        {
            get { return _additionalOptions; }
        }

        #endregion
        #region construct/destruct

        public MailJob()
        {
            m_Core = new LlCore();

            hMailJob = LlCore.LsMailJobOpen(-1);
            // Goes through the setter, so the dialog option is sent to the handle as "1" from the
            // start.
            ShowDialog = true;
            // Set on the field only, so no option for name resolving is written until the property
            // is assigned.
            _useMapiNameResolving = false; //NET-772
        }

        #endregion

        #region properties
        public string To { get { return sTo; } set { sTo = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.TO", sTo); } }
        public string From { get { return _from; } set { _from = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.From", _from); } }
        public string CC { get { return sCC; } set { sCC = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.CC", sCC); } }
        public string BCC { get { return sBCC; } set { sBCC = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.BCC", sBCC); } }
        public string Subject { get { return sSubject; } set { sSubject = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.Subject", sSubject); } }
        public string Body { get { return sBody; } set { sBody = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.Body", sBody); } }
        public string BodyHtml { get { return sBodyHtml; } set { sBodyHtml = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.Body:text/html", sBodyHtml); } }
        [Description("Set body text as richt text format. But works only with XMAPI provider.")]
        public string BodyRtf { get { return sBodyRtf; } set { sBodyRtf = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.Body:application/RTF", sBodyRtf); } }
        public string Provider { get { return sProvider; } set { sProvider = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.Provider", sProvider); } }
        /// <summary>
        /// Boolean options are sent as the strings "1" and "0".
        /// </summary>
        public bool ShowDialog { get { return bShowDialog; } set { bShowDialog = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.ShowDialog", (bShowDialog ? "1" : "0")); } }
        public bool UseMapiNameResolving { get { return _useMapiNameResolving; } set { _useMapiNameResolving = value; LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.UseMAPINameResolving", (_useMapiNameResolving ? "1" : "0")); } }
        #endregion

        #region public methods

        public void Send()
        {
            string[] attachmentListArray = new string[AttachmentList.Count];
            AttachmentList.CopyTo(attachmentListArray, 0);
            // Attachments are joined with tabs, e.g. "a.pdf" and "b.pdf" become "a.pdf\tb.pdf"; an
            // empty list sends an empty string.
            string joinedAttachmentList = string.Join("\t", attachmentListArray);

            LlCore.LsMailSetOptionString(hMailJob, "Export.Mail.AttachmentList", joinedAttachmentList);
            foreach (var additionalOption in AdditionalOptions.Keys)
            {
                string optionName;
                // Keys may omit the prefix: "Foo" is sent as "Export.Mail.Foo", while
                // "Export.Mail.Foo" is sent unchanged.
                if (!additionalOption.StartsWith("Export.Mail."))
                    optionName = "Export.Mail." + additionalOption;
                else
                    optionName = additionalOption;

                LlCore.LsMailSetOptionString(hMailJob, optionName, AdditionalOptions[additionalOption]);
            }

            // The overload depends on ShowDialog; without the dialog, IntPtr.Zero is passed as the
            // second argument.
            if (ShowDialog)
                LlCore.LsMailSendFile(hMailJob);
            else
                LlCore.LsMailSendFile(hMailJob, IntPtr.Zero);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~MailJob()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls, or a finalizer run after Dispose, close the
            // handle only once.
            if (!disposed)
            {
                if (disposing)
                {
                    m_Core.Dispose();
                }
                // The native handle is closed on both the Dispose and the finalizer paths.
                LlCore.LsMailJobClose(hMailJob);
                disposed = true;
            }
        }

        #endregion
    }
}
