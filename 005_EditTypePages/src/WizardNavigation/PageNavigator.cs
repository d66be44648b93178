/*
 * Moves the wizard forward and back between its pages. MoveNext opens the format settings page, or
 * the progress page once IsProgressStep is true, while MoveBack always returns to the edit type
 * page. Each move first sets the wizard's main instruction and its Back and Next or Finish
 * buttons, then returns the page the wizard holds for that type. Nothing here changes
 * IsProgressStep, so the caller must set it before calling MoveNext.
 */
namespace WizardNavigation
{
    using ObraNor.Templates.Wizard;
    using EditorWizard;
    using FormatSettingsPages;
    using RyuotSOMQAy10fXdM7;
    using YFoX6dhRSMa1NFPFuh;

    internal class PageNavigator : IPageNavigator
    {
        private readonly EditorWizard m_EditorWizard;
        public bool IsProgressStep { get; set; }

        public PageNavigator(EditorWizard editorWizard)
        {
            m_EditorWizard = editorWizard;
        }

        public IPage MoveNext()
        {
            return IsProgressStep ? ShowProgressPage() : ShowFormatSettingsPage();
        }

        private IPage ShowFormatSettingsPage()
        {
            m_EditorWizard.MainInstruction = GetActionString();

            m_EditorWizard.IsToShowBackButton = true;
            m_EditorWizard.ShowNextButton();

            return m_EditorWizard.GetPage(typeof(FormatSettingsPage));
        }

        private string GetActionString()
        {
            // Convert gets its own caption, while overlap and cut share the output properties
            // caption.
            return m_EditorWizard.SelectedEditActionType == EditActionType.Convert ?
                        WizardTexts.ConvertFilesToTheFollowingFormat : WizardTexts.PlanOutputPropertiesOfSaveOperation;
        }

        private IPage ShowProgressPage()
        {
            m_EditorWizard.MainInstruction = GetFinalString();

            m_EditorWizard.ShowFinishButton();
            m_EditorWizard.IsToShowBackButton = true;

            return m_EditorWizard.GetPage(typeof(ProgressPage));
        }

        private string GetFinalString()
        {
            var selectedEditActionType = m_EditorWizard.SelectedEditActionType;

            if (selectedEditActionType == EditActionType.Overlap)
                return WizardTexts.EditingOverlapCompleted_Click_Finish_To_Apply_Changes_And_Exit;

            else if (selectedEditActionType == EditActionType.Cut)
                return WizardTexts.OptionFinishToApply;

            // Any edit type other than overlap and cut, Convert among them, gets a caption that
            // names the chosen format.
            return string.Format(WizardTexts.YourFilesWasConvertedTo, GetFormatString());
        }

        private string GetFormatString()
        {
            // Reads the settings stored with the format settings page, so they must be set before
            // the final page is shown; formats other than MOV, MP4 and WMV share the default text.
            var formatSettingsData = (FormatSettingsPageData)m_EditorWizard.GetPageData(typeof(FormatSettingsPage));
            var formatSettings = formatSettingsData.Settings;

            switch (formatSettings.Format)
            {
                case FFMPEGWrapper.Format.MOV: return StringResources.C6dW5FPjYf(548);
                case FFMPEGWrapper.Format.MP4: return StringResources.C6dW5FPjYf(600);
                case FFMPEGWrapper.Format.WMV: return StringResources.C6dW5FPjYf(660);
                default: return StringResources.C6dW5FPjYf(684);
            }
        }

        public IPage MoveBack()
        {
            // Restores the opening captions and hides Back, since the edit type page is the first
            // step.
            m_EditorWizard.MainInstruction = WizardTexts.EditMediaFiles;
            m_EditorWizard.WizardTitle = WizardTexts.EditMediaFilesLong;

            m_EditorWizard.IsToShowBackButton = false;
            m_EditorWizard.ShowNextButton();

            return m_EditorWizard.GetPage(typeof(EditTypePage));
        }
    }
}
