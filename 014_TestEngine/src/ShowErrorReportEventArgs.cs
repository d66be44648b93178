/*
 * Event data that pairs a form name string with an Exception for handlers that present an error
 * report. Neither value is checked, so null is kept as given.
 */
using System;

namespace TestEngine
{
    #region "ShowErrorReportEventArgs"

    public class ShowErrorReportEventArgs : EventArgs
    {

        #region "Private members"

        private string m_ErrorForm;
        private Exception m_ErrorException;

        #endregion

        #region "Public Properties"

        public string ErrorForm
        {
            get
            {
                return m_ErrorForm;
            }
            set
            {
                m_ErrorForm = value;
            }
        }

        public Exception ErrorException
        {
            get
            {
                return m_ErrorException;
            }
            set
            {
                m_ErrorException = value;
            }
        }

        #endregion

        #region "Constructor"

        public ShowErrorReportEventArgs(string errorFormName, Exception failedException)
        {
            // Assigning through the public setters has the same effect as writing the fields
            // directly, since the setters only store the value.
            ErrorForm = errorFormName;
            ErrorException = failedException;
        }

        #endregion

    }

    #endregion

}
