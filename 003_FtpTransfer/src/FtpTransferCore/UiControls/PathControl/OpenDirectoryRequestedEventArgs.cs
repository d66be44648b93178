/*
 * Event data that carries one chosen folder path, set only in the constructor, to open-directory
 * handlers.
 */
using System;

namespace FtpTransferCore.UiControls.PathControl {
    public class OpenDirectoryRequestedEventArgs: EventArgs {
        public string SelectedPath { get; private set; }

        /// <summary>
        /// Stores the path exactly as given, with no check for null or empty values.
        /// </summary>
        public OpenDirectoryRequestedEventArgs(string selectedPath) {
            SelectedPath = selectedPath;
        }
    }
}
