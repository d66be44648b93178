/*
 * A notice whose constructor fills the inherited Text and LinkText from shared string resources,
 * so it needs no further setup.
 */
using SettingsContract;
using FtpTransferCore.StringResources;

namespace FtpTransfer.ErrorViews
{
    class UnableToConnectNotice : NoticeBase
    {
        /// <summary>
        /// Internal, so only this assembly can create the notice.
        /// </summary>
        internal UnableToConnectNotice()
        {
            this.Text = Strings.UnableToConnectToFTPAccount;
            this.LinkText = Strings.PleaseSelectBothAuthenticationMethods;
        }
    }
}
