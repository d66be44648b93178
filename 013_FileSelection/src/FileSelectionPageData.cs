/*
 * Stores the file system items picked on the file selection page as wizard page data, in one list
 * that callers read and replace.
 */
#region Using Directives
using System.Collections.Generic;

using ObraNor.IO.FileSystemUtilities;
using ObraNor.Templates.Wizard;

#endregion

namespace FileSelection
{
    /// <summary>
    /// Page data of the file selection page
    /// </summary>
    internal class FileSelectionPageData : IPageData
    {
        #region Variables

        /// <summary>
        /// List of selected items
        /// </summary>
        private List<IFileSystemItem> m_SelectedItems;

        #endregion

        #region Properties

        /// <summary>
        /// List of selected items
        /// </summary>
        public List<IFileSystemItem> SelectedItems
        {
            // Returns the stored list itself, or null until the setter runs.
            get { return m_SelectedItems; }
            // Replaces the whole list, and null is stored as is.
            set { m_SelectedItems = value; }
        }

        #endregion
    }
}
