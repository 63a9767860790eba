/*
 * Hooks a WinForms control's Click, MouseDown, MouseMove and MouseUp events and re-raises them as
 * finer-grained events that carry drag state. MouseDown sets the drag anchor and clears the
 * movement vector. Each MouseMove records the step from the previous position and, while any
 * button is held, starts or continues a drag. MouseUp ends the drag. Every packaged event reads
 * the current fields, so those fields are updated before each On* call. Dispose unhooks all four
 * handlers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RichControlLibrary
{
	public delegate void AdvancedMouseEventHandler(object sender, AdvancedMouseEventArgs e);
	
	public class AdvancedMouseEventsMonitor : IDisposable
	{
		private bool _isDragging;
		private Point _draggingAnchor;
		/// <summary>
		/// The most recent original event args, stored by CreateAdvancedMouseEventArgs so
		/// ContinousDraggingMove can replay them later.
		/// </summary>
		private MouseEventArgs _lastEventArgs;
		private Size _lastMovedVector;
		private Point _location;
		private Control _control;
		
		/// <summary>
		/// Register throws ArgumentNullException when control is null.
		/// </summary>
		public AdvancedMouseEventsMonitor(Control control) {
			this.Register(control);
		}
		
		public bool IsDragging {
			get {
				return this._isDragging;
			}
		}
		
		public virtual Point DraggingAnchor {
			get	{
				return this._draggingAnchor;
			}
			protected set {
				this._draggingAnchor = value;
			}
		}
		
		public virtual Size LastMovedVector {
			get	{
				return this._lastMovedVector;
			}
			protected set {
				this._lastMovedVector = value;
			}
		}
		
		public virtual Point Location {
			get	{
				return this._location;
			}
			protected set {
				this._location = value;
			}
		}
		
		/// <summary>
		/// Signed offset from the anchor to the current location. For example, anchor (10,20) and
		/// location (4,30) give (-6,10).
		/// </summary>
		public Size DraggedSize {
			get	{
				return new Size(Location.X - this._draggingAnchor.X, Location.Y - this._draggingAnchor.Y);
			}
		}
		
		/// <summary>
		/// Normalised rectangle spanning the anchor and the location, so it works for a drag in any
		/// direction. With anchor (10,20) and location (4,30) this gives Rectangle(4,20,6,10).
		/// </summary>
		public Rectangle DraggedBounds {
			get {
				var locationX = Location.X;
				var locationY = Location.Y;
				var anchorX = this._draggingAnchor.X;
				var anchorY = this._draggingAnchor.Y;
				return new Rectangle(Math.Min(locationX, anchorX), Math.Min(locationY, anchorY), Math.Abs(anchorX - locationX), Math.Abs(anchorY - locationY));
			}
		}
		
		/// <summary>
		/// Re-raises the last move without new input. Location and LastMovedVector are assigned
		/// back through their virtual setters, so an override sees the values again. Nothing is
		/// raised until at least one mouse event has been received.
		/// </summary>
		public void ContinousDraggingMove()
		{
			this.Location = this._location;
			this.LastMovedVector = this._lastMovedVector;
			if (this._lastEventArgs != null) {
				var e = this.CreateAdvancedMouseEventArgs(this._lastEventArgs);
				this.OnMouseMove(e);
				if (this._isDragging) {
					this.OnMouseDragging(e);
				}
				else	{
					this.OnMouseMoveWithoutDragging(e);
				}
			}
		}
		
		private AdvancedMouseEventArgs CreateAdvancedMouseEventArgs(MouseEventArgs originalEventArgs)
		{
			var advancedEventArgs = this.GetPackagedMouseEventArgs(originalEventArgs);
			this._lastEventArgs = originalEventArgs;
			return advancedEventArgs;
		}
		
		/// <summary>
		/// Captures the drag flag, anchor and vector as they are at the moment of the call.
		/// Subclasses can override this to return richer args.
		/// </summary>
		protected virtual AdvancedMouseEventArgs GetPackagedMouseEventArgs(MouseEventArgs originalEventArgs)
		{
			return new AdvancedMouseEventArgs(originalEventArgs.Button, originalEventArgs.Clicks, originalEventArgs.X, originalEventArgs.Y, originalEventArgs.Delta, this._isDragging, this._draggingAnchor, this._lastMovedVector);
		}
		
		private void control_Click(object sender, EventArgs e)
		{
			// Click supplies plain EventArgs, so only mouse-originated clicks are handled. Other
			// clicks are ignored.
			var ea = e as MouseEventArgs;
			if (ea == null) {
				return;
			}
			switch (ea.Button) {
				case MouseButtons.Left:
					this.OnMouseLeftButtonClick(this.CreateAdvancedMouseEventArgs(ea));
					break;
				case MouseButtons.Right:
					this.OnMouseRightButtonClick(this.CreateAdvancedMouseEventArgs(ea));
					break;
			}
			// The generic MouseClick fires after the button-specific event, and it also fires for
			// buttons other than Left and Right.
			this.OnMouseClick(this.CreateAdvancedMouseEventArgs(ea));
		}
		
		private void control_MouseDown(object sender, MouseEventArgs e)
		{
			// The anchor is set first and Location is copied from it. The first move's vector is
			// then measured from the press point rather than from a stale position.
			this.DraggingAnchor = e.Location;
			this.LastMovedVector = default(Size);
			this.Location = this._draggingAnchor;
			
			switch (e.Button) {
				case MouseButtons.Left:
					this.OnMouseLeftButtonDown(this.CreateAdvancedMouseEventArgs(e));
					break;
				case MouseButtons.Right:
					this.OnMouseRightButtonDown(this.CreateAdvancedMouseEventArgs(e));
					break;
			}
			this.OnMouseDown(this.CreateAdvancedMouseEventArgs(e));
		}
		
		private void control_MouseMove(object sender, MouseEventArgs e)
		{
			// The vector is computed before Location is overwritten. For example, a previous
			// position of (5,5) and a new one of (8,3) give (3,-2).
			this.LastMovedVector = new Size(e.Location.X - this._location.X, e.Location.Y - this._location.Y);
			this.Location = e.Location;
			this.OnMouseMove(this.CreateAdvancedMouseEventArgs(e));
			// MouseDown never sets the drag flag. A drag begins only at the first move with any
			// button held, so a press and release without movement raises no drag events.
			if (e.Button == MouseButtons.None) {
				this.OnMouseMoveWithoutDragging(this.CreateAdvancedMouseEventArgs(e));
			} else	{
				if (!this._isDragging) {
					this._isDragging = true;
					this.OnMouseStartDragging(this.CreateAdvancedMouseEventArgs(e));
				}
				this.OnMouseDragging(this.CreateAdvancedMouseEventArgs(e));
			}
		}
		
		private void control_MouseUp(object sender, MouseEventArgs e)
		{
			switch (e.Button) {
				case MouseButtons.Left:
					this.OnMouseLeftButtonUp(this.CreateAdvancedMouseEventArgs(e));
					break;
				case MouseButtons.Right:
					this.OnMouseRightButtonUp(this.CreateAdvancedMouseEventArgs(e));
					break;
			}
			this.OnMouseUp(this.CreateAdvancedMouseEventArgs(e));
			// The flag is cleared before the args are built, so MouseDraggingFinished reports
			// IsDragging as false.
			if (this._isDragging) {
				this._isDragging = false;
				this.OnMouseDraggingFinished(this.CreateAdvancedMouseEventArgs(e));
			}
		}
		
		private void Register(Control control)
		{
			if (control == null) {
				throw new ArgumentNullException("control");
			}
			this._control = control;
			this._control.Click += this.control_Click;
			this._control.MouseDown += this.control_MouseDown;
			this._control.MouseMove += this.control_MouseMove;
			this._control.MouseUp += this.control_MouseUp;
		}
		
		private void Unregister()
		{
			// Returns early once already unregistered, so repeated Dispose calls do nothing.
			if (this._control == null) {
				return;
			}
			this._control.Click -= this.control_Click;
			this._control.MouseDown -= this.control_MouseDown;
			this._control.MouseMove -= this.control_MouseMove;
			this._control.MouseUp -= this.control_MouseUp;
			this._control = null;
		}
		
		public event AdvancedMouseEventHandler MouseClick;
		
		protected virtual void OnMouseClick(AdvancedMouseEventArgs e)
		{
			// Copying the delegate to a local means the null check and the invocation use the same
			// value.
			var mouseClick = this.MouseClick;
			if (mouseClick != null) {
				mouseClick(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseDown;
		
		protected virtual void OnMouseDown(AdvancedMouseEventArgs e)
		{
			var mouseDown = this.MouseDown;
			if (mouseDown != null) {
				mouseDown(this, e);
			}
		}
		public event AdvancedMouseEventHandler MouseUp;
		
		protected virtual void OnMouseUp(AdvancedMouseEventArgs e)
		{
			var mouseUp = this.MouseUp;
			if (mouseUp != null) {
				mouseUp(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseLeftButtonClick;
		
		protected virtual void OnMouseLeftButtonClick(AdvancedMouseEventArgs e)
		{
			var mouseLeftButtonClick = this.MouseLeftButtonClick;
			if (mouseLeftButtonClick != null) {
				mouseLeftButtonClick(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseRightButtonClick;
		
		protected virtual void OnMouseRightButtonClick(AdvancedMouseEventArgs e)
		{
			var mouseRightButtonClick = this.MouseRightButtonClick;
			if (mouseRightButtonClick != null) {
				mouseRightButtonClick(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseLeftButtonDown;
		
		protected virtual void OnMouseLeftButtonDown(AdvancedMouseEventArgs e)
		{
			var mouseLeftButtonDown = this.MouseLeftButtonDown;
			if (mouseLeftButtonDown != null) {
				mouseLeftButtonDown(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseLeftButtonUp;
		
		protected virtual void OnMouseLeftButtonUp(AdvancedMouseEventArgs e)
		{
			var mouseLeftButtonUp = this.MouseLeftButtonUp;
			if (mouseLeftButtonUp != null) {
				mouseLeftButtonUp(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseRightButtonDown;
		
		protected virtual void OnMouseRightButtonDown(AdvancedMouseEventArgs e)
		{
			var mouseRightButtonDown = this.MouseRightButtonDown;
			if (mouseRightButtonDown != null) {
				mouseRightButtonDown(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseRightButtonUp;
		
		protected virtual void OnMouseRightButtonUp(AdvancedMouseEventArgs e)
		{
			var mouseRightButtonUp = this.MouseRightButtonUp;
			if (mouseRightButtonUp != null) {
				mouseRightButtonUp(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseMove;
		
		protected virtual void OnMouseMove(AdvancedMouseEventArgs e)
		{
			var mouseMove = this.MouseMove;
			if (mouseMove != null) {
				mouseMove(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseMoveWithoutDragging;
		
		protected virtual void OnMouseMoveWithoutDragging(AdvancedMouseEventArgs e)
		{
			var mouseMoveWithoutDragging = this.MouseMoveWithoutDragging;
			if (mouseMoveWithoutDragging != null) {
				mouseMoveWithoutDragging(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseStartDragging;
		
		protected virtual void OnMouseStartDragging(AdvancedMouseEventArgs e)
		{
			var mouseStartDragging = this.MouseStartDragging;
			if (mouseStartDragging != null) {
				mouseStartDragging(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseDragging;
		
		protected virtual void OnMouseDragging(AdvancedMouseEventArgs e)
		{
			var mouseDragging = this.MouseDragging;
			if (mouseDragging != null) {
				mouseDragging(this, e);
			}
		}
		
		public event AdvancedMouseEventHandler MouseDraggingFinished;
		
		protected virtual void OnMouseDraggingFinished(AdvancedMouseEventArgs e)
		{
			var mouseDraggingFinished = this.MouseDraggingFinished;
			if (mouseDraggingFinished != null) {
				mouseDraggingFinished(this, e);
			}
		}

		public void Dispose()
		{
			this.Unregister();
		}
	}
}
