using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace YATM.Tests
{
	/// <summary>
	/// Starts YaTM as its Main does, on a thread of its own, on a device of the test's own: its
	/// registry and folders are kept under WINCE_ROOT, and it has no battery.
	/// </summary>
	internal static class Yatm
	{
		public static string Root;

		public static void NewDevice()
		{
			Root = Path.Combine(Path.GetTempPath(), "yatm-tests", Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(Root, "power"));
			Environment.SetEnvironmentVariable("WINCE_ROOT", Root);
			Environment.SetEnvironmentVariable("WINCE_POWER_SUPPLY", Path.Combine(Root, "power"));
		}

		/// <summary>Starts the program, hands its form to whileRunning, then closes it unless told not to.</summary>
		public static void Run(Action<YaTM> whileRunning, bool close = true)
		{
			Exception failure = null;
			Thread t = new Thread(() =>
			{
				try
				{
					System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 1000 };
					timer.Tick += (s, e) =>
					{
						timer.Stop();
						YaTM f = Application.OpenForms.OfType<YaTM>().Single();
						try
						{
							whileRunning(f);
						}
						catch (Exception ex)
						{
							failure = ex;
						}
						if (close && !f.IsDisposed)
							f.Close();
					};
					timer.Start();
					YaTM.Main();
				}
				catch (Exception ex)
				{
					failure = ex;
				}
			});
			t.IsBackground = true;
			t.SetApartmentState(ApartmentState.STA);
			t.Start();
			if (!t.Join(60000))
				throw new TimeoutException("YaTM did not close");
			if (failure != null)
				throw new Exception(failure.ToString(), failure);
		}

		public static T Get<T>(this object o, string field)
		{
			return (T)o.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
		}

		/// <summary>Lets the program run for a while on this thread.</summary>
		public static void Pump(int milliseconds)
		{
			Stopwatch w = Stopwatch.StartNew();
			while (w.ElapsedMilliseconds < milliseconds)
			{
				Application.DoEvents();
				Thread.Sleep(20);
			}
		}

		/// <summary>The task list's rows: name, pid, threads.</summary>
		public static string[][] Rows(YaTM f)
		{
			return f.listViewTasks.Items.Cast<ListViewItem>()
				.Select(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray()).ToArray();
		}

		/// <summary>Selects the task's row alone, as a tap on it does.</summary>
		public static void Select(YaTM f, int pid)
		{
			f.listViewTasks.SelectedItems.Clear();
			f.listViewTasks.Items.Cast<ListViewItem>().Single(i => i.SubItems[1].Text == pid.ToString()).Selected = true;
		}

		/// <summary>
		/// Calls open, which shows a modal window; once it is up, inspect gets it, then the button
		/// that gives answer is pressed (or the window is closed, unless inspect closes it itself).
		/// Returns a message box's text.
		/// </summary>
		public static string Modal(Action open, Action<Form> inspect, DialogResult answer = DialogResult.None, bool close = true)
		{
			string said = "";
			Exception failure = null;
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 };
			timer.Tick += (s, e) =>
			{
				Form f = Application.OpenForms.Cast<Form>().LastOrDefault(o => o.Modal && o.Visible);
				if (f == null)
					return;
				timer.Stop();
				FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
				if (text != null)
					said = (string)text.GetValue(f);
				try
				{
					inspect(f);
				}
				catch (Exception ex)
				{
					failure = ex;
				}
				Button b = f.Controls.OfType<Button>().FirstOrDefault(o => answer != DialogResult.None && o.Text.Replace("&", "") == answer.ToString());
				if (b != null)
					b.PerformClick();
				else if ((close || failure != null) && f.Visible)
					f.Close();
			};
			timer.Start();
			open();
			timer.Stop();
			if (failure != null)
				throw new Exception(failure.Message, failure);
			return said;
		}

		public static string Message(Action open, DialogResult answer = DialogResult.None)
		{
			return Modal(open, f => { }, answer);
		}

		/// <summary>The names of the tray's icons, as the device stand-in shows them.</summary>
		public static string[] Tray()
		{
			return Xdotool("search --name \"^tray #\" getwindowname %@").Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
		}

		/// <summary>Waits until a shown window has this title, so that its start is over.</summary>
		public static void WaitForWindow(string title)
		{
			Stopwatch w = Stopwatch.StartNew();
			while (Xdotool("search --onlyvisible --name \"^" + title + "$\"").Length == 0 && w.ElapsedMilliseconds < 20000)
				Thread.Sleep(100);
		}

		public static void ClickTray()
		{
			Xdotool("search --name \"^tray #\" mousemove --window %1 4 4 click 1");
		}

		public static string Xdotool(string arguments)
		{
			using (Process p = Process.Start(new ProcessStartInfo("xdotool", arguments) { UseShellExecute = false, RedirectStandardOutput = true }))
			{
				string output = p.StandardOutput.ReadToEnd();
				p.WaitForExit();
				return output;
			}
		}

		/// <summary>A process of this machine, ended when disposed.</summary>
		public sealed class Started : IDisposable
		{
			public readonly Process Process;

			public Started(string file, string arguments = "")
			{
				Process = Process.Start(new ProcessStartInfo(file, arguments) { UseShellExecute = false });
			}

			public int Id
			{
				get { return Process.Id; }
			}

			public void Dispose()
			{
				if (!Process.HasExited)
					Process.Kill();
				Process.WaitForExit();
			}
		}

		[DllImport("libc")]
		private static extern int dup(int fd);

		[DllImport("libc")]
		private static extern int dup2(int fd, int fd2);

		[DllImport("libc")]
		private static extern int close(int fd);

		/// <summary>What the device stand-in prints while action runs.</summary>
		public static string Stdout(Action action)
		{
			string file = Path.Combine(Root, "stdout");
			using (FileStream fs = new FileStream(file, FileMode.Create))
			{
				int saved = dup(1);
				dup2((int)fs.SafeFileHandle.DangerousGetHandle(), 1);
				try
				{
					action();
				}
				finally
				{
					dup2(saved, 1);
					close(saved);
				}
			}
			return File.ReadAllText(file);
		}

		/// <summary>Raises a control's event as a tap on it does.</summary>
		public static void Raise(Control c, string on, EventArgs e)
		{
			typeof(Control).GetMethod(on, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(c, new object[] { e });
		}

		/// <summary>A tap on a check box or a button.</summary>
		public static void Tap(Control c)
		{
			Raise(c, "OnClick", EventArgs.Empty);
		}

		public static int Points(Graph g)
		{
			return g.Get<System.Collections.ArrayList>("punti").Count;
		}
	}
}
