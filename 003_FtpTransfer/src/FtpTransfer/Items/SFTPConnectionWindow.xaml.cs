/*
 * Holds five parts of a notice (title, subtitle, details, footer and icon) in a value type reached
 * only through getter and setter method pairs.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using FtpTransferCore;

namespace FtpTransfer.Items
{
    /// <summary>
    /// As a struct it is copied on assignment, so a setter called on a copy leaves the original
    /// unchanged, and a default instance returns null from every getter.
    /// </summary>
    struct NoticeInfo
    {
        string title;
        internal string Title() { return title; }
        internal void SetTitle(string value) { title = value; }
        string subtitle;
        internal string Subtitle() { return subtitle; }
        internal void SetSubtitle(string value) { subtitle = value; }
        string details;
        internal string Details() { return details; }
        internal void SetDetails(string value) { details = value; }
        string footer;
        internal string Footer() { return footer; }
        internal void SetFooter(string value) { footer = value; }
        System.Windows.Media.ImageSource icon;
        internal System.Windows.Media.ImageSource Icon() { return icon; }
        internal void SetIcon(System.Windows.Media.ImageSource value) { icon = value; }
    }
}
