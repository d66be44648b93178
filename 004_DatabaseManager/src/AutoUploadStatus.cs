/*
 * Auto-upload states, numbered upward from Pending at zero.
 */
namespace DatabaseManager
{
    public enum AutoUploadStatus
    {
        Pending = 0,
        Uploading,
        Converting,
        Skipped,
        Failed,
        Completed,
        Cancelled,
        Error,
        RetryPending,
        FileNotFound,
        ProfileNotFound,
        /// <summary>
        /// None holds 11, so a default-initialised status reads as Pending, not None.
        /// </summary>
        None
    }
}
