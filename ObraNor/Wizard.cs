/*
 * What the wizard pages of the program share.
 */
namespace ObraNor.Templates.Wizard
{
    /// <summary>
    /// The data a wizard page collects.
    /// </summary>
    public interface IPageData
    {
    }
}
