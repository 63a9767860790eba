using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Windows.Forms;

namespace TestingRendererPropertyGrid
{
	/// <summary>
	/// PropertyGrid that responds to the set ToolStripRenderer
	/// </summary>
	[ToolboxItem(true)]
	[Description("PropertyGrid with Renderer")]
	[Docking(DockingBehavior.Ask)]
	public class AsPropertyGrid : PropertyGrid
	{
		private Control m_snap;
		private EventHandler m_snapResize;
		private Bitmap m_gradient;

		/// <summary>
		/// Initialize renderer and snap
		/// </summary>
		public AsPropertyGrid()
		{
			ToolStripRenderer = new ToolStripProfessionalRenderer();

			// Accessing the private help pane Control: doccomment on .NET, help_panel on Mono
			string helpPane = typeof( PropertyGrid ).GetField( "doccomment", BindingFlags.NonPublic | BindingFlags.Instance ) != null ? "doccomment" : "help_panel";
			m_snap = typeof( PropertyGrid ).InvokeMember( helpPane,
				BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.GetField,
				null, this, null ) as Control;
		}


		[Category( "Appearance" ), Description( "Get or set the HelpBackgroundImage" ), Browsable( true )]
		public Image HelpBackgroundImage
		{
			get { return m_snap.BackgroundImage; }
			set
			{
				// Only invalidate when the image really changes, so setting the same image does
				// not repaint.
				if( m_snap.BackgroundImage != value )
				{
					m_snap.BackgroundImage = value;
					Invalidate();
				}
			}
		}


		/// <summary>
		/// Add event listeners and then set current renderer and color
		/// </summary>
		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated( e );

			// add system colors changed
			SystemColorsChanged += rendererOrColorChanged;

			// add renderer changed
			ToolStripManager.RendererChanged += rendererOrColorChanged;

			// renderer and color
			setRendererAndColor();
		}

		/// <summary>
		/// Remove the event listeners; the static RendererChanged would otherwise keep a disposed
		/// grid alive, and a recreated handle would add them a second time
		/// </summary>
		protected override void OnHandleDestroyed(EventArgs e)
		{
			SystemColorsChanged -= rendererOrColorChanged;
			ToolStripManager.RendererChanged -= rendererOrColorChanged;

			base.OnHandleDestroyed( e );
		}

		private void rendererOrColorChanged(object sender, EventArgs ea)
		{
			setRendererAndColor();
		}

		/// <summary>
		/// This is where the renderer and colors are determined
		/// </summary>
		private void setRendererAndColor()
		{
			ToolStripRenderer = ToolStripManager.Renderer;

			// Detach the old gradient handler first; otherwise every theme or system colour change
			// would add another handler and each resize would build several images.
			if( m_snapResize != null )
			{
				m_snap.Resize -= m_snapResize;
				m_snapResize = null;
			}

			// set colors
			switch( ToolStripManager.RenderMode )
			{
				// System mode has no gradient colours, so clear the back colour and image and
				// leave the plain system look.
				case ToolStripManagerRenderMode.System :
					LineColor = SystemColors.InactiveBorder;
					HelpBackColor = Color.Empty;
					HelpBackgroundImage = null;
					break;

				default :
					ToolStripProfessionalRenderer proRender = ToolStripManager.Renderer as ToolStripProfessionalRenderer;
					if( proRender != null )
					{
						// The bitmap is rebuilt on every resize because its size is fixed to the
						// help area at creation, e.g. a 400x80 area gets a 400x80 image.
						m_snapResize = delegate( object sender, EventArgs e )
						{
							Color c1 = proRender.ColorTable.ToolStripGradientBegin;
							Color c2 = proRender.ColorTable.ToolStripGradientEnd;

							Bitmap image = new Bitmap( m_snap.Width, m_snap.Height );
							using( Graphics g = Graphics.FromImage( image ) )
							using( LinearGradientBrush lgb = new LinearGradientBrush( m_snap.ClientRectangle, c1, c2, LinearGradientMode.Vertical ) )
							{
								g.FillRectangle( lgb, m_snap.ClientRectangle );
							}

							LineColor = proRender.ColorTable.ToolStripGradientMiddle;
							HelpBackColor = c1;
							HelpBackgroundImage = image;

							// The image it replaces was made here too and is no longer shown.
							if( m_gradient != null )
								m_gradient.Dispose();
							m_gradient = image;
						};
						m_snap.Resize += m_snapResize;

						// Growing and shrinking the height by one raises Resize, so the handler
						// just attached paints the gradient right away instead of waiting for the
						// next real resize.
						m_snap.Height += 1;
						m_snap.Height -= 1;
					}
					break;
			}
		}
	}
}
