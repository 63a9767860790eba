#define DEBUG

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections.ObjectModel;

namespace RichControlLibrary
{
    /// <summary>
    /// Wraps a control's KeyDown/KeyUp so that a held key is reported once and can be queried
    /// through PressedKeys until it is released.
    /// </summary>
    public class AdvancedKeyboardEventsMonitor : IDisposable
    {
        /// <summary>
        /// Initializes a new instance of the AdvancedKeyboardEventsMonitor class.
        /// </summary>
        /// <param name="control"></param>
        public AdvancedKeyboardEventsMonitor(Control control)
        {
            this.Register(control);
        }

        /// <summary>
        /// Raises only once when any key on the keyboard is first pressed (and continues to be pressed - means not released). No repetitions are sent.
        /// The 'sender' is this monitor instance.
        /// </summary>
        public event KeyEventHandler KeyDown;

        protected virtual void OnKeyDown(KeyEventArgs e)
        {
            if (KeyDown != null)
                KeyDown(this, e);
        }

        /// <summary>
        /// Raises once when a pressed key is released. At this point the key is no longer included in AdvancedKeyboardEventsMonitor.PressedKeys.
        /// The 'sender' is this monitor instance.
        /// </summary>
        public event KeyEventHandler KeyUp;

        protected virtual void OnKeyUp(KeyEventArgs e)
        {
            if (KeyUp != null)
                KeyUp(this, e);
        }

        private List<Keys> _pressedKeys = new List<Keys>();
        /// <summary>
        /// A read-only view over the live list, so it reflects later presses and releases.
        /// </summary>
        public ReadOnlyCollection<Keys> PressedKeys { get { return this._pressedKeys.AsReadOnly(); } }

        public bool IsPressed(Keys key)
        {
            return _pressedKeys.Contains(key);
        }

        /// <summary>
        /// Determines whether any of the shift keys is being pressed (holded).
        /// </summary>
        public bool IsShiftPressed
        {
            get
            {
                // Reads live modifier state, not the tracked list, so this works while paused and
                // for keys pressed before attaching.
                return ((Control.ModifierKeys & Keys.Shift) == Keys.Shift);
            }
        }

        /// <summary>
        /// Determines whether any of the control keys is being pressed (holded).
        /// </summary>
        public bool IsCtrlPressed
        {
            get
            {
                return ((Control.ModifierKeys & Keys.Control) == Keys.Control);
            }
        }

        /// <summary>
        /// Determines whether any of the alternate keys is being pressed (holded).
        /// </summary>
        public bool IsAltPressed
        {
            get
            {
                return ((Control.ModifierKeys & Keys.Alt) == Keys.Alt);
            }
        }

        /// <summary>
        /// Returns a combination of all pressed modifier keys (Keys.Control, Keys.Shift, Keys.Alt, Keys.None).
        /// </summary>
        public Keys PressedModifierKeys
        {
            get
            {
                return Control.ModifierKeys;
            }
        }

        public void Pause()
        {
            if (_control == null)
                throw new ObjectDisposedException(GetType().Name);

            // Clearing the list here means keys released while paused are not left recorded as
            // held.
            _control.KeyDown -= new KeyEventHandler(control_KeyDown);
            _control.KeyUp -= new KeyEventHandler(control_KeyUp);
            _pressedKeys.Clear();
        }

        public void Resume()
        {
            if (_control == null)
                throw new ObjectDisposedException(GetType().Name);

            // Detaching first keeps a Resume while not paused from attaching the handlers twice,
            // which a later Pause would only half undo.
            _control.KeyDown -= new KeyEventHandler(control_KeyDown);
            _control.KeyUp -= new KeyEventHandler(control_KeyUp);
            _control.KeyDown += new KeyEventHandler(control_KeyDown);
            _control.KeyUp += new KeyEventHandler(control_KeyUp);

            // With KeyPreview the form sees key events before its focused child. Without it, keys
            // typed into a child never reach this monitor.
            if (_control is Form)
                ((Form)_control).KeyPreview = true;

            // Keys held before resuming are forgotten. Their KeyUp is then ignored.
            _pressedKeys.Clear();
        }

        private Control _control;

        private void Register(Control control)
        {
            this._control = control;
            this.Resume();
        }

        private void Unregister()
        {
            // Safe to call repeatedly, so a second Dispose does nothing.
            if (this._control == null)
                return;

            // Pause uses _control, so it has to run before the reference is dropped.
            this.Pause();
            this._control = null;
        }

        private void control_KeyDown(object sender, KeyEventArgs e)
        {
            // Auto-repeat sends KeyDown again for a held key. Only the first one records the key
            // and raises the event.
            if (!_pressedKeys.Contains(e.KeyCode))
            {
                _pressedKeys.Add(e.KeyCode);
                OnKeyDown(e);
            }
        }

        private void control_KeyUp(object sender, KeyEventArgs e)
        {
            // A release of a key that was never recorded, such as one pressed before Resume, is
            // dropped without an event.
            if (_pressedKeys.Contains(e.KeyCode))
            {
                _pressedKeys.Remove(e.KeyCode);
                OnKeyUp(e);
            }
        }


        #region IDisposable Members

        /// <summary>
        /// Detaches the monitor from the control's keyboard events and releases the reference to the control.
        /// </summary>
        public void Dispose()
        {
            this.Unregister();
        }

        #endregion
    }
}
