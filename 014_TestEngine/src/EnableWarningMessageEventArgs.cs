/*
 * Event data carrying one flag, set by the constructor and writable afterward, that tells handlers
 * whether a warning message should be enabled.
 */
using System;

namespace TestEngine
{
    public class EnableWarningMessageEventArgs : EventArgs
    {

        #region "Private members"

        private bool m_IsToEnable;


        public bool IsToEnable
        {
            get
            {
                return m_IsToEnable;
            }
            set
            {
                m_IsToEnable = value;
            }
        }

        #endregion

        public EnableWarningMessageEventArgs(bool isToEnable)
        {
            m_IsToEnable = isToEnable;
        }
    }

}
