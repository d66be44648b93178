/*
 * What every notice shows: its text and the text of its link.
 */
namespace SettingsContract
{
    class NoticeBase
    {
        public string Text { get; set; }
        public string LinkText { get; set; }
    }
}
