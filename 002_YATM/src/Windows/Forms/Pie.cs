using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using XrossOne.Drawing;



namespace YATM.Windows.Forms
{
	/// <summary>
	/// A pie chart control showing an occupied percentage.
	/// </summary>
	public class Pie : System.Windows.Forms.Control
	{
		private System.ComponentModel.IContainer components;
		private GraphicsX g;
		private Color freec, occupiedc;
		private BrushX freeb, occupiedb, disabledb;
		private PenX forecPen;
		private int perc;
		public Pie()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			//create the graphicsx
			g =new GraphicsX(this.Width,this.Height);

			//set up the graphicsX props
			freec = Color.Fuchsia;
			occupiedc = Color.Blue;
			freeb = new SolidBrushX(freec);
			occupiedb = new SolidBrushX(occupiedc);
			disabledb = new SolidBrushX(Color.LightGray);
			forecPen = new PenX(ForeColor);
			

		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
				g.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		/// <summary>
		/// Gets or sets the Color of the occupied area of the pie.
		/// </summary>
		public virtual Color OccupiedColor
		{
			get{return occupiedc;}
			set
			{
				lock(g)
				{
					occupiedc = value;
					occupiedb = new SolidBrushX(occupiedc);
				}
			}
		}
		/// <summary>
		/// Gets or sets the Color of the free area of the pie.
		/// </summary>
		public virtual Color FreeColor
		{
			get{return freec;}
			set
			{
				lock(g)
				{
					freec = value;
					freeb = new SolidBrushX(freec);
				}
			}
		}
		/// <summary>
		/// The percentage of the pie to show occupied, between 0 and 100
		/// </summary>
		public virtual int Percentage
		{
			get{return perc;}
			set
			{
				if (value < 0 || value > 100) throw new ArgumentException("must be between 0 and 100");
				perc = value;
				this.Invalidate();
			}
		}

		protected override void OnPaint(PaintEventArgs pe)
		{
			base.OnPaint (pe);
			// Serialises painting with the brush swaps and resizing that share the buffer.
			lock(g)
			{
				g.Clear(BackColor);
				if (this.Enabled)
				{
					g.FillEllipse(freeb,ClientRectangle);
					// Each percent is 3.6 degrees, so 25 gives 90 and 100 gives the full 360;
					// drawn over the whole ellipse so only the rest shows as free.
					g.FillPie(occupiedb,ClientRectangle,0,3.6f*perc);
				}
				else
				{
					g.FillEllipse(disabledb,ClientRectangle);
				}
				g.DrawEllipse(forecPen,ClientRectangle);
				// Everything is drawn off-screen first and copied in one call, so the control
				// never shows a half-drawn pie.
				pe.Graphics.DrawImage(g.WrappedGraphics.BufferedImage,0,0);
			}
		}
		/// <summary>
		/// Left empty because OnPaint clears the buffer with BackColor itself; erasing here as well
		/// would only cause flicker.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		protected override void OnResize(System.EventArgs e)
		{
			base.OnResize (e);
			lock(g)
			{
				// The buffer was made at the constructor's size and must follow the control, or
				// drawing is cut off at the old size.
				g.Resize(this.Width,this.Height);
			}
			

		}
		public override Color ForeColor
		{
			get{return base.ForeColor;}
			set
			{
				base.ForeColor=value;
				// The pen holds its own colour, so it must be rebuilt when ForeColor changes.
				forecPen = new PenX(value);
			}
		}

	}
}
