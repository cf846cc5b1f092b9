/*
 * Shows the program's name and version, and checks a typed name and code with YaTM.Registered. A
 * valid pair is saved through Settaggi when one was given, the caller's timer is disabled and the
 * form closes; an invalid pair only shows a message.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using YATM.Win32;

namespace YATM
{
	/// <summary>
	/// La finestra di registrazione: nome e versione del programma, il nome e il codice da
	/// inserire. Un codice valido viene salvato e ferma il timer di uscita.
	/// </summary>
	public class Registration : Form
	{
		private Settaggi s;
		private Timer timer;
		private Label labelProgramma;
		private Label labelNome;
		private TextBox textBoxNome;
		private Label labelCodice;
		private TextBox textBoxCodice;
		private Button buttonRegistra;
		private Button buttonChiudi;

		public Registration(Settaggi s, Timer timer)
		{
			this.s = s;
			this.timer = timer;
			InitializeComponent();
			AssemblyName programma = Assembly.GetExecutingAssembly().GetName();
			this.labelProgramma.Text = programma.Name + " v" + programma.Version;
		}

		private void buttonRegistra_Click(object sender, EventArgs e)
		{
			if (YaTM.Registered(this.textBoxNome.Text, this.textBoxCodice.Text))
			{
				// With a null Settaggi a valid code is accepted without being saved.
				if (this.s != null)
				{
					this.s.Salva(YaTM.REGNAME, this.textBoxNome.Text, RegistryValueKind.String);
					this.s.Salva(YaTM.REGCODE, this.textBoxCodice.Text, RegistryValueKind.String);
				}
				// Disabling the caller's timer keeps its Tick from firing afterwards.
				this.timer.Enabled = false;
				MessageBox.Show("Thank you for registering YaTM.", "YaTM");
				this.Close();
			}
			else
			{
				MessageBox.Show("The name or the registration code is not valid.", "YaTM");
			}
		}

		private void InitializeComponent()
		{
			this.labelProgramma = new System.Windows.Forms.Label();
			this.labelNome = new System.Windows.Forms.Label();
			this.textBoxNome = new System.Windows.Forms.TextBox();
			this.labelCodice = new System.Windows.Forms.Label();
			this.textBoxCodice = new System.Windows.Forms.TextBox();
			this.buttonRegistra = new System.Windows.Forms.Button();
			this.buttonChiudi = new System.Windows.Forms.Button();
			// 
			// labelProgramma
			// 
			this.labelProgramma.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
			this.labelProgramma.Location = new System.Drawing.Point(8, 8);
			this.labelProgramma.Size = new System.Drawing.Size(224, 20);
			this.labelProgramma.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// labelNome
			// 
			this.labelNome.Location = new System.Drawing.Point(8, 40);
			this.labelNome.Size = new System.Drawing.Size(224, 16);
			this.labelNome.Text = "Name:";
			// 
			// textBoxNome
			// 
			this.textBoxNome.Location = new System.Drawing.Point(8, 58);
			this.textBoxNome.Size = new System.Drawing.Size(224, 21);
			// 
			// labelCodice
			// 
			this.labelCodice.Location = new System.Drawing.Point(8, 88);
			this.labelCodice.Size = new System.Drawing.Size(224, 16);
			this.labelCodice.Text = "Registration code:";
			// 
			// textBoxCodice
			// 
			this.textBoxCodice.Location = new System.Drawing.Point(8, 106);
			this.textBoxCodice.Size = new System.Drawing.Size(224, 21);
			// 
			// buttonRegistra
			// 
			this.buttonRegistra.Location = new System.Drawing.Point(36, 140);
			this.buttonRegistra.Size = new System.Drawing.Size(80, 24);
			this.buttonRegistra.Text = "Register";
			this.buttonRegistra.Click += new System.EventHandler(this.buttonRegistra_Click);
			// 
			// buttonChiudi
			// 
			this.buttonChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonChiudi.Location = new System.Drawing.Point(124, 140);
			this.buttonChiudi.Size = new System.Drawing.Size(80, 24);
			this.buttonChiudi.Text = "Close";
			// 
			// Registration
			// 
			this.ClientSize = new System.Drawing.Size(240, 180);
			this.Controls.Add(this.labelProgramma);
			this.Controls.Add(this.labelNome);
			this.Controls.Add(this.textBoxNome);
			this.Controls.Add(this.labelCodice);
			this.Controls.Add(this.textBoxCodice);
			this.Controls.Add(this.buttonRegistra);
			this.Controls.Add(this.buttonChiudi);
			this.CancelButton = this.buttonChiudi;
			this.Text = "YaTM Registration";
		}
	}
}
