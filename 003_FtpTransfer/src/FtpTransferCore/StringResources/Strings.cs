/*
 * The texts of the FTP transfer notices.
 */
namespace FtpTransferCore.StringResources
{
    /// <summary>
    /// Each property returns the same fixed English text on every read and keeps no state.
    /// </summary>
    internal static class Strings
    {
        internal static string UnableToConnectToFTPAccount => "Unable to connect to the FTP account.";
        internal static string PleaseSelectBothAuthenticationMethods => "Please allow both authentication methods, password and key, for this account.";
        /// <summary>
        /// The {0} placeholder has to be filled by a formatting call; shown as is, the braces
        /// appear literally.
        /// </summary>
        internal static string PasswordAuthenticationMethodNotSupportedByServer => "The server does not support password authentication.{0}Please choose another authentication method.";
    }
}
