/*
 * Records whether the edit type page has been completed.
 */
namespace EditTypePages
{
    internal class EditTypePageData : ObraNor.Templates.Wizard.IPageData
    {
        public bool IsComplete { get; set; }
    }
}
