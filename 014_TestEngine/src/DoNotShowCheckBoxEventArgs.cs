/*
 * Event data holding a flag for whether a dialog should be shown and an error code, both passed in
 * as strings and parsed with the Visual Basic conversion helpers. Reason stores the code as a
 * GlobalsMod.ErrorMessage value but reads and writes it as the decimal text of its integer value.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace TestEngine
{
    #region "DoNotShowCheckBoxEventArgs"

    public class DoNotShowCheckBoxEventArgs : EventArgs
    {

        #region "Private members"

        private bool m_IsToShowDialog;
        private GlobalsMod.ErrorMessage m_Reason;

        #endregion

        #region "Public Properties"

        public bool IsToShowDialog
        {
            get
            {
                return m_IsToShowDialog;
            }
            set
            {
                m_IsToShowDialog = value;
            }
        }

        public string Reason
        {
            get
            {
                // The code round-trips through its integer value: setting Reason to "5" stores
                // enum value 5, and reading it gives "5" again.
                return Conversions.ToString((int)m_Reason);
            }
            set
            {
                m_Reason = (GlobalsMod.ErrorMessage)(Conversions.ToInteger(value));
            }
        }

        #endregion

        #region "Constructor"

        public DoNotShowCheckBoxEventArgs(string showDialog, string fileSkipReason)
        {
            // Conversions.ToBoolean accepts "True"/"False" text or a numeric string, where any
            // nonzero number means true; other text throws InvalidCastException.
            m_IsToShowDialog = Conversions.ToBoolean(showDialog);
            // Casting the parsed integer to the enum does not check that a member has that value,
            // so any integer is stored as given.
            m_Reason = (GlobalsMod.ErrorMessage)(Conversions.ToInteger(fileSkipReason));
        }

        #endregion

    }
    #endregion

}
