/*
 * Checks the prompt text box on a real form: the prompt shows in its own colour and an italic form
 * of the value font while the box is empty and unfocused, focus swaps it for the value, and the
 * value font and colour follow the parent until they are set on the box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class TextBoxTests
{
    [Fact]
    public void ShowsThePromptUntilFocusedAndKeepsTheValue()
    {
        using (Form form = new Form { Font = new Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold) })
        {
            RichControlLibrary.TextBox box = new RichControlLibrary.TextBox { PromptText = "Name" };
            System.Windows.Forms.TextBox other = new System.Windows.Forms.TextBox();
            form.Controls.Add(box);
            form.Controls.Add(other);
            // ValueFont comes from the form while the box has no font of its own.
            Assert.Equal(form.Font, box.ValueFont);
            form.Show();
            other.Focus();
            // The form must be shown and its messages pumped before focus changes reach the box.
            Application.DoEvents();

            Assert.True(box.IsPromptDisplaying);
            Assert.Equal("Name", box.Text);
            Assert.Equal(SystemColors.GrayText, box.ForeColor);
            Assert.Equal(FontStyle.Bold | FontStyle.Italic, box.Font.Style);
            box.PromptTextColor = Color.Red;
            // Changing the prompt colour while the prompt shows recolours the box at once.
            Assert.Equal(Color.Red, box.ForeColor);

            int valueChanges = 0;
            box.ValueTextChanged += (s, e) => valueChanges++;
            box.Focus();
            Application.DoEvents();
            Assert.False(box.IsPromptDisplaying);
            // Removing the prompt on focus is not a value change, and only the Text assignment
            // below raises ValueTextChanged.
            Assert.Equal("", box.Text);
            Assert.Equal(FontStyle.Bold, box.Font.Style);
            box.Text = "Ana";
            Assert.Equal("Ana", box.ValueText);
            Assert.Equal(1, valueChanges);

            other.Focus();
            Application.DoEvents();
            Assert.False(box.IsPromptDisplaying);
            Assert.Equal("Ana", box.Text);
            // With a value shown, ForeColor takes the form's colour until ValueForeColor is set.
            Assert.Equal(form.ForeColor, box.ForeColor);
            box.ValueForeColor = Color.Blue;
            Assert.Equal(Color.Blue, box.ForeColor);

            // Clearing the value while unfocused brings the prompt back and counts as a second
            // value change.
            box.ValueText = "";
            Assert.True(box.IsPromptDisplaying);
            Assert.Equal(2, valueChanges);
        }
    }

    [Fact]
    public void PromptTextAndItalicSettingsApply()
    {
        using (Form form = new Form())
        {
            RichControlLibrary.TextBox box = new RichControlLibrary.TextBox();
            form.Controls.Add(box);
            int promptChanges = 0;
            box.PromptTextChanged += (s, e) => promptChanges++;
            box.PromptText = "Search";
            // Only the PromptText assignment raises PromptTextChanged, and the prompt appears even
            // though the form is never shown.
            box.ShowPromptInItalic = false;
            Assert.Equal(1, promptChanges);
            Assert.Equal("Search", box.Text);
            Assert.False(box.Font.Italic);
            Assert.Equal("", box.ValueText);
        }
    }

    [Fact]
    public void ValueFontAndColorFollowTheParentUntilSet()
    {
        using (Form form = new Form())
        {
            RichControlLibrary.TextBox box = new RichControlLibrary.TextBox { ValueText = "x" };
            form.Controls.Add(box);
            form.Font = new Font(FontFamily.GenericSerif, 12);
            form.ForeColor = Color.Green;
            Assert.Equal(form.Font, box.ValueFont);
            Assert.Equal(form.Font, box.Font);
            Assert.Equal(Color.Green, box.ForeColor);

            Font own = new Font(FontFamily.GenericMonospace, 9);
            // Setting Font and ForeColor on the box makes them the value settings, which then stop
            // following the form.
            box.Font = own;
            box.ForeColor = Color.Red;
            form.Font = new Font(FontFamily.GenericSansSerif, 14);
            form.ForeColor = Color.Blue;
            Assert.Equal(own, box.ValueFont);
            Assert.Equal(Color.Red, box.ValueForeColor);
            Assert.Equal(Color.Red, box.ForeColor);
        }
    }
}
