using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using YATM.ToolHelp;
using FILETIME = YATM.ToolHelp.FILETIME;

namespace YATM
{
	/// <summary>
	/// Calcola la percentuale di utilizzo della CPU da parte dei thread.
	/// </summary>
	public sealed class CpuUsage: IDisposable
	{
		/// <summary>
		/// Chiave di registro dell'intervallo di aggiornamento.
		/// </summary>
		private const string INTAGGIORNAMENTO = "INTAGG";
		private bool disposed = false;
		private NotifyIcon ni;
		private Hashtable oldThreadTimes;
		private Hashtable threadTimes;
		private Hashtable temp;
		private FILETIME ct, et, kt, ut;
		private int now, inizio = 0, ritardo;
		private Settaggi s;
		private int intUpdate = 1000;
		private IntPtr[] iconeCpu;
		private bool cpi = true;
		private Graph gcpu, gmem;
		private Core.MemoryStatus ms;
		private Thread timer;
		bool timerStop = false;
		bool timerStopped = false;
		/// <summary>
		/// Crea un nuovo CpuUsage.
		/// </summary>
		/// <param name="ni">NotifyIcon da utilizzare per la visualizzazione dell'utilizzo della CPU.</param>
		public CpuUsage(NotifyIcon ni, Settaggi s, Graph gcpu, Graph gmem)
		{
			this.ni = ni;
			this.s = s;
			this.gcpu = gcpu;
			this.gmem = gmem;
			this.ms = new Core.MemoryStatus();
			if (s != null)
			{
				object o = s.Carica(INTAGGIORNAMENTO);
				if (o != null)
					intUpdate = Convert.ToInt32(o);
				else
					s.Salva(INTAGGIORNAMENTO, intUpdate, Win32.RegistryValueKind.Unknown);
			}
			//Carica le icone
			this.iconeCpu = new IntPtr[12];
			iconeCpu[0] = ni.CaricaIcona("#102");
			iconeCpu[1] = ni.CaricaIcona("#103");
			iconeCpu[2] = ni.CaricaIcona("#104");
			iconeCpu[3] = ni.CaricaIcona("#105");
			iconeCpu[4] = ni.CaricaIcona("#106");
			iconeCpu[5] = ni.CaricaIcona("#107");
			iconeCpu[6] = ni.CaricaIcona("#108");
			iconeCpu[7] = ni.CaricaIcona("#109");
			iconeCpu[8] = ni.CaricaIcona("#110");
			iconeCpu[9] = ni.CaricaIcona("#112");
			iconeCpu[10] = ni.CaricaIcona("#113");
			// Index 11 is the icon shown while the load icon is turned off.
			iconeCpu[11] = ni.CaricaIcona("#101");
			oldThreadTimes = new Hashtable(128);
			threadTimes = new Hashtable(128);
			timer = new Thread(new ThreadStart(AggiornaWait));
			ct = new FILETIME();
			et = new FILETIME();
			kt = new FILETIME();
			ut = new FILETIME();
			timer.Start();
		}

		/// <summary>
		/// Crea un nuovo CpuUsage.
		/// </summary>
		/// <param name="ni">NotifyIcon da utilizzare per la visualizzazione dell'utilizzo della CPU.</param>
		/// <param name="intervalloAggiornamento">Intervallo di aggiornamento in millisecondi.</param>
		public CpuUsage(NotifyIcon ni, Settaggi s, int intervalloAggiornamento, Graph gcpu, Graph gmem): this(ni,s, gcpu, gmem)
		{
			this.IntUpdate = intervalloAggiornamento;
		}

