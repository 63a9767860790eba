/*
 * Shows a prompt string in its own color and, optionally, in italic while the box is empty and
 * unfocused, and the user's value otherwise. The value lives in ValueText, apart from the base
 * Text. UpdatePrompt rewrites the base Text, ForeColor and Font to either the value or the prompt
 * settings. While it does so, _internalChange is set, so that OnTextChanged, OnFontChanged and
 * OnForeColorChanged take only changes from outside as new value settings. Focus changes, parent
 * changes and changes to the parent's font or color all run UpdatePrompt again.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

namespace RichControlLibrary
{
    [DefaultProperty("ValueText")]
    [DefaultEvent("ValueTextChanged")]
    public class TextBox : System.Windows.Forms.TextBox, IPromptText
    {
        public event EventHandler ValueTextChanged;
        public event EventHandler PromptTextChanged;

        public TextBox()
            : base()
        {
            _promptTextColor = SystemColors.GrayText;
            // Mono's base constructor sets ForeColor, which OnForeColorChanged took as a value
            // color; the value color stays unset so that it follows the parent.
            _valueForeColor = Color.Empty;

            // ValueText starts empty and a new control has no focus, so the box starts out showing
            // the prompt.
            this.UpdatePrompt();
        }

        private string _promptText = "Enter text here";
        [DefaultValue("Enter text here")]
        [Localizable(true)]
        public string PromptText
        {
            get
            {
                return _promptText;
            }
            set
            {
                _promptText = value;
                this.UpdatePrompt();
                this.OnPromptTextChanged(EventArgs.Empty);
            }
        }

        private string _valueText = string.Empty;
        [Localizable(true)]
        [DefaultValue("")]
        public string ValueText
        {
            get
            {
                return _valueText;
            }
            set
            {
                _valueText = value;

                // While focused, the box already shows the value as typed, so base.Text is not
                // rewritten. During typing, this setter runs from OnTextChanged with base.Text
                // already equal to the value.
                if (!this.Focused)
                    this.UpdatePrompt();

                this.OnValueTextChanged(EventArgs.Empty);
            }
        }

        private Color _valueForeColor = Color.Empty;
        [DefaultValue(typeof(Color), "WindowText")]
        [AmbientValue(typeof(Color), "Empty")]
        public Color ValueForeColor
        {
            get
            {
                if (_valueForeColor == Color.Empty)
                {
                    // Enables the default value behavior when the fore color is not set. In that
                    // case, the fore color is always the same as the parent's.

                    if (this.Parent != null)
                        return this.Parent.ForeColor;

                    return SystemColors.WindowText;
                }

                return _valueForeColor;
            }
            set
            {
                _valueForeColor = value;
                this.UpdatePrompt();
            }
        }

        private Color _promptTextColor;
        [DefaultValue(typeof(Color), "GrayText")]
        public Color PromptTextColor
        {
            get
            {
                return _promptTextColor;
            }
            set
            {
                _promptTextColor = value;
                this.UpdatePrompt();
            }
        }

        private Font _valueFont;
        [DefaultValue(typeof(Font), "DefaultFont")]
        [Localizable(true)]
        [AmbientValue("")]
        public Font ValueFont
        {
            get
            {
                if (_valueFont == null || _valueFont == SystemFonts.DefaultFont)
                {
                    // Enables the default value behavior when the font is not set. In that
                    // case, the font is always the same as the parent's.

                    if (this.Parent != null)
                        return this.Parent.Font;

                    return SystemFonts.DefaultFont;
                }

                return _valueFont;
            }

            set
            {
                _valueFont = value;
                this.UpdatePrompt();
            }
        }

        /// <summary>
        /// The value font that the cached italic font was built from. PromptFont compares against
        /// it to know when to build a new one.
        /// </summary>
        private Font _italicPromptBase;
        private Font _italicPromptFont;

        protected Font PromptFont
        {
            get
            {
                if (_showPromptInItalic)
                {
                    // Italic is added to the value style, so a Bold value font gives a Bold|Italic
                    // prompt. It is made again only when the value font changes, not on each update.
                    if (_italicPromptFont == null || !_italicPromptBase.Equals(ValueFont))
                    {
                        _italicPromptBase = ValueFont;
                        _italicPromptFont = new Font(ValueFont, ValueFont.Style | FontStyle.Italic);
                    }
                    return _italicPromptFont;
                }

                return ValueFont;
            }
        }

        private bool _showPromptInItalic = true;
        [DefaultValue(true)]
        [Localizable(true)]
        public bool ShowPromptInItalic
        {
            get
            {
                return _showPromptInItalic;
            }
            set
            {
                _showPromptInItalic = value;
                this.UpdatePrompt();
            }
        }

        /// <summary>
        /// True while base.Text holds the prompt and not the value, so base.Text can't be read as
        /// the value at that time.
        /// </summary>
        private bool _isPromptDisplaying;
        [Browsable(false)]
        public bool IsPromptDisplaying
        {
            get
            {
                return _isPromptDisplaying;
            }
        }


        protected void UpdatePrompt()
        {
            // Skipped in the designer, where the base properties keep whatever is set on them.
            if (!this.DesignMode)
            {
                // Marks the base writes below as this control's own, so the change handlers don't
                // store them as the value. It must be cleared at the end, or later user edits
                // would be ignored.
                _internalChange = true;

                // The value is shown whenever the box has focus, even when it is empty, so the
                // user types into a blank field. The prompt shows only when the box is unfocused
                // and empty.
                if (this.Focused || _valueText != string.Empty)
                {
                    _isPromptDisplaying = false;
                    base.Text = string.Empty;
                    // The color and font written here are remembered, so a change notification for
                    // them that arrives later, outside _internalChange, is not taken as a value
                    // setting.
                    base.ForeColor = _updatePromptForeColor = this.ValueForeColor;
                    base.Font = _updatePromptFont = this.ValueFont;
                    base.Text = _valueText;
                }
                else
                {
                    _isPromptDisplaying = true;
                    base.Text = string.Empty;
                    base.ForeColor = _updatePromptForeColor = this.PromptTextColor;
                    base.Font = _updatePromptFont = this.PromptFont;
                    base.Text = _promptText;
                }

                _internalChange = false;
            }
        }

        /// <summary>
        /// The display is switched before the base raises the event, so GotFocus and LostFocus
        /// handlers already see the prompt or the value in place.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            this.UpdatePrompt();

            base.OnGotFocus(e);
        }

        protected override void OnLostFocus(EventArgs e)
        {
            this.UpdatePrompt();

            base.OnLostFocus(e);
        }

        /// <summary>
        /// A new parent can change the font and color used while the value ones are unset.
        /// </summary>
        protected override void OnParentChanged(EventArgs e)
        {
            this.UpdatePrompt();
            base.OnParentChanged(e);
        }

        private bool _internalChange = false;

        // The Font and ForeColor that UpdatePrompt last set. Mono's Control.ChangeParent calls
        // OnFontChanged and OnForeColorChanged outside _internalChange after OnParentChanged, and
        // what the prompt set must not become the value.
        private Font _updatePromptFont;
        private Color _updatePromptForeColor;

        protected override void OnForeColorChanged(EventArgs e)
        {
            // A color counts as the new value color only when it comes from outside UpdatePrompt
            // and differs from what UpdatePrompt last wrote. For example, after the prompt set
            // GrayText, a late GrayText notification is ignored.
            if (!_internalChange && base.ForeColor != _updatePromptForeColor)
            {
                _valueForeColor = base.ForeColor;
                this.UpdatePrompt();
            }

            base.OnForeColorChanged (e);
        }

        /// <summary>
        /// An unset value color follows the parent's, so the display is redone when the parent's
        /// color changes.
        /// </summary>
        protected override void OnParentForeColorChanged(EventArgs e)
        {
            this.UpdatePrompt();
            base.OnParentForeColorChanged(e);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            // The same test as for the fore color. A font that passes it becomes the value font
            // and the display is redone.
            if (!_internalChange && base.Font != _updatePromptFont)
            {
                _valueFont = base.Font;
                this.UpdatePrompt();
            }

            base.OnFontChanged(e);
        }

        /// <summary>
        /// An unset value font follows the parent's, so the display is redone when the parent's
        /// font changes.
        /// </summary>
        protected override void OnParentFontChanged(EventArgs e)
        {
            this.UpdatePrompt();
            base.OnParentFontChanged(e);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            // Text typed by the user or set through Text becomes the value. Writes from
            // UpdatePrompt are skipped, or the prompt string would become the value.
            if (!_internalChange)
            {
                this.ValueText = base.Text;
            }

            base.OnTextChanged(e);
        }

        protected virtual void OnPromptTextChanged(EventArgs e)
        {
            if (PromptTextChanged != null)
                PromptTextChanged(this, e);
        }

        protected virtual void OnValueTextChanged(EventArgs e)
        {
            if (ValueTextChanged != null)
                ValueTextChanged(this, e);
        }
    }
}
