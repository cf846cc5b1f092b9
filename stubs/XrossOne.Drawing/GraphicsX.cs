// Stand-in for the XrossOne.Drawing library of the device, with only what the Pie control calls:
// GraphicsX draws into an off-screen bitmap with System.Drawing.
using System.Drawing;

namespace XrossOne.Drawing
{
	public class BrushX
	{
		internal Brush Brush;
	}

	public class SolidBrushX : BrushX
	{
		public SolidBrushX(Color color)
		{
			Brush = new SolidBrush(color);
		}
	}

	public class PenX
	{
		internal Pen Pen;

		public PenX(Color color)
		{
			Pen = new Pen(color);
		}
	}

	/// <summary>
	/// The off-screen bitmap that a GraphicsX draws into.
	/// </summary>
	public class GraphicsBuffer
	{
		public Bitmap BufferedImage;
		internal Graphics Graphics;
	}

	public class GraphicsX
	{
		private GraphicsBuffer buffer = new GraphicsBuffer();

		public GraphicsX(int width, int height)
		{
			Resize(width, height);
		}

		public GraphicsBuffer WrappedGraphics
		{
			get { return buffer; }
		}

		/// <summary>
		/// Makes a new bitmap of the given size; a bitmap has at least one pixel.
		/// </summary>
		public void Resize(int width, int height)
		{
			if (buffer.Graphics != null)
				Dispose();
			buffer.BufferedImage = new Bitmap(System.Math.Max(width, 1), System.Math.Max(height, 1));
			buffer.Graphics = Graphics.FromImage(buffer.BufferedImage);
		}

		/// <summary>
		/// Releases the bitmap and what draws into it.
		/// </summary>
		public void Dispose()
		{
			buffer.Graphics.Dispose();
			buffer.BufferedImage.Dispose();
		}

		public void Clear(Color color)
		{
			buffer.Graphics.Clear(color);
		}

		public void FillEllipse(BrushX brush, Rectangle rectangle)
		{
			buffer.Graphics.FillEllipse(brush.Brush, rectangle);
		}

		public void FillPie(BrushX brush, Rectangle rectangle, float startAngle, float sweepAngle)
		{
			buffer.Graphics.FillPie(brush.Brush, rectangle, startAngle, sweepAngle);
		}

		public void DrawEllipse(PenX pen, Rectangle rectangle)
		{
			buffer.Graphics.DrawEllipse(pen.Pen, rectangle);
		}
	}
}
