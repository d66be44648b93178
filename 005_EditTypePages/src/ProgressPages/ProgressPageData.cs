/*
 * Carries what the progress page needs: input path, output file, format settings, the input file
 * list and the editing requests to run.
 */
namespace ProgressPages
{
    using System.Collections.Generic;
    using FFMPEGWrapper;

    internal class ProgressPageData : ObraNor.Templates.Wizard.IPageData
    {
        public string InputPath { get; set; }
        public string OutputFile { get; set; }
        public FormatSettings Settings { get; set; }
        public List<string> InputFiles { get; set; }
        public List<IEditingRequest> Requests { get; set; }
    }
}
