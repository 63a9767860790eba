/*
 * Contract for controls that show placeholder prompt text, with its color, italic style and
 * display state.
 */
using System;
using System.Drawing;

namespace RichControlLibrary
{
	public interface IPromptText
	{
		event EventHandler PromptTextChanged;
		
		string PromptText { get; set; }
		
		Color PromptTextColor { get; set; }
		
		bool ShowPromptInItalic { get; set; }
		
		bool IsPromptDisplaying { get; }
	}
}