		/// <summary>
		/// Rilascia le risorse usate da CpuUsage.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Rilascia le risorse usate da CpuUsage.
		/// </summary>
		/// <param name="disposing">True se invocato esplicitamente tramite Dispose.</param>
		private void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					// Waits in 100 ms steps for up to the interval plus 300 ms, then continues
					// anyway. Example: an interval of 1000 gives 13 steps.
					int count = intUpdate/100+3;
					this.timerStop = true;
					while (!timerStopped && count > 0)
					{
						Thread.Sleep(100);
						count--;
					}
					timer = null;
					oldThreadTimes = null;
					threadTimes = null;
					temp = null;
					ni = null;
					s = null;
					gcpu = null;
					gmem = null;
				}
				//Distrugge le icone
				if (iconeCpu != null)
				{
					for (int i = 0; i < iconeCpu.Length; i++)
					{
						NotifyIcon.DestroyIcon(iconeCpu[i]);
						iconeCpu[i] = IntPtr.Zero;
					}
					iconeCpu = null;
				}
				disposed = true;
			}
		}

		/// <summary>
		/// Intervallo di aggiornamento dell'utilizzo della CPU.
		/// </summary>
		/// <value>Valore dell'intervallo, minimo 200ms, massimo 5000ms.</value>
		public int IntUpdate
		{
			get
			{
				return intUpdate;
			}
			set
			{
				// Values outside the range are ignored, not clamped.
				if (value >= 200 && value <= 5000)
				{
					intUpdate = value;
					if (s != null)
						s.Salva(INTAGGIORNAMENTO, value, Win32.RegistryValueKind.Unknown);
				}
			}
		}
		/// <summary>
		/// Determina se utilizzare l'icona per visualizzare l'utilizzo della CPU.
		/// </summary>
		/// <value>True per utilizzare l'icona, False per non utilizzarla.</value>
		public bool Cpi
		{
			get
			{
				return cpi;
			}
			set
			{
				this.cpi = value;
				if (!cpi)
					ni.ImpostaIcona(iconeCpu[11]);
			}
		}
		/// <summary>
		/// Routine eseguita dal timer di questo CpuUsage.
		/// </summary>
		private void AggiornaWait()
		{
			while (!timerStop)
			{
				Thread.Sleep(intUpdate);
				// Checked again after the sleep so that no update starts once Dispose has asked
				// the thread to stop.
				if (!timerStop)
					Aggiorna();
			}
			// Tells Dispose that the loop has exited.
			timerStopped = true;
		}

		/// <summary>
		/// Calcola l'utilizzo e imposta l'icona con quella relativa.
		/// </summary>
		private void Aggiorna()
		{
			if (disposed)
				return;
			now = Environment.TickCount;
			// Elapsed milliseconds since the previous update. On the first call this is the whole
			// tick count, because inizio starts at zero.
			ritardo = now - inizio;
			inizio = now;

			ulong v1;
			double utilization = 0;
			ThreadEntry[] tours = ThreadEntry.GetThreads();
			for (int i = 0; i < tours.Length; i++)
			{
				// Only threads with a zero exit time are counted.
				if (Util.GetThreadTimes(tours[i].ThreadID, ref ct, ref et, ref kt, ref ut) && et.t == 0)
				{
					if (!threadTimes.ContainsKey(tours[i].ThreadID))
						threadTimes.Add(tours[i].ThreadID, kt.t + ut.t);
					// A thread contributes only from its second sample on, once a previous time
					// exists to subtract.
					if (oldThreadTimes.ContainsKey(tours[i].ThreadID))
					{
						v1 = (ulong)oldThreadTimes[tours[i].ThreadID];
						// Kernel plus user time is in 100 ns units, so dividing by 1000 gives
						// units of 0.1 ms. Example: 500 ms busy in a 1000 ms interval gives 5000,
						// then 5000/1000 = 5 for the icon and 50 percent for the graph.
						utilization = utilization + (kt.t + ut.t - v1) / 1000;
					}
				}
			}
			//Swap Hashtable
			temp = oldThreadTimes;
			oldThreadTimes = threadTimes;
			threadTimes = temp;
			threadTimes.Clear();
			int percentuale0to10 = 0, percentuale0to100 = 0;
			//Calcolo percentuali
			if (utilization / ritardo > 10)
			{
				percentuale0to10 = 10;
				percentuale0to100 = 100;
			}
			else if (utilization > 0)
			{
				percentuale0to10 = Convert.ToInt32(Math.Floor(utilization)) / ritardo;
				percentuale0to100 = Convert.ToInt32(Math.Floor(utilization * 10)) / ritardo;
			}
			//Setta l'utilizzo CPU
			if (ni != null && cpi)
				ni.ImpostaIcona(iconeCpu[percentuale0to10]);
			//Memory usage
			Core.GlobalMemoryStatusCE(out ms);
			if (gcpu != null)
				gcpu.Add(new Punto(0, percentuale0to100));
			if  (gmem != null)
				gmem.Add(new Punto(0, ms.MemoryLoad));
		}
	}
}
