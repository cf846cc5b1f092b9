using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace YATM
{
	/// <summary>
	/// Un grafico che scorre: ogni punto aggiunto entra da destra e i vecchi escono a sinistra.
	/// </summary>
	public class Graph : Control
	{
		private Color graphColor = Color.SpringGreen;
		private Color gridColor = Color.Green;
		private int gridInterval = 20;
		private Point max = new Point(120, 100);
		private ArrayList punti = new ArrayList();
		private int scorrimento;

		public Color GraphColor
		{
			get { return graphColor; }
			set { graphColor = value; Invalidate(); }
		}

		public Color GridColor
		{
			get { return gridColor; }
			set { gridColor = value; Invalidate(); }
		}

		/// <summary>Pixels between two grid lines.</summary>
		public int GridInterval
		{
			get { return gridInterval; }
			set { gridInterval = value; Invalidate(); }
		}

		/// <summary>X: how many points fit across; Y: the value at the top.</summary>
		public Point Max
		{
			get { return max; }
			set { max = value; Invalidate(); }
		}

		/// <summary>Adds a point; may be called from any thread. Only its Y is drawn.</summary>
		public void Add(Punto p)
		{
			lock (punti)
			{
				punti.Add(p);
				while (punti.Count > max.X)
					punti.RemoveAt(0);
				scorrimento++;
			}
			if (IsHandleCreated)
			{
				try
				{
					BeginInvoke(new EventHandler(Ridisegna));
				}
				catch (InvalidOperationException)
				{
					// the window is being closed
				}
			}
		}

		private void Ridisegna(object sender, EventArgs e)
		{
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.Clear(BackColor);
			float passo = (float)Width / Math.Max(max.X - 1, 1);
			using (Pen griglia = new Pen(gridColor))
			{
				// the vertical lines scroll with the points
				int intervallo = Math.Max(gridInterval, 1);
				for (float x = Width - 1 - (scorrimento * passo) % intervallo; x >= 0; x -= intervallo)
					g.DrawLine(griglia, x, 0, x, Height);
				for (int y = Height - 1; y >= 0; y -= intervallo)
					g.DrawLine(griglia, 0, y, Width, y);
			}
			lock (punti)
			{
				if (punti.Count < 2)
					return;
				PointF[] linea = new PointF[punti.Count];
				for (int i = 0; i < punti.Count; i++)
				{
					int y = Math.Min(Math.Max(((Punto)punti[i]).Y, 0), max.Y);
					linea[i] = new PointF(Width - 1 - (punti.Count - 1 - i) * passo, Height - 1 - (float)y * (Height - 1) / Math.Max(max.Y, 1));
				}
				using (Pen p = new Pen(graphColor))
					g.DrawLines(p, linea);
			}
		}
	}
}
