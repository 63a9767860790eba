/*
 * Adds drag state to the mouse event data: whether a drag is under way, the point where it began
 * and the last movement step. These three values are fixed in the constructor. DraggedSize and
 * DraggedBounds are worked out again on each read from the event's Location and the anchor.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace RichControlLibrary
{
    public class AdvancedMouseEventArgs : MouseEventArgs
    {
        private bool _isDragging;
        private Point _draggingAnchor = new Point();
        private Size _lastMovedVector = new Size();

        public AdvancedMouseEventArgs(MouseButtons button, int clicks, int x, int y, int delta,
            bool isDragging, Point draggingAnchor, Size lastMovedVector)
            : base(button, clicks, x, y, delta)
        {
            _isDragging = isDragging;
            _draggingAnchor = draggingAnchor;
            _lastMovedVector = lastMovedVector;
        }

        /// <summary>
        /// Determines whether the event is a drag event.
        /// </summary>
        public bool IsDragging
        {
            get
            {
                return _isDragging;
            }
        }

        /// <summary>
        /// Remembers the starting point of the drag operation.
        /// </summary>
        public Point DraggingAnchor
        {
            get
            {
                return _draggingAnchor;
            }
        }

        public Size LastMovedVector
        {
            get
            {
                return _lastMovedVector;
            }
        }

        public Size DraggedSize
        {
            get
            {
                // Signed offset from the anchor to the current location. For example, anchor
                // (10,20) and location (4,30) give (-6,10).
                return new Size(
                    this.Location.X - _draggingAnchor.X,
                    this.Location.Y - _draggingAnchor.Y
                    );
            }
        }

        public Rectangle DraggedBounds
        {
            get
            {
                int x1 = this.Location.X;
                int x2 = _draggingAnchor.X;
                int y1 = this.Location.Y;
                int y2 = this._draggingAnchor.Y;

                // Normalized so the rectangle starts at the smaller corner and width and height
                // are never negative, whichever way the drag went. For example, anchor (10,20) and
                // location (4,30) give x 4, y 20, width 6 and height 10.
                return new Rectangle(
                    Math.Min(x1, x2),
                    Math.Min(y1, y2),
                    Math.Abs(x2 - x1),
                    Math.Abs(y2 - y1)
                    );
            }
        }
    }
}
