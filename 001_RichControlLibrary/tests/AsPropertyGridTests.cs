/*
 * Checks that the grid's help pane and line colour follow the global ToolStripManager render mode,
 * and that they stop following it once the grid is disposed.
 */
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using TestingRendererPropertyGrid;
using Xunit;

public class AsPropertyGridTests
{
    private class DerivedGrid : AsPropertyGrid { }

    [Fact]
    public void HelpPaneFollowsTheRenderMode()
    {
        // RenderMode is process-wide, so the test sets it first and leaves it at Professional when
        // it ends.
        ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional;
        using (Form form = new Form())
        {
            AsPropertyGrid grid = new AsPropertyGrid { Dock = DockStyle.Fill };
            form.Controls.Add(grid);
            form.Show();
            // Showing the form and pumping messages creates the handles before the help pane is
            // inspected.
            Application.DoEvents();
            ProfessionalColorTable colors = ((ToolStripProfessionalRenderer)ToolStripManager.Renderer).ColorTable;
            // The help pane sits in a private PropertyGrid field, and a second field name is tried
            // when the first is not found.
            FieldInfo field = typeof(PropertyGrid).GetField("doccomment", BindingFlags.NonPublic | BindingFlags.Instance)
                ?? typeof(PropertyGrid).GetField("help_panel", BindingFlags.NonPublic | BindingFlags.Instance);
            Control pane = (Control)field.GetValue(grid);

            Bitmap image = (Bitmap)grid.HelpBackgroundImage;
            Assert.Same(pane.BackgroundImage, image);
            Assert.Equal(pane.Size, image.Size);
            Assert.Equal(colors.ToolStripGradientBegin.ToArgb(), image.GetPixel(0, 0).ToArgb());
            Assert.Equal(colors.ToolStripGradientBegin, grid.HelpBackColor);
            Assert.Equal(colors.ToolStripGradientMiddle, grid.LineColor);

            // In System mode the gradient image is expected to go and the line colour to come from
            // system colours.
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.System;
            Assert.Null(grid.HelpBackgroundImage);
            Assert.Equal(SystemColors.InactiveBorder, grid.LineColor);

            Bitmap own = new Bitmap(4, 4);
            grid.HelpBackgroundImage = own;
            Assert.Same(own, pane.BackgroundImage);
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional;

            grid.Dispose();
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.System;
            // After Dispose the grid no longer follows render-mode changes, so LineColor keeps the
            // Professional value.
            Assert.Equal(colors.ToolStripGradientMiddle, grid.LineColor);
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional;
        }
        // Disposing a subclass that was never shown must not throw.
        new DerivedGrid().Dispose();
    }
}
