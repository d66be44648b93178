/*
 * Event data describing one skipped file: its name and the reason it was skipped, both kept as
 * plain strings with no parsing or checks.
 */
using System;

namespace TestEngine
{
    #region "FileSkipEventArgs"

    public class FileSkipEventArgs : EventArgs
    {

        #region "Private members"

        private string m_SkipReason;
        private string m_SkippedFileName;

        #endregion

        #region "Public Properties"

        public string SkipReason
        {
            get
            {
                return m_SkipReason;
            }
            set
            {
                m_SkipReason = value;
            }
        }

        public string FileName
        {
            get
            {
                return m_SkippedFileName;
            }
            set
            {
                m_SkippedFileName = value;
            }
        }

        #endregion

        #region "Constructor"

        /// <summary>
        /// The parameters come file name first, then reason, the reverse of the field order. Both
        /// are stored as given, null included.
        /// </summary>
        public FileSkipEventArgs(string skippedFileName, string fileSkipReason)
        {
            m_SkipReason = fileSkipReason;
            m_SkippedFileName = skippedFileName;
        }

        #endregion

    }

    #endregion

}
