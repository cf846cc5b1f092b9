/*
 * Builds the main window of a Windows CE task manager: a Tasks tab listing running processes with
 * Kill and Activate buttons, an Options tab of stored check boxes, an Info tab with RAM, storage,
 * card and battery readouts, and a Performance tab whose two graphs CpuUsage feeds while tracing
 * is on. The constructor builds the controls, then InizializzaSettaggi copies stored values into
 * the check boxes. While it runs, the inizializzando flag makes the CheckStateChanged handlers
 * skip saving and side effects. PopolaListaProcessi fills the list and the array pl in the same
 * order, so Kill and Activate index pl by the selected row. A five-minute timer shows a message
 * and exits unless a stored name and code pass Registered.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Reflection;
using YATM.Win32;
using System.Threading;

namespace YATM
{
	public class YaTM : System.Windows.Forms.Form, IDisposable
	{
		/// <summary>
		/// Matched case-insensitively against process names, so the Kill button exits this program
		/// instead of killing its own process.
		/// </summary>
		private const string NOMEYATMEXE = "YaTM.exe";
		/// <summary>
		/// Keys under which Settaggi stores each check box, written as DWord 1 or 0.
		/// </summary>
		private const string SOLOUP	= "OnlyUserTasks";
		private const string AUTOSTART = "AutoStart";
		private const string STARTMIN = "StartMinimized";
		private const string CPULOAD = "ShowCpuLoadTY";

		internal const string REGNAME = "RegName";
		internal const string REGCODE = "RegCode";

		/// <summary>
		/// Key for the tray CPU-load option; unlike the others it is saved as a bool and read back
		/// with Convert.ToBoolean.
		/// </summary>
		private const string CPI = "cpi";

		/// <summary>
		/// Offsets from the status bar's top used by YaTM_Resize: with the designer's status bar at
		/// 249, the buttons land at 226 and the list height is 222, matching the designer layout.
		/// </summary>
		private const int DELTABUTTON = -23;
		private const int DELTALIST = -27;

		private const int SW_HIDE = 0;
		private const int SW_SHOW = 1;

		private System.Windows.Forms.ColumnHeader columnHeaderThreads;
		private System.Windows.Forms.StatusBar statusBarMem;
		private System.Windows.Forms.Button buttonActivate;
		private System.Windows.Forms.TabPage tabPageInfo;
		private System.Windows.Forms.CheckBox checkBoxUT;
		private System.Windows.Forms.TabControl tabControl;
		private System.Windows.Forms.TabPage tabPageTasks;
		private System.Windows.Forms.TabPage tabPageSettings;
		private System.Windows.Forms.Button buttonKill;
		/// <summary>
		/// Row i of this list always shows pl[i] right after PopolaListaProcessi; Kill keeps the
		/// two aligned.
		/// </summary>
		public System.Windows.Forms.ListView listViewTasks;
		private System.Windows.Forms.ColumnHeader columnHeaderTasks;
		private System.Windows.Forms.ColumnHeader columnHeaderPID;
		private System.Windows.Forms.Label labelUpdate;
		private System.Windows.Forms.CheckBox checkBoxSup;
		private System.Windows.Forms.CheckBox checkBoxSM;
		private System.Windows.Forms.CheckBox checkBoxCL;
		private System.Windows.Forms.TabPage tabPageGraph;
		private System.Windows.Forms.Label label8;
		private YATM.Graph graphCpu;
		private System.Windows.Forms.Label label9;
		private YATM.Graph graphMem;
		private System.Windows.Forms.Timer timer;
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Button buttonRegister;
		private System.Windows.Forms.CheckBox cbcputi;
		private YATM.Windows.Forms.GroupBox groupBox;
		private System.Windows.Forms.Timer timerFolks;
		private YATM.Windows.Forms.AutoScrollPanel autoScrollPanelGraph;
		private YATM.Windows.Forms.AutoScrollPanel panelInfo;
		private System.Windows.Forms.Label label1;
		private YATM.Windows.Forms.Pie pieRam;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox textBoxRam;
		private System.Windows.Forms.TextBox textBoxStorage;
		private YATM.Windows.Forms.Pie pieStorage;
		private System.Windows.Forms.PictureBox pictureBox2;
		private System.Windows.Forms.PictureBox pictureBox1;
		private YATM.Windows.Forms.Pie pieSdCard;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.PictureBox pictureBox3;
		private System.Windows.Forms.TextBox textBoxSD;
		private System.Windows.Forms.Label label3;
		private YATM.Windows.Forms.BatteryLife batteryLife;
		private System.Windows.Forms.TextBox textBoxBattery;
		private System.Windows.Forms.ComboBox comboBoxSD;
		private System.Windows.Forms.ImageList imageListPulsanti;
		private System.Windows.Forms.PictureBox pictureBoxShutdown;
		private System.Windows.Forms.PictureBox pictureBoxReset;
		private YATM.Windows.Forms.GroupBox groupBox1;
		private YATM.Windows.Forms.AutoScrollPanel autoScrollPanelOptions;
		/// <summary>
		/// Handed to CpuUsage, and replaced with a fresh icon when load tracing is turned off, so
		/// its Click handler is re-attached each time.
		/// </summary>
		private NotifyIcon ni;
		/// <summary>
		/// Null whenever CPU load tracing is off; created in the constructor or checkBoxCL's
		/// handler.
		/// </summary>
		private CpuUsage traceCpu;
		private Settaggi s;
		private IconListWrapper iconList;
		/// <summary>
		/// Processes behind the list rows, in row order; Kill shifts it left and leaves a null at
		/// the end.
		/// </summary>
		private YATM.ToolHelp.ProcessEntry[] pl;
		/// <summary>
		/// Bound to traceCpu.IntUpdate while tracing is on; the designer limits it to 200–2000 in
		/// steps of 100, starting at 1000.
		/// </summary>
		private System.Windows.Forms.NumericUpDown nUD;

		[System.Runtime.InteropServices.DllImport("coredll.dll")]
		public static extern bool ShowWindow (IntPtr hWnd, int nCmdShow);

		[System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint = "GetActiveWindow", SetLastError = true)]
		private static extern IntPtr GetActiveWindow();

		[System.Runtime.InteropServices.DllImport("coredll.dll")]
		private static extern bool SetForegroundWindow(IntPtr hWnd);

		/// <summary>
		/// Returns the window holding mouse capture; YaTM_Load uses it to obtain the list view's
		/// handle.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint="GetCapture")]
		private static extern IntPtr GetCapture();

		[System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint="GetDiskFreeSpaceEx")]
		private static extern bool GetDiskFreeSpaceEx(string dir, out ulong freetocaller, out ulong totaltocaller, out ulong totalfree);

		private bool disposed = false;
		/// <summary>
		/// Zero until the form is first activated; Filtra and buttonActivate_Click start their
		/// window walks from it.
		/// </summary>
		private IntPtr hWnd = IntPtr.Zero;
		/// <summary>
		/// True only inside InizializzaSettaggi, so setting check boxes from stored values does not
		/// save them again or trigger their actions.
		/// </summary>
		private bool inizializzando = false;
		/// <summary>
		/// Process names hidden in user-task mode; compared case-insensitively against each entry's
		/// name.
		/// </summary>
		static readonly string[] filtro = new string[]{"nk.exe", "filesys.exe", "device.exe", "shell32.exe", "gwes.exe", "services.exe", 
			"pmsnserver.exe", "poutlook.exe", "connmgr.exe", "srvtrust.exe", "conmanclient2.exe", "emulatorstub.exe"};

		public YaTM ()
		{
			//
			// Required for Windows Form Designer support
			//

			InitializeComponent();
			// Created before InizializzaSettaggi and before CpuUsage, which receives it.
			ni = new NotifyIcon("YaTM");
			s = new Settaggi();
			ni.Click += new System.EventHandler(ni_Click);
			this.iconList = new IconListWrapper(true);
			InizializzaSettaggi();

			// The handler for checkBoxCL does nothing while settings load, so the tracer is
			// created here from the box's final state; if the stored value unchecked it, the
			// related controls are disabled instead.
			if(checkBoxCL.Checked)
			{
				this.traceCpu = new CpuUsage(this.ni, s, this.graphCpu, this.graphMem);
				this.traceCpu.Cpi = this.cbcputi.Checked;
				this.nUD.DataBindings.Add("value", this.traceCpu, "IntUpdate");
			}
			else
			{
				this.nUD.Enabled = false;
				this.labelUpdate.Enabled = false;
				this.cbcputi.Enabled = false;
			}
			//setto le label dei GroupBox esterni 
			this.groupBox.Text = "Performance measuring";
			this.groupBox1.Text = "Power";
			//setto le icone dei pulsanti
			this.pictureBoxShutdown.Image = this.imageListPulsanti.Images[0];
			this.pictureBoxReset.Image = this.imageListPulsanti.Images[2];
		}

		/// <summary>
		/// For each key, a stored value sets its check box; a missing one is written from the box's
		/// designer default, so the first run stores every default.
		/// </summary>
		private void InizializzaSettaggi()
		{
			if(this.s != null)
			{
				inizializzando = true;
				object val;
				
				if((val = s.Carica(CPULOAD)) != null)
				{																					
					this.checkBoxCL.Checked = Convert.ToInt32(val) == 1;
					//mi triggera checkBoxCL_CheckChange
					//mi genera il traceCpu
				}				
				else
					s.Salva(CPULOAD, this.checkBoxCL.Checked ? 1 : 0, RegistryValueKind.DWord);

				if((val = s.Carica(SOLOUP)) != null)
				{
					this.checkBoxUT.Checked = Convert.ToInt32(val) == 1;														
					//mi triggera checkBoxUT_CheckChange
				}								
				else
					s.Salva(SOLOUP, this.checkBoxUT.Checked ? 1 : 0, RegistryValueKind.DWord);


				if((val = s.Carica(AUTOSTART)) != null)
				{					
					this.checkBoxSup.Checked = Convert.ToInt32(val) == 1;
					//mi triggera checkBoxSup_CheckChange
				}								
				else
					s.Salva(AUTOSTART, this.checkBoxSup.Checked ? 1 : 0, RegistryValueKind.DWord);

				if((val = s.Carica(STARTMIN)) != null)
				{					
					this.checkBoxSM.Checked = Convert.ToInt32(val) == 1;
					//mi triggera checkBoxSM_CheckChange
				}								
				else
					s.Salva(STARTMIN, this.checkBoxSM.Checked ? 1 : 0, RegistryValueKind.DWord);
				
				// Both a name and a code must be stored and must pass Registered; only then is the
				// five-minute exit timer stopped.
				if((val = s.Carica(REGNAME)) != null)
				{
					string nome = Convert.ToString(val);
					if((val = s.Carica(REGCODE)) != null)
					{
						string code = Convert.ToString(val);
						if(Registered(nome, code))
						{
							this.timer.Enabled = false;							
						}
					}				
				}
				if((val = s.Carica(CPI)) != null)
				{
					this.cbcputi.Checked = Convert.ToBoolean(val);
				}
				else
				{
					s.Salva(CPI, this.cbcputi.Checked, RegistryValueKind.DWord);
				}

				//da notare che l'ordine delle istruzioni è important
				//l'if(checkBoxSup.Checked) controlla lo stesso valore anche sopra
				//in quanto può succedere che il registro erroneamente abbia 
				//l'entry Autostart ad 1: questo serve a  ripulire il registro
				if (this.checkBoxSup.Checked == false)
				{
					AutoStart.Remove();
				}
				inizializzando = false;
			}
		}

		/// <summary>
		/// The using block disposes the form through IDisposable.Dispose once the message loop
		/// ends.
		/// </summary>
		public static void Main()
		{

			using (YaTM f = new YaTM())
			{
				// Create the Form and start app
				System.Windows.Forms.Application.Run(f);
			}
		}

		/// <summary>
		/// Returns false for a null name or code, a code that int.Parse rejects (for example
		/// "abc"), or an empty name; otherwise compares Settaggi.Hash of the name with the parsed
		/// code.
		/// </summary>
		internal static bool Registered(string regName, string regCode)
		{
			int id = 0;
			if(regName != null && regCode != null)
			{
				try
				{
					id = int.Parse(regCode);
				}
				catch(Exception)
				{
					return false;
				}
			}
			else
			{
				return false;
			}

			if(regName.Length > 0)
			{				
				return Settaggi.Hash(regName) == id;
			}			
			return false; //questo è il caso normale
		}

		/// <summary>
		/// If the process snapshot throws, an empty array is used and the list stays empty. In
		/// user-task mode Filtra narrows pl before the rows are built. Each row carries the process
		/// name, an icon from its executable path (the running assembly's path for this program),
		/// its PID and thread count. The Info readouts are refreshed at the end.
		/// </summary>
		private void PopolaListaProcessi()
		{
			// (Re)popola la lista dei task e il relativo ImageList
			ListViewItem item = null;
			this.listViewTasks.Items.Clear();
			try
			{
				this.pl = YATM.ToolHelp.ProcessEntry.GetProcesses();
			}
			catch(Exception)
			{
				this.pl = new YATM.ToolHelp.ProcessEntry[0];
			}			
 
			if(this.checkBoxUT.Checked)
			{
				 this.pl = this.Filtra(this.pl);
			}
			foreach(YATM.ToolHelp.ProcessEntry l in this.pl)
			{
				// Set item text
				listViewTasks.Items.Add(item = new ListViewItem(l.ToString()));
				// Get and set item icon

				if(String.Compare(l.ToString(), NOMEYATMEXE, true) == 0)
				{
					// SPECIAL CASE: YaTM.exe - DISPLAY YATM's icon!
					item.ImageIndex = iconList.AddIcon(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase);			
				}
				else
				{
					item.ImageIndex = iconList.AddIcon(l.ExeFile);
				}
				// Set PID and Thread count
				item.SubItems.Add(l.ProcessID.ToString());
				item.SubItems.Add(l.ThreadCount.ToString());
			} // foreach
			this.AggiornaStatusInfo();
			
		}

		/// <summary>
		/// Cerca di rimuovere i processi 'inutili'
		/// </summary>
		private YATM.ToolHelp.ProcessEntry[] Filtra(YATM.ToolHelp.ProcessEntry[] processi)
		{
			#region Primo Filtraggio
			// Primo Filtraggio: tutto ciò che ha un nome
			// che rientra in quelli contenuti in filtro[]
			// viene marchiato null
			int i, j;
			// First pass: every entry whose name is in filtro becomes null in the caller's array.
			for(i = 0; i < processi.Length; i++)
			{
				if(processi[i] != null)
				{
					for(j = 0; j < filtro.Length; j++)
					{
						if(String.Compare(filtro[j], processi[i].ToString(), true) == 0)
						{
							processi[i] = null;
							break; // esci dal for j
						}
					}			
				}
			}

			#endregion

			// Collects the process id of every window after hWnd in GW_HWNDNEXT order, skipping
			// ids of 0; a process may appear once per window.
			ArrayList lpid = new ArrayList();
			IntPtr win = this.hWnd;
			uint procid;
			do
			{
				if((procid = YATM.ToolHelp.Util.TrovaProcId(win)) != 0)
				{
					lpid.Add(procid);
				}
				win = YATM.ToolHelp.Util.GetWindow(win ,YATM.ToolHelp.WRELATIONSHIP.GW_HWNDNEXT);
			}
			while (win != IntPtr.Zero);

			#region Secondo filtraggio
			// Secondo filtraggio:

			ArrayList lProcPerMostrare = new ArrayList();
			// Scorri tutti i pid associati alle finestre
			foreach(uint pid in lpid)
			{
				// per ogni processo corrispondente ad una finestra
				// Che a priori non sia null...
				// E se non è presente tra quelli già in lProcPerMostrare
			
				// ... allora lo aggiunge a lProcPerMostrare
				// inoltre assicura l'univocità dei PID
				for(i = 0; i < processi.Length; i++)
				{
					// Second pass keeps, in window order, each non-null process owning at least
					// one window and drops processes without windows. A matched entry is nulled,
					// so two windows of PID 40 yield one entry: the second finds nothing left to
					// match.
					if(processi[i] != null)
					{
						if(processi[i].ProcessID == pid) // allora è un'applicazione utile
						{
							// aggiungila all'elenco
							lProcPerMostrare.Add(processi[i]);
							processi[i] = null; // cosi rimuovo il rischio di ri aggiungerlo 
							// o comunque di confonderlo con altri simili
							//processi[i] è un'applicazione utile
							break; // esci dal for i
						}				
					}
				}
			} // foreach
			#endregion

			return (YATM.ToolHelp.ProcessEntry[])lProcPerMostrare.ToArray(typeof(YATM.ToolHelp.ProcessEntry));
		}

		private void AggiornaStatusInfo()
		{			
			Core.MemoryStatus mem = Core.GlobalMemoryStatus();
			Core.SystemInfo si = Core.GetSystemInfo();
			Core.BATTERY_POWER_INFO_VERSION1 bi = Core.PowerStatus;
			DirectoryInfo[] dis = StorageCard.GetStorageCards();
			int selez, i;

			if(dis != null && dis.Length > 0)
			{
				// Read before Clear, which resets the selection, so it can be restored after the
				// cards are listed again.
				selez = this.comboBoxSD.SelectedIndex;				
				this.comboBoxSD.Items.Clear();			
				for(i = 0; i < dis.Length; i++)
				{
					this.comboBoxSD.Items.Add(dis[i].FullName);
				}
				// Keeps the user's card selection across refreshes. When nothing was selected
				// (-1), the first card is chosen; when cards went, at most the last one.
				this.comboBoxSD.SelectedIndex = Math.Min(Math.Max(selez,0), dis.Length-1);
			}			
			else
			{
				// The last card went, so none is listed; AggiornaStatusSD below says so.
				this.comboBoxSD.Items.Clear();
			}


			//
			// Set main status bar info
			//
			this.statusBarMem.Text = "RAM memory used: " + mem.MemoryLoad + "%";
			//inizio a popolare la parte delle info			
			// ** RAM **
			this.pieRam.Percentage = mem.MemoryLoad;
			// Bytes are shown as megabytes with two decimals; for 64 MB total and 16 MB available
			// this reads "48.00/64.00 MB".
			this.textBoxRam.Text = String.Format("{0:F}/{1:F} MB", 
				(mem.TotalPhysical - mem.AvailablePhysical) 
				/ (1024.0f * 1024.0f),
				(mem.TotalPhysical)
				/ (1024.0f * 1024.0f));
			// ** STORAGE **
			ulong freebytes, totalbytes, totalfreebytes;
			// Queries the root of the object store.
			GetDiskFreeSpaceEx("\\", out freebytes, out totalbytes, out totalfreebytes);
			// Percentage used, truncated by integer division: 100 MB total with 25 MB free gives
			// 75. When nothing is free, 100 is shown.
			if(freebytes > 0)
			{
				this.pieStorage.Percentage = (int)((totalbytes-freebytes) * 100 / totalbytes);
			}
			else
			{
				this.pieStorage.Percentage = 100;
			}
			this.textBoxStorage.Text = 
				String.Format("{0:F}/{1:F} MB", 
				(totalbytes-freebytes)/(1024.0f * 1024.0f),
				(totalbytes/(1024.0f * 1024.0f)));
			// ** SD **
			AggiornaStatusSD();
			// ** BATTERY **

			if(this.batteryLife.BatteryLifeTime >= 0)
			{
				this.textBoxBattery.Text = String.Format("{0} minutes left", batteryLife.BatteryLifeTime / 60);
			}
			else
			{
				//si presume che se nessuna batteria racoglibile è collegata allora il palmare stia utilizzando alimentazione esterna
				this.textBoxBattery.Text = "Unknown";
			}
		}

		/// <summary>
		/// Runs on each Info refresh and on each change of card choice; with no card listed or
		/// selected, the pie is disabled and "Not detected" shown.
		/// </summary>
		private void AggiornaStatusSD()
		{						
			if(this.comboBoxSD.Items.Count > 0 && this.comboBoxSD.SelectedIndex >= 0)
			{
				this.pieSdCard.Enabled = true;
				StorageCard.DiskFreeSpace dfs = StorageCard.GetDiskFreeSpace(this.comboBoxSD.SelectedItem.ToString());
				// Used share of the card, truncated the same way as the storage pie.
				this.pieSdCard.Percentage = (int)((dfs.TotalBytes - dfs.TotalFreeBytes) * 100 / dfs.TotalBytes);
				this.textBoxSD.Text = String.Format("{0:F}/{1:F} MB", 
					(dfs.TotalBytes - dfs.TotalFreeBytes)/(1024.0f * 1024.0f),
					((dfs.TotalBytes)/(1024.0f * 1024.0f)));
			}
			else
			{
				this.pieSdCard.Enabled = false;
				this.textBoxSD.Text = "Not detected";
			}
		}

		/// <summary>
		/// Runs its body once: owned objects are disposed and nulled, timers stopped before
		/// disposal, then the Form's own disposal runs and disposed is set.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( ! this.disposed )
			{
				if ( disposing )
				{
					// Release managed objects
					if(this.traceCpu != null)
					{
						traceCpu.Dispose();
						traceCpu = null;
					}
					if(this.ni != null)
					{
						ni.Dispose();
						ni = null;
					}
					if(this.s != null)
					{
						s.Dispose();
						s = null;
					}
					if(this.iconList != null)
					{
						iconList.Dispose();
						iconList = null;
					}
					if(this.timer != null)
					{
						this.timer.Enabled = false;
						this.timer.Dispose();
						this.timer = null;
					}
					if(this.timerFolks != null)
					{
						this.timerFolks.Enabled = false;
						this.timerFolks.Dispose();
						this.timerFolks = null;
					}
				}
				
				// Call Form's version
				base.Dispose( disposing );
				this.disposed = true;
			}
		}

		void IDisposable.Dispose()
		{
			// Component.Dispose() calls the virtual Dispose(true), so this reaches the override
			// above.
			base.Dispose();
		}

		/// <summary>
		/// Brings the form forward from the tray icon; Show also undoes the Hide done at a
		/// minimized start.
		/// </summary>
		private void ni_Click(object sender, EventArgs e)
		{
			if (this.hWnd != IntPtr.Zero) 
			{
				// YaTM.exe was started from main YaTM window					
				// transfer focus to YaTM window
				SetForegroundWindow(hWnd);
			}
  			// Show YaTM form to come to foreground
			this.Show();
		}

		private void YaTM_Activated(object sender, EventArgs e)
		{
			//inizializza l'hWnd
			try
			{
				// The form is the active window while it is being activated, so this records its
				// own handle.
				hWnd = GetActiveWindow();
			}
			catch(Exception)
			{
				// To catch exception from GetActiveWindow, if any
			}

			// The task list is rebuilt on every activation, so it reflects processes started or
			// ended meanwhile.
			this.PopolaListaProcessi();
		}

		private void YaTM_Load(object sender, EventArgs e)
		{		
			// Capturing the mouse to the list view makes GetCapture return its handle; capture is
			// released right away, and the handle lets the icon list serve the list view.
			this.listViewTasks.Capture = true;
			IntPtr taskListViewHandle = GetCapture();
			this.listViewTasks.Capture = false;
			this.iconList.SetListViewImageList(taskListViewHandle);
			if(this.checkBoxSM.Checked)
			{
				// Hidden once shown: a form hidden while it loads is shown all the same.
				this.BeginInvoke(new MethodInvoker(this.Hide));
			}
		}

		private void buttonKill_Click(object sender, EventArgs e)
		{
			if (this.listViewTasks.SelectedIndices.Count > 0)
			{
				// The first selected row's index is also the index into pl.
				int i = this.listViewTasks.SelectedIndices[0];
				if(String.Compare(this.pl[i].ToString(), NOMEYATMEXE, true) == 0)
				{
					//exit proccess
					Application.Exit();
					return;
				}

				// After the kill, the row is removed and pl shifted left so rows and pl stay
				// aligned: with five entries and i = 1, pl[1..3] take the old pl[2..4] and pl[4]
				// becomes null. The Info tab is refreshed afterwards.
				this.pl[i].Kill();		
				this.listViewTasks.Items.RemoveAt(i);
				for(int j = i; j < pl.Length-1; j++)
				{
					pl[j] = pl[j+1];
				}
				pl[pl.Length-1] = null;
				this.AggiornaStatusInfo();
			}		
		}

		private void buttonActivate_Click(object sender, EventArgs e)
		{
			IntPtr win, app;

			if (this.listViewTasks.SelectedIndices.Count > 0)
			{
				int i = this.listViewTasks.SelectedIndices[0];
//				spida pl[i], cioè il task selezionabile, e cerca
//				se tra le finestre aperte ce n'è una sua.
//				Se sì: segnala a windows il cambiamento
				if(pl[i] == null)
				{
					// A null slot has nothing to activate.
					return;
				}
				uint procid = pl[i].ProcessID;
					
				// get active window				
				win = hWnd;

				// Walks windows after hWnd in GW_HWNDNEXT order and brings forward the first one
				// owned by the selected process; if the walk reaches a zero handle, nothing is
				// activated.
				do
				{
					win = YATM.ToolHelp.Util.GetWindow(win, YATM.ToolHelp.WRELATIONSHIP.GW_HWNDNEXT);

					// get its parent (owner) windows...
					if(YATM.ToolHelp.Util.TrovaProcId(win) == procid)
					{
						// ...and activate it								
						SetForegroundWindow(new IntPtr((uint)win | 1));
						return;
					}
				}
				while(win != IntPtr.Zero);
			}		
		}

		private void checkBoxUT_CheckStateChanged(object sender, EventArgs e)
		{
			if(this.s != null && this.inizializzando == false)
			{
				s.Salva(SOLOUP, this.checkBoxUT.Checked ? 1 : 0, RegistryValueKind.DWord);
					
			}
			// The list is rebuilt even while settings load, so a stored user-task mode takes
			// effect before the first paint.
			PopolaListaProcessi();
		}

		private void checkBoxSup_CheckStateChanged(object sender, EventArgs e)
		{
			if(this.inizializzando == false)
			{
				if(this.checkBoxSup.Checked)
				{
					// No is the default button. Reverting the box on No or on a failed Add
					// re-enters this handler with the box unchecked, which runs AutoStart.Remove
					// and saves 0 before this call resumes.
					DialogResult ris = MessageBox.Show("Are you sure? \n Please before check that there isn't any problem starting it manually.", "Warning", 
						MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
					if(ris == DialogResult.No)
					{
						this.checkBoxSup.Checked = !(this.checkBoxSup.Checked);
						return;
					}
					if(AutoStart.Add() == false)
						this.checkBoxSup.Checked = !(this.checkBoxSup.Checked);
				}
				else
				{
					// A failed Remove re-checks the box, which re-enters this handler and runs the
					// confirmation path.
					if(AutoStart.Remove() == false)
						this.checkBoxSup.Checked = !(this.checkBoxSup.Checked);
				}			
				if(this.s != null)
					s.Salva(AUTOSTART, this.checkBoxSup.Checked ? 1 : 0, RegistryValueKind.DWord);
			}
		}

		private void YaTM_Resize(object sender, EventArgs e)
		{
			#region Resize di bottoni e lista
			// Keeps the tab control the size of the form and hangs the buttons and list height off
			// the status bar's position.
			this.tabControl.Size = this.Size;
			this.buttonActivate.Location = new Point(this.buttonActivate.Location.X, this.statusBarMem.Location.Y + DELTABUTTON);
			this.buttonKill.Location = new Point(this.buttonKill.Location.X, this.statusBarMem.Location.Y + DELTABUTTON);
			this.listViewTasks.Size = new Size(this.Size.Width, this.statusBarMem.Location.Y + DELTALIST);
			#endregion
		}

		private void checkBoxSM_CheckStateChanged(object sender, EventArgs e)
		{
			if(this.s != null && this.inizializzando == false)
			{
				s.Salva(STARTMIN, this.checkBoxSM.Checked ? 1 : 0, RegistryValueKind.DWord);					
			}
		}

		private void checkBoxCL_CheckStateChanged(object sender, EventArgs e)
		{			
			if(this.inizializzando == false)
			{
				if(this.s != null)
					s.Salva(CPULOAD, this.checkBoxCL.Checked ? 1 : 0, RegistryValueKind.DWord);

				if(this.checkBoxCL.Checked == true)
				{
					this.nUD.Enabled = true;
					this.labelUpdate.Enabled = true;
					this.cbcputi.Enabled = true;
					// A new tracer is bound to nUD, so the interval shown becomes its IntUpdate
					// value.
					this.traceCpu = new CpuUsage(this.ni, s, this.graphCpu, this.graphMem);
					this.traceCpu.Cpi = this.cbcputi.Checked;
					this.nUD.DataBindings.Add("value", traceCpu, "IntUpdate");
				}
				else
				{
					this.nUD.Enabled = false;
					this.labelUpdate.Enabled = false;
					this.cbcputi.Enabled = false;

					// The binding is removed before its source is disposed. The tray icon handed
					// to the disposed tracer is then replaced with a fresh one and its Click
					// handler re-attached.
					this.nUD.DataBindings.Clear();
					this.traceCpu.Dispose();
					this.traceCpu = null;
					this.ni.Click -= new System.EventHandler(this.ni_Click);
					this.ni.Dispose();
					this.ni = new NotifyIcon("YaTM");
					this.ni.Click += new System.EventHandler(this.ni_Click);
					
				}
			}
		}

		private void timer_Tick(object sender, EventArgs e)
		{
			// MessageBox.Show blocks until closed, so timerFolks is started first; after 10
			// seconds it closes the box and the Exit below runs.
			timerFolks.Enabled = true;			
			MessageBox.Show("Please Register me. The unregistered version only run for 5 minutes.", "YaTM: that's all folks!");
			Application.Exit();			
		}

		private void buttonRegister_Click(object sender, EventArgs e)
		{			
			// The dialog receives the settings store and the exit timer, and is disposed once
			// closed.
			using(Registration r = new Registration(this.s, this.timer))
			{
				r.ShowDialog();
			}
		}

		private void cbcputi_CheckStateChanged(object sender, EventArgs e)
		{
			if(this.inizializzando == false)
			{
				if(this.s != null)
				{
					// Without an active tracer the choice is only saved; a tracer created later
					// reads it from the box.
					this.s.Salva(CPI, this.cbcputi.Checked, RegistryValueKind.DWord);
				}				
				if(this.traceCpu != null)
				{
					this.traceCpu.Cpi = this.cbcputi.Checked;
				}
			}
		}

		private void timerFolks_Tick(object sender, EventArgs e)
		{
			// Exiting inside the message box's modal loop would leave the main loop running, so the
			// box is closed instead and timer_Tick exits once it returns.
			for (int i = Application.OpenForms.Count - 1; i >= 0; i--)
			{
				if (Application.OpenForms[i] != this)
					Application.OpenForms[i].Close();
			}
		}

		/// <summary>
		/// Creates and lays out the controls and wires their events. The exit timer starts enabled
		/// here at 300000 ms (five minutes), so it runs from construction unless
		/// InizializzaSettaggi stops it; timerFolks is left off at 10000 ms.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(YaTM));
			this.buttonActivate = new System.Windows.Forms.Button();
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabPageTasks = new System.Windows.Forms.TabPage();
			this.statusBarMem = new System.Windows.Forms.StatusBar();
			this.listViewTasks = new System.Windows.Forms.ListView();
			this.columnHeaderTasks = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderPID = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderThreads = new System.Windows.Forms.ColumnHeader();
			this.buttonKill = new System.Windows.Forms.Button();
			this.tabPageSettings = new System.Windows.Forms.TabPage();
			this.groupBox1 = new YATM.Windows.Forms.GroupBox();
			this.pictureBoxReset = new System.Windows.Forms.PictureBox();
			this.pictureBoxShutdown = new System.Windows.Forms.PictureBox();
			this.groupBox = new YATM.Windows.Forms.GroupBox();
			this.checkBoxCL = new System.Windows.Forms.CheckBox();
			this.cbcputi = new System.Windows.Forms.CheckBox();
			this.labelUpdate = new System.Windows.Forms.Label();
			this.nUD = new System.Windows.Forms.NumericUpDown();
			this.checkBoxSM = new System.Windows.Forms.CheckBox();
			this.checkBoxSup = new System.Windows.Forms.CheckBox();
			this.checkBoxUT = new System.Windows.Forms.CheckBox();
			this.tabPageInfo = new System.Windows.Forms.TabPage();
			this.panelInfo = new YATM.Windows.Forms.AutoScrollPanel();
			this.comboBoxSD = new System.Windows.Forms.ComboBox();
			this.textBoxBattery = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.batteryLife = new YATM.Windows.Forms.BatteryLife();
			this.textBoxSD = new System.Windows.Forms.TextBox();
			this.buttonRegister = new System.Windows.Forms.Button();
			this.pictureBox3 = new System.Windows.Forms.PictureBox();
			this.label6 = new System.Windows.Forms.Label();
			this.pieSdCard = new YATM.Windows.Forms.Pie();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.textBoxStorage = new System.Windows.Forms.TextBox();
			this.pieStorage = new YATM.Windows.Forms.Pie();
			this.label2 = new System.Windows.Forms.Label();
			this.textBoxRam = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.pieRam = new YATM.Windows.Forms.Pie();
			this.tabPageGraph = new System.Windows.Forms.TabPage();
			this.autoScrollPanelGraph = new YATM.Windows.Forms.AutoScrollPanel();
			this.graphMem = new YATM.Graph();
			this.label8 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.graphCpu = new YATM.Graph();
			this.timer = new System.Windows.Forms.Timer();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.timerFolks = new System.Windows.Forms.Timer();
			this.imageListPulsanti = new System.Windows.Forms.ImageList();
			this.autoScrollPanelOptions = new YATM.Windows.Forms.AutoScrollPanel();
			// 
			// buttonActivate
			// 
			this.buttonActivate.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
			this.buttonActivate.Location = new System.Drawing.Point(46, 226);
			this.buttonActivate.Size = new System.Drawing.Size(72, 20);
			this.buttonActivate.Text = "Activate";
			this.buttonActivate.Click += new System.EventHandler(this.buttonActivate_Click);
			// 
			// tabControl
			// 
			this.tabControl.Controls.Add(this.tabPageTasks);
			this.tabControl.Controls.Add(this.tabPageSettings);
			this.tabControl.Controls.Add(this.tabPageInfo);
			this.tabControl.Controls.Add(this.tabPageGraph);
			this.tabControl.Location = new System.Drawing.Point(0, 0);
			this.tabControl.SelectedIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(240, 294);
			// 
			// tabPageTasks
			// 
			this.tabPageTasks.Controls.Add(this.statusBarMem);
			this.tabPageTasks.Controls.Add(this.listViewTasks);
			this.tabPageTasks.Controls.Add(this.buttonKill);
			this.tabPageTasks.Controls.Add(this.buttonActivate);
			this.tabPageTasks.Location = new System.Drawing.Point(0, 0);
			this.tabPageTasks.Size = new System.Drawing.Size(240, 271);
			this.tabPageTasks.Text = "Tasks";
			// 
			// statusBarMem
			// 
			this.statusBarMem.Location = new System.Drawing.Point(0, 249);
			this.statusBarMem.Size = new System.Drawing.Size(240, 22);
			// 
			// listViewTasks
			// 
			this.listViewTasks.Columns.Add(this.columnHeaderTasks);
			this.listViewTasks.Columns.Add(this.columnHeaderPID);
			this.listViewTasks.Columns.Add(this.columnHeaderThreads);
			this.listViewTasks.FullRowSelect = true;
			this.listViewTasks.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewTasks.Location = new System.Drawing.Point(0, 0);
			this.listViewTasks.Size = new System.Drawing.Size(240, 222);
			this.listViewTasks.View = System.Windows.Forms.View.Details;
			// 
			// columnHeaderTasks
			// 
			this.columnHeaderTasks.Text = "Task";
			this.columnHeaderTasks.Width = 110;
			// 
			// columnHeaderPID
			// 
			this.columnHeaderPID.Text = "Pid";
			this.columnHeaderPID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeaderPID.Width = 54;
			// 
			// columnHeaderThreads
			// 
			this.columnHeaderThreads.Text = "Threads";
			this.columnHeaderThreads.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.columnHeaderThreads.Width = 57;
			// 
			// buttonKill
			// 
			this.buttonKill.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
			this.buttonKill.Location = new System.Drawing.Point(126, 226);
			this.buttonKill.Size = new System.Drawing.Size(72, 20);
			this.buttonKill.Text = "Kill";
			this.buttonKill.Click += new System.EventHandler(this.buttonKill_Click);
			// 
			// tabPageSettings
			// 
			this.tabPageSettings.Controls.Add(this.autoScrollPanelOptions);
			this.tabPageSettings.Location = new System.Drawing.Point(0, 0);
			this.tabPageSettings.Size = new System.Drawing.Size(240, 271);
			this.tabPageSettings.Text = "Options";
			this.tabPageSettings.Resize += new System.EventHandler(this.tabPageSettings_Resize);
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.pictureBoxReset);
			this.groupBox1.Controls.Add(this.pictureBoxShutdown);
			this.groupBox1.Location = new System.Drawing.Point(54, 195);
			this.groupBox1.Size = new System.Drawing.Size(127, 66);
			this.groupBox1.Tag = null;
			// 
			// pictureBoxReset
			// 
			this.pictureBoxReset.Location = new System.Drawing.Point(21, 18);
			this.pictureBoxReset.Size = new System.Drawing.Size(33, 33);
			this.pictureBoxReset.Click += new System.EventHandler(this.pictureBoxReset_Click);
			this.pictureBoxReset.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBoxReset_MouseDown);
			this.pictureBoxReset.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBoxReset_MouseUp);
			// 
			// pictureBoxShutdown
			// 
			this.pictureBoxShutdown.Location = new System.Drawing.Point(72, 18);
			this.pictureBoxShutdown.Size = new System.Drawing.Size(33, 33);
			this.pictureBoxShutdown.Click += new System.EventHandler(this.pictureBoxShutdown_Click);
			this.pictureBoxShutdown.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBoxShutdown_MouseDown);
			this.pictureBoxShutdown.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBoxShutdown_MouseUp);
			// 
			// groupBox
			// 
			this.groupBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.groupBox.Controls.Add(this.checkBoxCL);
			this.groupBox.Controls.Add(this.cbcputi);
			this.groupBox.Controls.Add(this.labelUpdate);
			this.groupBox.Controls.Add(this.nUD);
			this.groupBox.Location = new System.Drawing.Point(3, 3);
			this.groupBox.Size = new System.Drawing.Size(234, 99);
			this.groupBox.Tag = null;
			// 
			// checkBoxCL
			// 
			this.checkBoxCL.Checked = true;
			this.checkBoxCL.CheckState = System.Windows.Forms.CheckState.Checked;
			this.checkBoxCL.Location = new System.Drawing.Point(6, 22);
			this.checkBoxCL.Size = new System.Drawing.Size(225, 20);
			this.checkBoxCL.Text = "Active";
			this.checkBoxCL.CheckStateChanged += new System.EventHandler(this.checkBoxCL_CheckStateChanged);
			// 
			// cbcputi
			// 
			this.cbcputi.Location = new System.Drawing.Point(6, 73);
			this.cbcputi.Size = new System.Drawing.Size(155, 20);
			this.cbcputi.Text = "Cpu load in tray icon";
			this.cbcputi.CheckStateChanged += new System.EventHandler(this.cbcputi_CheckStateChanged);
			// 
			// labelUpdate
			// 
			this.labelUpdate.Location = new System.Drawing.Point(12, 48);
			this.labelUpdate.Size = new System.Drawing.Size(152, 22);
			this.labelUpdate.Text = "update interval (millisec.):";
			// 
			// nUD
			// 
			this.nUD.Increment = new decimal(new int[] {
															100,
															0,
															0,
															0});
			this.nUD.Location = new System.Drawing.Point(169, 45);
			this.nUD.Maximum = new decimal(new int[] {
														 2000,
														 0,
														 0,
														 0});
			this.nUD.Minimum = new decimal(new int[] {
														 200,
														 0,
														 0,
														 0});
			this.nUD.Size = new System.Drawing.Size(60, 22);
			this.nUD.Value = new decimal(new int[] {
													   1000,
													   0,
													   0,
													   0});
			// 
			// checkBoxSM
			// 
			this.checkBoxSM.Location = new System.Drawing.Point(7, 160);
			this.checkBoxSM.Size = new System.Drawing.Size(225, 20);
			this.checkBoxSM.Text = "Start minimized";
			this.checkBoxSM.CheckStateChanged += new System.EventHandler(this.checkBoxSM_CheckStateChanged);
			// 
			// checkBoxSup
			// 
			this.checkBoxSup.Location = new System.Drawing.Point(7, 134);
			this.checkBoxSup.Size = new System.Drawing.Size(225, 20);
			this.checkBoxSup.Text = "Load at system startup";
			this.checkBoxSup.CheckStateChanged += new System.EventHandler(this.checkBoxSup_CheckStateChanged);
			// 
			// checkBoxUT
			// 
			this.checkBoxUT.Location = new System.Drawing.Point(7, 108);
			this.checkBoxUT.Size = new System.Drawing.Size(225, 20);
			this.checkBoxUT.Text = "List only user tasks";
			this.checkBoxUT.CheckStateChanged += new System.EventHandler(this.checkBoxUT_CheckStateChanged);
			// 
			// tabPageInfo
			// 
			this.tabPageInfo.Controls.Add(this.panelInfo);
			this.tabPageInfo.Location = new System.Drawing.Point(0, 0);
			this.tabPageInfo.Size = new System.Drawing.Size(240, 271);
			this.tabPageInfo.Text = "Info";
			this.tabPageInfo.GotFocus += new System.EventHandler(this.tabPageInfo_GotFocus);
			this.tabPageInfo.Resize += new System.EventHandler(this.tabPageInfo_Resize);
			// 
			// panelInfo
			// 
			this.panelInfo.ASMinSize = new System.Drawing.Size(240, 271);
			this.panelInfo.Controls.Add(this.comboBoxSD);
			this.panelInfo.Controls.Add(this.textBoxBattery);
			this.panelInfo.Controls.Add(this.label3);
			this.panelInfo.Controls.Add(this.batteryLife);
			this.panelInfo.Controls.Add(this.textBoxSD);
			this.panelInfo.Controls.Add(this.buttonRegister);
			this.panelInfo.Controls.Add(this.pictureBox3);
			this.panelInfo.Controls.Add(this.label6);
			this.panelInfo.Controls.Add(this.pieSdCard);
			this.panelInfo.Controls.Add(this.pictureBox2);
			this.panelInfo.Controls.Add(this.pictureBox1);
			this.panelInfo.Controls.Add(this.textBoxStorage);
			this.panelInfo.Controls.Add(this.pieStorage);
			this.panelInfo.Controls.Add(this.label2);
			this.panelInfo.Controls.Add(this.textBoxRam);
			this.panelInfo.Controls.Add(this.label1);
			this.panelInfo.Controls.Add(this.pieRam);
			this.panelInfo.Location = new System.Drawing.Point(0, 0);
			this.panelInfo.Size = new System.Drawing.Size(240, 271);
			// 
			// comboBoxSD
			// 
			this.comboBoxSD.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
			this.comboBoxSD.Location = new System.Drawing.Point(133, 145);
			this.comboBoxSD.Size = new System.Drawing.Size(100, 20);
			this.comboBoxSD.SelectedIndexChanged += new System.EventHandler(this.comboBoxSD_SelectedIndexChanged);
			// 
			// textBoxBattery
			// 
			this.textBoxBattery.Location = new System.Drawing.Point(133, 209);
			this.textBoxBattery.ReadOnly = true;
			this.textBoxBattery.Size = new System.Drawing.Size(100, 21);
			// 
			// label3
			// 
			this.label3.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label3.Location = new System.Drawing.Point(4, 210);
			this.label3.Size = new System.Drawing.Size(55, 20);
			this.label3.Text = "Battery";
			this.label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// batteryLife
			// 
			this.batteryLife.Location = new System.Drawing.Point(63, 209);
			this.batteryLife.Size = new System.Drawing.Size(65, 20);
			this.batteryLife.StatusBarColor = System.Drawing.Color.SpringGreen;
			this.batteryLife.Text = "batteryLife1";
			// 
			// textBoxSD
			// 
			this.textBoxSD.Location = new System.Drawing.Point(133, 170);
			this.textBoxSD.ReadOnly = true;
			this.textBoxSD.Size = new System.Drawing.Size(100, 21);
			// 
			// buttonRegister
			// 
			this.buttonRegister.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
			this.buttonRegister.Location = new System.Drawing.Point(84, 240);
			this.buttonRegister.Size = new System.Drawing.Size(72, 20);
			this.buttonRegister.Text = "About";
			this.buttonRegister.Click += new System.EventHandler(this.buttonRegister_Click);
			// 
			// pictureBox3
			// 
			this.pictureBox3.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox3.Image")));
			this.pictureBox3.Location = new System.Drawing.Point(16, 141);
			this.pictureBox3.Size = new System.Drawing.Size(32, 32);
			// 
			// label6
			// 
			this.label6.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label6.Location = new System.Drawing.Point(4, 175);
			this.label6.Size = new System.Drawing.Size(55, 20);
			this.label6.Text = "SD card";
			this.label6.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// pieSdCard
			// 
			this.pieSdCard.Location = new System.Drawing.Point(63, 141);
			this.pieSdCard.Size = new System.Drawing.Size(54, 54);
			// 
			// pictureBox2
			// 
			this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
			this.pictureBox2.Location = new System.Drawing.Point(16, 70);
			this.pictureBox2.Size = new System.Drawing.Size(32, 32);
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(16, 2);
			this.pictureBox1.Size = new System.Drawing.Size(32, 32);
			// 
			// textBoxStorage
			// 
			this.textBoxStorage.Location = new System.Drawing.Point(133, 86);
			this.textBoxStorage.ReadOnly = true;
			this.textBoxStorage.Size = new System.Drawing.Size(100, 21);
			// 
			// pieStorage
			// 
			this.pieStorage.Location = new System.Drawing.Point(63, 70);
			this.pieStorage.Size = new System.Drawing.Size(54, 54);
			this.pieStorage.Text = "pie1";
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label2.Location = new System.Drawing.Point(4, 104);
			this.label2.Size = new System.Drawing.Size(55, 20);
			this.label2.Text = "Storage";
			this.label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// textBoxRam
			// 
			this.textBoxRam.Location = new System.Drawing.Point(133, 17);
			this.textBoxRam.ReadOnly = true;
			this.textBoxRam.Size = new System.Drawing.Size(100, 21);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label1.Location = new System.Drawing.Point(4, 34);
			this.label1.Size = new System.Drawing.Size(55, 20);
			this.label1.Text = "Ram";
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// pieRam
			// 
			this.pieRam.Location = new System.Drawing.Point(63, 2);
			this.pieRam.Size = new System.Drawing.Size(54, 54);
			this.pieRam.Text = "pie1";
			// 
			// tabPageGraph
			// 
			this.tabPageGraph.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(255)), ((System.Byte)(255)));
			this.tabPageGraph.Controls.Add(this.autoScrollPanelGraph);
			this.tabPageGraph.Location = new System.Drawing.Point(0, 0);
			this.tabPageGraph.Size = new System.Drawing.Size(240, 271);
			this.tabPageGraph.Text = "Performance";
			this.tabPageGraph.Resize += new System.EventHandler(this.tabPageGraph_Resize);
			// 
			// autoScrollPanelGraph
			// 
			this.autoScrollPanelGraph.ASMinSize = new System.Drawing.Size(240, 271);
			this.autoScrollPanelGraph.Controls.Add(this.graphMem);
			this.autoScrollPanelGraph.Controls.Add(this.label8);
			this.autoScrollPanelGraph.Controls.Add(this.label9);
			this.autoScrollPanelGraph.Controls.Add(this.graphCpu);
			this.autoScrollPanelGraph.Location = new System.Drawing.Point(0, 0);
			this.autoScrollPanelGraph.Size = new System.Drawing.Size(240, 271);
			this.autoScrollPanelGraph.Resize += new System.EventHandler(this.autoScrollPanelGraph_Resize);
			// 
			// graphMem
			// 
			this.graphMem.BackColor = System.Drawing.Color.Black;
			this.graphMem.GraphColor = System.Drawing.Color.SpringGreen;
			this.graphMem.GridColor = System.Drawing.Color.Green;
			this.graphMem.GridInterval = 20;
			this.graphMem.Location = new System.Drawing.Point(3, 149);
			this.graphMem.Max = new System.Drawing.Point(120, 100);
			this.graphMem.Size = new System.Drawing.Size(233, 100);
			// 
			// label8
			// 
			this.label8.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label8.Location = new System.Drawing.Point(3, 0);
			this.label8.Size = new System.Drawing.Size(100, 20);
			this.label8.Text = "Cpu utilization";
			// 
			// label9
			// 
			this.label9.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
			this.label9.Location = new System.Drawing.Point(3, 126);
			this.label9.Size = new System.Drawing.Size(100, 20);
			this.label9.Text = "Ram utilization";
			// 
			// graphCpu
			// 
			this.graphCpu.BackColor = System.Drawing.Color.Black;
			this.graphCpu.GraphColor = System.Drawing.Color.SpringGreen;
			this.graphCpu.GridColor = System.Drawing.Color.Green;
			this.graphCpu.GridInterval = 20;
			this.graphCpu.Location = new System.Drawing.Point(3, 23);
			this.graphCpu.Max = new System.Drawing.Point(120, 100);
			this.graphCpu.Size = new System.Drawing.Size(233, 100);
			this.graphCpu.Text = "graph1";
			// 
			// timer
			// 
			this.timer.Enabled = true;
			this.timer.Interval = 300000;
			this.timer.Tick += new System.EventHandler(this.timer_Tick);
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(7, 23);
			this.textBox1.Size = new System.Drawing.Size(226, 21);
			this.textBox1.WordWrap = false;
			// 
			// label11
			// 
			this.label11.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.label11.Location = new System.Drawing.Point(7, 0);
			this.label11.Size = new System.Drawing.Size(226, 20);
			this.label11.Text = "Registration Name";
			// 
			// timerFolks
			// 
			this.timerFolks.Interval = 10000;
			this.timerFolks.Tick += new System.EventHandler(this.timerFolks_Tick);
			// 
			// imageListPulsanti
			// 
			this.imageListPulsanti.ImageSize = new System.Drawing.Size(35, 35);
			this.imageListPulsanti.Images.Clear();
			this.imageListPulsanti.Images.Add(((System.Drawing.Image)(resources.GetObject("resource"))));
			this.imageListPulsanti.Images.Add(((System.Drawing.Image)(resources.GetObject("resource1"))));
			this.imageListPulsanti.Images.Add(((System.Drawing.Image)(resources.GetObject("resource2"))));
			this.imageListPulsanti.Images.Add(((System.Drawing.Image)(resources.GetObject("resource3"))));
			// 
			// autoScrollPanelOptions
			// 
			this.autoScrollPanelOptions.ASMinSize = new System.Drawing.Size(240, 271);
			this.autoScrollPanelOptions.Controls.Add(this.groupBox);
			this.autoScrollPanelOptions.Controls.Add(this.groupBox1);
			this.autoScrollPanelOptions.Controls.Add(this.checkBoxUT);
			this.autoScrollPanelOptions.Controls.Add(this.checkBoxSM);
			this.autoScrollPanelOptions.Controls.Add(this.checkBoxSup);
			this.autoScrollPanelOptions.Location = new System.Drawing.Point(0, 0);
			this.autoScrollPanelOptions.Size = new System.Drawing.Size(240, 271);
			// 
			// YaTM
			// 
			this.ClientSize = new System.Drawing.Size(240, 294);
			this.Controls.Add(this.tabControl);
			this.Text = "YaTM";
			this.Resize += new System.EventHandler(this.YaTM_Resize);
			this.Activated += new System.EventHandler(this.YaTM_Activated);
			this.Load += new System.EventHandler(this.YaTM_Load);

		}

		/// <summary>
		/// Keeps the scrolling panel the size of its tab page.
		/// </summary>
		private void tabPageGraph_Resize(object sender, System.EventArgs e)
		{
			autoScrollPanelGraph.Size = this.tabPageGraph.Size;
		}

		private void autoScrollPanelGraph_Resize(object sender, System.EventArgs e)
		{
			// Both graphs follow the panel's AreaUtile width less 7 pixels.
			this.graphCpu.Width = (this.autoScrollPanelGraph.AreaUtile.Width-7);
			this.graphMem.Width = (this.autoScrollPanelGraph.AreaUtile.Width-7);
		}

		private void tabPageInfo_GotFocus(object sender, System.EventArgs e)
		{
			// Readouts are refreshed each time the Info tab takes focus.
			this.AggiornaStatusInfo();
		}

		private void tabPageInfo_Resize(object sender, System.EventArgs e)
		{
			this.panelInfo.Size = this.tabPageInfo.Size;
		}

		private void comboBoxSD_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Only the card readout depends on the selection, so only it is refreshed.
			this.AggiornaStatusSD();
		}

		private void pictureBoxShutdown_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Nudges the button down-right by one pixel and shows its pressed image; MouseUp
			// undoes both, so the two must stay paired.
			this.pictureBoxShutdown.Location = new Point(this.pictureBoxShutdown.Location.X + 1, this.pictureBoxShutdown.Location.Y+1);
			this.pictureBoxShutdown.Image = this.imageListPulsanti.Images[1];
		}

		private void pictureBoxShutdown_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.pictureBoxShutdown.Location = new Point(this.pictureBoxShutdown.Location.X - 1, this.pictureBoxShutdown.Location.Y-1);
			this.pictureBoxShutdown.Image = this.imageListPulsanti.Images[0];
		}

		private void pictureBoxReset_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Same pressed effect for the reset button, using images 3 and 2.
			this.pictureBoxReset.Location = new Point(this.pictureBoxReset.Location.X + 1, this.pictureBoxReset.Location.Y+1);
			this.pictureBoxReset.Image = this.imageListPulsanti.Images[3];
		}

		private void pictureBoxReset_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.pictureBoxReset.Location = new Point(this.pictureBoxReset.Location.X - 1, this.pictureBoxReset.Location.Y-1);
			this.pictureBoxReset.Image = this.imageListPulsanti.Images[2];
		}

		private void pictureBoxReset_Click(object sender, System.EventArgs e)
		{
			// Resets the device as soon as the picture is clicked, with no confirmation.
			YATM.Win32.Device.ResetPocketPC(false);
		}

		private void pictureBoxShutdown_Click(object sender, System.EventArgs e)
		{
			// Shuts the device down as soon as the picture is clicked, with no confirmation.
			YATM.Win32.Device.ShutDownPocketPC(false);
		}

		private void tabPageSettings_Resize(object sender, System.EventArgs e)
		{
			this.autoScrollPanelOptions.Size = this.tabPageSettings.Size;
		}

	}
}
