namespace YATM
{
	/// <summary>
	/// Rappresenta un punto del grafico.
	/// </summary>
	public sealed class Punto
	{
		/// <summary>
		/// Crea un nuovo Punto.
		/// </summary>
		public Punto(int x, int y)
		{
			X = x;
			Y = y;
		}

		/// <summary>
		/// Crea un nuovo punto a partire da un Point.
		/// </summary>
		public Punto(System.Drawing.Point p)
		{
			// Copies the coordinates, so later changes to the Point leave this unaffected.
			X = p.X;
			Y = p.Y;
		}

		public int X;
		public int Y;
	}
}
