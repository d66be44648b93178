/*
 * A notice whose constructor sets the inherited Text and LinkText from string resources.
 */
using System;
using SettingsContract;
using FtpTransferCore.StringResources;

namespace FtpTransfer.WarningViews
{
    class PasswordNotSupportedNotice : NoticeBase
    {
        internal PasswordNotSupportedNotice()
        {
            this.Text = Strings.UnableToConnectToFTPAccount;
            // string.Format puts Environment.NewLine into any {0} placeholder of the resource, so
            // the platform's line break appears inside the link text.
            this.LinkText = string.Format(Strings.PasswordAuthenticationMethodNotSupportedByServer, Environment.NewLine);
        }
    }
}
