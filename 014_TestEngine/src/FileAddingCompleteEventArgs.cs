/*
 * Event data that reports the GlobalsMod.Result of adding files. The result is passed in through
 * the constructor and stays writable, so handlers can read or replace it.
 */
using System;
using System.Windows.Forms;

namespace TestEngine
{
    #region "FileAddingCompleteEventArgs"

    public class FileAddingCompleteEventArgs : EventArgs
    {

        private GlobalsMod.Result m_AddingResult;

        public GlobalsMod.Result AddingResult
        {
            get
            {
                return m_AddingResult;
            }
            set
            {
                m_AddingResult = value;
            }
        }

        public FileAddingCompleteEventArgs(GlobalsMod.Result fileAddingResult)
        {
            m_AddingResult = fileAddingResult;
        }
    }
    #endregion

}
