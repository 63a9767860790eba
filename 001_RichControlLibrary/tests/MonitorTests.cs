/*
 * Drives both monitors through a form subclass that calls the protected On handlers directly, so
 * no real input is needed, and records each raised event as a string for an in-order comparison.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RichControlLibrary;
using Xunit;

public class MonitorTests
{
    // Raises the control events that the monitors listen to, as Windows Forms does on input.
    private class InputForm : Form
    {
        public void Down(Keys key) { OnKeyDown(new KeyEventArgs(key)); }
        public void Up(Keys key) { OnKeyUp(new KeyEventArgs(key)); }
        public void Mouse(string kind, MouseButtons button, int x, int y)
        {
            // Every synthetic event has one click and no wheel delta, and the kind string picks
            // which handler runs.
            MouseEventArgs e = new MouseEventArgs(button, 1, x, y, 0);
            if (kind == "down") OnMouseDown(e);
            if (kind == "move") OnMouseMove(e);
            if (kind == "up") OnMouseUp(e);
            if (kind == "click") OnClick(e);
        }
    }

    [Fact]
    public void KeyboardMonitorReportsEachHeldKeyOnce()
    {
        using (InputForm form = new InputForm())
        {
            AdvancedKeyboardEventsMonitor monitor = new AdvancedKeyboardEventsMonitor(form);
            List<string> events = new List<string>();
            monitor.KeyDown += (s, e) => events.Add("down " + e.KeyCode);
            monitor.KeyUp += (s, e) => events.Add("up " + e.KeyCode);
            // Constructing the monitor turns on KeyPreview, so key events of child controls reach
            // the form first.
            Assert.True(form.KeyPreview);

            form.Down(Keys.A);
            // A second KeyDown for the held A raises nothing and does not add A twice.
            form.Down(Keys.A);
            form.Down(Keys.B);
            Assert.Equal("A, B", string.Join(", ", monitor.PressedKeys));
            Assert.True(monitor.IsPressed(Keys.B));
            form.Up(Keys.A);
            Assert.False(monitor.IsPressed(Keys.A));

            // Pause clears the held keys, and C, pressed while paused, is never tracked, so its
            // release after Resume raises no KeyUp.
            monitor.Pause();
            Assert.Empty(monitor.PressedKeys);
            form.Down(Keys.C);
            monitor.Resume();
            form.Up(Keys.C);
            form.Down(Keys.D);
            form.Up(Keys.D);
            // Resume on a running monitor and a second Dispose must not throw, and nothing is
            // raised while paused or after Dispose.
            monitor.Resume();
            monitor.Pause();
            form.Down(Keys.F);
            monitor.Dispose();
            monitor.Dispose();
            form.Down(Keys.E);
            // Once disposed, the monitor throws ObjectDisposedException from Pause and Resume.
            Assert.Throws<ObjectDisposedException>(() => monitor.Pause());
            Assert.Throws<ObjectDisposedException>(() => monitor.Resume());

            Assert.Equal(new[] { "down A", "down B", "up A", "down D", "up D" }, events);
        }
    }

    [Fact]
    public void MouseMonitorReportsDraggingWithItsGeometry()
    {
        using (InputForm form = new InputForm())
        {
            AdvancedMouseEventsMonitor monitor = new AdvancedMouseEventsMonitor(form);
            List<string> events = new List<string>();
            AdvancedMouseEventArgs finished = null;
            monitor.MouseStartDragging += (s, e) => events.Add("start " + e.DraggingAnchor);
            monitor.MouseDragging += (s, e) => events.Add("drag " + e.LastMovedVector);
            monitor.MouseMoveWithoutDragging += (s, e) => events.Add("move");
            monitor.MouseDraggingFinished += (s, e) => finished = e;
            monitor.MouseLeftButtonClick += (s, e) => events.Add("left click");
            monitor.MouseRightButtonClick += (s, e) => events.Add("right click");
            monitor.MouseClick += (s, e) => events.Add("click " + e.Button);

            monitor.ContinousDraggingMove();
            Assert.Empty(events);

            form.Mouse("down", MouseButtons.Left, 10, 20);
            // The first move with the button down raises the start event and then a drag whose
            // vector is the step from the anchor: (13-10, 18-20) = (3, -2).
            form.Mouse("move", MouseButtons.Left, 13, 18);
            // The next step is (4-13, 30-18) = (-9, 12), while DraggedSize is measured from the
            // anchor, (4-10, 30-20) = (-6, 10), and DraggedBounds normalises that to a rectangle
            // at (4, 20) with width 6 and height 10.
            form.Mouse("move", MouseButtons.Left, 4, 30);
            Assert.True(monitor.IsDragging);
            Assert.Equal(new Size(-6, 10), monitor.DraggedSize);
            Assert.Equal(new Rectangle(4, 20, 6, 10), monitor.DraggedBounds);
            // Repeats the last drag event with the same (-9, 12) vector without a new mouse move.
            monitor.ContinousDraggingMove();
            // The finish event keeps the drag geometry but reports IsDragging false.
            form.Mouse("up", MouseButtons.Left, 4, 30);

            Assert.False(finished.IsDragging);
            Assert.Equal(new Point(10, 20), finished.DraggingAnchor);
            Assert.Equal(new Size(-6, 10), finished.DraggedSize);
            Assert.Equal(new Rectangle(4, 20, 6, 10), finished.DraggedBounds);

            // A move with no button is reported as a move without dragging, and each click raises
            // its button-specific event before the general MouseClick.
            form.Mouse("move", MouseButtons.None, 5, 5);
            form.Mouse("click", MouseButtons.Left, 5, 5);
            form.Mouse("click", MouseButtons.Right, 5, 5);
            monitor.Dispose();
            form.Mouse("click", MouseButtons.Left, 5, 5);

            Assert.Equal(new[] { "start {X=10,Y=20}", "drag {Width=3, Height=-2}", "drag {Width=-9, Height=12}",
                "drag {Width=-9, Height=12}", "move", "left click", "click Left", "right click", "click Right" }, events);
        }
        Assert.Throws<ArgumentNullException>(() => new AdvancedMouseEventsMonitor(null));
    }
}
