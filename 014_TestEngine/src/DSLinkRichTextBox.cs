using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DSLinkRichTextbox
{
	/// <summary>
	/// A rich text box whose inserted links raise LinkClicked with "text#link" when clicked.
	/// </summary>
	public class DSLinkRichTextBox : RichTextBox
	{
		private readonly List<KeyValuePair<CharacterRange, string>> links = new List<KeyValuePair<CharacterRange, string>>();

		/// <summary>
		/// Makes text at position a link to link: the same text found there (as by Find) becomes
		/// the link, else text is inserted there.
		/// </summary>
		public void InsertLink(string text, string link, int position)
		{
			if (position < 0 || position > TextLength)
			{
				throw new ArgumentOutOfRangeException("position");
			}
			Select(position, string.CompareOrdinal(Text, position, text, 0, text.Length) == 0 ? text.Length : 0);
			SelectedText = text;
			Select(position, text.Length);
			SelectionColor = Color.Blue;
			SelectionFont = new Font(Font, FontStyle.Underline);
			links.Add(new KeyValuePair<CharacterRange, string>(new CharacterRange(position, text.Length), text + "#" + link));
			Select(position + text.Length, 0);
		}

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			int index = GetCharIndexFromPosition(e.Location);
			foreach (KeyValuePair<CharacterRange, string> link in links)
			{
				if (index >= link.Key.First && index < link.Key.First + link.Key.Length)
				{
					OnLinkClicked(new LinkClickedEventArgs(link.Value));
					return;
				}
			}
		}
	}
}
