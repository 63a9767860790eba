/*
 * Builds one form, attaches both monitors to it and runs it on the UI thread, so all console
 * output comes from the monitor handlers as input reaches the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RichControlLibrary;
using TestingRendererPropertyGrid;

// A prompt TextBox, a button to move the focus to and an AsPropertyGrid showing the TextBox; the
// keyboard and mouse monitors on the form print their events to standard output.
static class Program
{
    /// <summary>
    /// Windows Forms controls need a single-threaded apartment on the UI thread.
    /// </summary>
    [STAThread]
    static void Main()
    {
        Form form = new Form { Text = "RichControlLibrary example", ClientSize = new Size(420, 520) };
        RichControlLibrary.TextBox box = new RichControlLibrary.TextBox { PromptText = "Type your name", Location = new Point(10, 10), Width = 250 };
        Button button = new Button { Text = "Focus here", Location = new Point(270, 8), Width = 140 };
        // Setting SelectedObject to the text box makes the grid list that box's properties.
        AsPropertyGrid grid = new AsPropertyGrid { SelectedObject = box, Location = new Point(10, 40), Size = new Size(400, 400) };
        form.Controls.AddRange(new Control[] { box, button, grid });

        AdvancedKeyboardEventsMonitor keyboard = new AdvancedKeyboardEventsMonitor(form);
        // The monitor raises one KeyDown per press, so auto-repeat of a held key prints a single
        // line, and PressedKeys lists every key still held.
        keyboard.KeyDown += (s, e) => Console.WriteLine("Key pressed: " + e.KeyCode + "; held: " + string.Join(", ", keyboard.PressedKeys));
        keyboard.KeyUp += (s, e) => Console.WriteLine("Key released: " + e.KeyCode + "; held: " + string.Join(", ", keyboard.PressedKeys));
        AdvancedMouseEventsMonitor mouse = new AdvancedMouseEventsMonitor(form);
        mouse.MouseStartDragging += (s, e) => Console.WriteLine("Drag started at " + e.DraggingAnchor);
        mouse.MouseDraggingFinished += (s, e) => Console.WriteLine("Drag finished: " + e.DraggedBounds);
        mouse.MouseLeftButtonClick += (s, e) => Console.WriteLine("Left click at " + e.Location);
        mouse.MouseRightButtonClick += (s, e) => Console.WriteLine("Right click at " + e.Location);

        Application.Run(form);
    }
}
