/*
 * Drives the running YaTM form through its four tabs. It checks start-up defaults and the tray
 * icon, and the task list against real processes. It checks the Info figures against /proc,
 * mounted tmpfs cards and a battery folder, and the Performance graphs under CPU load. Each test
 * makes a fresh device with Yatm.NewDevice and runs the form through Yatm.Run, which closes it
 * afterwards. Parallel runs are turned off for the whole assembly because tests share the
 * environment variables, the tray and the X display.
 */
using System;
using System.IO;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace YATM.Tests
{
	public class TabsTests
	{
		public TabsTests()
		{
			Yatm.NewDevice();
		}

		[Fact]
		public void StartOpensFourTabsAddsTheTrayIconAndStoresDefaults()
		{
			Yatm.Run(f =>
			{
				Assert.True(f.Visible);
				Assert.Equal(new[] { "Tasks", "Options", "Info", "Performance" },
					f.Get<TabControl>("tabControl").TabPages.Cast<TabPage>().Select(p => p.Text));
				Assert.Equal(new[] { "tray #101" }, Yatm.Tray());
			});
			// This runs after Run returns, so these are the defaults YaTM stored on its first
			// start and close. The empty tray shows that the icon went away with the form.
			Settaggi s = new Settaggi();
			Assert.Equal(1, s.Carica("ShowCpuLoadTY"));
			Assert.Equal(0, s.Carica("OnlyUserTasks"));
			Assert.Equal(0, s.Carica("AutoStart"));
			Assert.Equal(0, s.Carica("StartMinimized"));
			Assert.Equal(0, s.Carica("cpi"));
			Assert.Equal(1000, s.Carica("INTAGG"));
			Assert.Empty(Yatm.Tray());
		}

		[Fact]
		public void TasksListsProcessesWithPidAndThreadsAndTheRamInUse()
		{
			// The second YaTM, awaited by its window title, must be listed as YaTM.exe with its
			// own pid. A sleep process must show one thread.
			using (Yatm.Started sleep = new Yatm.Started("sleep", "300"))
			using (Yatm.Started other = new Yatm.Started("mono", typeof(YaTM).Assembly.Location))
			{
				Yatm.WaitForWindow("YaTM");
				Yatm.Run(f =>
				{
					string[][] rows = Yatm.Rows(f);
					Assert.Contains(new[] { "sleep", sleep.Id.ToString(), "1" }, rows);
					Assert.Contains(rows, r => r[0] == "YaTM.exe" && r[1] == other.Id.ToString());
					Assert.Matches(@"^RAM memory used: \d+%$", f.Get<StatusBar>("statusBarMem").Text);
				});
			}
		}

		/// <summary>
		/// Parses text of the form "used/total MB" with two decimals. For example, "0.00/8.00 MB"
		/// gives {0, 8}.
		/// </summary>
		private static double[] Figures(TextBox t)
		{
			Match m = Regex.Match(t.Text, @"^(\d+\.\d\d)/(\d+\.\d\d) MB$");
			Assert.True(m.Success, t.Text);
			return new[] { double.Parse(m.Groups[1].Value), double.Parse(m.Groups[2].Value) };
		}

		/// <summary>Whether this machine has volumes of its own under /mnt or /media, which the device lists as cards.</summary>
		private static bool Cards()
		{
			// The second field of each /proc/mounts line is the mount point.
			return File.ReadAllLines("/proc/mounts").Any(l => l.Split(' ')[1].StartsWith("/mnt/") || l.Split(' ')[1].StartsWith("/media/"));
		}

		[Fact]
		public void InfoShowsRamStorageSdCardAndBattery()
		{
			// A random suffix keeps the mount point unique. Two 8 MB tmpfs volumes are mounted, at
			// card and at card plus "b".
			string card = "/mnt/yatm-test-" + Guid.NewGuid().ToString("N").Substring(0, 8);
			// The battery is a folder of one-line files under the device's power folder. With
			// energy_now 10000000 and power_now 5000000 it lasts 2 hours, which the form must show
			// as "120 minutes left".
			string battery = Path.Combine(Yatm.Root, "power", "BAT0");
			Directory.CreateDirectory(battery);
			foreach (string[] v in new[] { new[] { "type", "Battery" }, new[] { "present", "1" }, new[] { "capacity", "50" },
				new[] { "status", "Discharging" }, new[] { "energy_now", "10000000" }, new[] { "power_now", "5000000" } })
				File.WriteAllText(Path.Combine(battery, v[0]), v[1] + "\n");
			foreach (string c in new[] { card, card + "b" })
			{
				Directory.CreateDirectory(c);
				using (Yatm.Started mount = new Yatm.Started("mount", "-t tmpfs -o size=8m tmpfs " + c))
					mount.Process.WaitForExit();
			}
			try
			{
				Yatm.Run(f =>
				{
					string meminfo = File.ReadAllText("/proc/meminfo");
					// MemTotal is in kB, so dividing by 1024 gives MB, which is compared with the
					// shown total to 0 decimals.
					double total = double.Parse(Regex.Match(meminfo, @"MemTotal:\s+(\d+)").Groups[1].Value) / 1024;
					Assert.Equal(total, Figures(f.Get<TextBox>("textBoxRam"))[1], 0);
					Assert.Equal(f.Get<StatusBar>("statusBarMem").Text, "RAM memory used: " + f.Get<Windows.Forms.Pie>("pieRam").Percentage + "%");
					// The root volume's size in bytes is divided by 1048576 to give MB.
					Assert.Equal(new DriveInfo("/").TotalSize / 1048576.0, Figures(f.Get<TextBox>("textBoxStorage"))[1], 0);
					Assert.Contains(card, f.Get<ComboBox>("comboBoxSD").Items.Cast<string>());
					f.Get<ComboBox>("comboBoxSD").SelectedItem = card;
					Assert.Equal("0.00/8.00 MB", f.Get<TextBox>("textBoxSD").Text);
					Assert.Equal("120 minutes left", f.Get<TextBox>("textBoxBattery").Text);

					// the second card chosen, then taken out: the first stays chosen
					ComboBox sd = f.Get<ComboBox>("comboBoxSD");
					sd.SelectedIndex = sd.Items.Count - 1;
					using (Yatm.Started umount = new Yatm.Started("umount", card + "b"))
						umount.Process.WaitForExit();
					// The test counts on OnGotFocus of the Info page to re-read the mounted cards
					// after each umount.
					Yatm.Raise(f.Get<TabPage>("tabPageInfo"), "OnGotFocus", EventArgs.Empty);
					Assert.Equal(card, sd.SelectedItem);
					Assert.Equal("0.00/8.00 MB", f.Get<TextBox>("textBoxSD").Text);
					// and the last card taken out is no longer listed
					using (Yatm.Started umount = new Yatm.Started("umount", card))
						umount.Process.WaitForExit();
					Yatm.Raise(f.Get<TabPage>("tabPageInfo"), "OnGotFocus", EventArgs.Empty);
					Assert.DoesNotContain(card, sd.Items.Cast<string>());
					// "Not detected" is expected only when the machine has no cards of its own
					// under /mnt or /media.
					if (!Cards())
						Assert.Equal("Not detected", f.Get<TextBox>("textBoxSD").Text);

					// the scroll bar dragged to its end shows the bottom of the tab
					f.Get<TabControl>("tabControl").SelectedIndex = 2;
					Yatm.Pump(500);
					Windows.Forms.AutoScrollPanel panel = f.Get<Windows.Forms.AutoScrollPanel>("panelInfo");
					VScrollBar bar = panel.Get<VScrollBar>("vb");
					// Grabs the thumb bar.Width + 4 pixels from the top, below a square arrow
					// button, and drags it 400 pixels down. The value must then equal the content
					// height minus the visible height.
					Point thumb = bar.PointToScreen(new Point(bar.Width / 2, bar.Width + 4));
					Yatm.Xdotool(string.Format("mousemove {0} {1} mousedown 1 sleep 0.2 mousemove {0} {2} sleep 0.2 mouseup 1", thumb.X, thumb.Y, thumb.Y + 400));
					Yatm.Pump(500);
					Assert.Equal(panel.ASMinSize.Height - panel.AreaUtile.Height, bar.Value);
				});
			}
			finally
			{
				// Unmounting with -q keeps a card already taken out during the test from failing
				// noisily. Then the folder is removed.
				foreach (string c in new[] { card, card + "b" })
				{
					using (Yatm.Started umount = new Yatm.Started("umount", "-q " + c))
						umount.Process.WaitForExit();
					Directory.Delete(c);
				}
			}
			// With the battery folder gone and the cards unmounted, a new start must show
			// "Unknown" and, if the machine has no cards of its own, "Not detected".
			Directory.Delete(battery, true);
			Yatm.Run(f =>
			{
				if (!Cards())
					Assert.Equal("Not detected", f.Get<TextBox>("textBoxSD").Text);
				Assert.Equal("Unknown", f.Get<TextBox>("textBoxBattery").Text);
			});
		}

		[Fact]
		public void PerformanceGraphsMoveAndTheTrayFollowsTheLoad()
		{
			Yatm.Run(f =>
			{
				// Both graphs gain one point per update. At the default 1000 ms interval, 2.5 s of
				// pumping adds 2 or 3 points.
				Graph cpu = f.Get<Graph>("graphCpu");
				Graph mem = f.Get<Graph>("graphMem");
				int points = Yatm.Points(cpu);
				Yatm.Pump(2500);
				Assert.InRange(Yatm.Points(cpu), points + 2, points + 3);
				Assert.Equal(Yatm.Points(cpu), Yatm.Points(mem));

				// cbcputi shows the CPU load in the tray. Two busy shells must push the last CPU
				// point to between 60 and 100 and the icon name into the busy set. After the
				// shells end, the icon name must fall into the lower set.
				CheckBox inTray = f.Get<CheckBox>("cbcputi");
				Yatm.Tap(inTray);
				using (new Yatm.Started("sh", "-c 'while :; do :; done'"))
				using (new Yatm.Started("sh", "-c 'while :; do :; done'"))
				{
					Yatm.Pump(2500);
					Assert.InRange(cpu.Get<System.Collections.ArrayList>("punti").Cast<Punto>().Last().Y, 60, 100);
					Assert.Contains(Yatm.Tray().Single(), new[] { "tray #108", "tray #109", "tray #110", "tray #112", "tray #113" });
				}
				Yatm.Pump(2500);
				Assert.Contains(Yatm.Tray().Single(), new[] { "tray #102", "tray #103", "tray #104" });
				// The choice is stored under cpi as 1.
				Assert.Equal(1, new Settaggi().Carica("cpi"));

				// Unticking brings back the single "tray #101" icon, which must then stay
				// unchanged under load.
				Yatm.Tap(inTray);
				Assert.Equal(new[] { "tray #101" }, Yatm.Tray());
				using (new Yatm.Started("sh", "-c 'while :; do :; done'"))
					Yatm.Pump(2500);
				Assert.Equal(new[] { "tray #101" }, Yatm.Tray());
			});
		}
	}
}
