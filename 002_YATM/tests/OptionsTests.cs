/*
 * Drives the options, power and registration parts of the main form through the Yatm test helper
 * and checks both the controls and what is saved in Settaggi. Each test gets a form from Yatm.Run
 * and acts on named controls with taps, pumped time and answered message boxes. It then asserts on
 * the form, the files under Yatm.Root or the saved settings; a second Run in the same test sees
 * what the first one saved.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace YATM.Tests
{
	public class OptionsTests
	{
		public OptionsTests()
		{
			Yatm.NewDevice();
		}

		[Fact]
		public void LoadAtStartupAsksThenPlacesOrRemovesTheShortcut()
		{
			string startup = Path.Combine(Yatm.Root, "Windows", "StartUp");
			string shortcut = Path.Combine(startup, "YaTM.lnk");
			Yatm.Run(f =>
			{
				CheckBox load = f.Get<CheckBox>("checkBoxSup");
				// Answering No to the confirmation leaves the box unchecked and writes no
				// shortcut.
				Assert.StartsWith("Are you sure?", Yatm.Message(() => Yatm.Tap(load), DialogResult.No));
				Assert.False(load.Checked);
				Assert.False(File.Exists(shortcut));

				Yatm.Message(() => Yatm.Tap(load), DialogResult.Yes);
				Assert.True(load.Checked);
				// With Yes the shortcut holds the program's path and AutoStart is saved as 1.
				Assert.Contains(typeof(YaTM).Assembly.Location, File.ReadAllText(shortcut));
				Assert.Equal(1, new Settaggi().Carica("AutoStart"));

				// Unchecking asks nothing: the shortcut is deleted and AutoStart goes back to 0.
				Yatm.Tap(load);
				Assert.False(File.Exists(shortcut));
				Assert.Equal(0, new Settaggi().Carica("AutoStart"));

				// a shortcut that cannot be written leaves the box unchecked
				Directory.CreateDirectory(shortcut);
				Yatm.Message(() => Yatm.Tap(load), DialogResult.Yes);
				Assert.False(load.Checked);
				Assert.Equal(0, new Settaggi().Carica("AutoStart"));
			});
		}

		[Fact]
		public void StartMinimizedHidesTheWindowUntilTheTrayIconIsTapped()
		{
			Yatm.Run(f => Yatm.Tap(f.Get<CheckBox>("checkBoxSM")));
			Assert.Equal(1, new Settaggi().Carica("StartMinimized"));
			// This second run starts with StartMinimized saved as 1, so the form begins hidden.
			Yatm.Run(f =>
			{
				Assert.False(f.Visible);
				Yatm.ClickTray();
				Yatm.Pump(1000);
				Assert.True(f.Visible);
			});
		}

		[Fact]
		public void ActiveTurnsCpuSamplingOffAndOn()
		{
			Yatm.Run(f =>
			{
				CheckBox active = f.Get<CheckBox>("checkBoxCL");
				NotifyIcon tray = f.Get<NotifyIcon>("ni");
				Graph cpu = f.Get<Graph>("graphCpu");
				Yatm.Tap(active);
				Assert.Null(f.Get<CpuUsage>("traceCpu"));
				Assert.False(f.Get<NumericUpDown>("nUD").Enabled);
				Assert.False(f.Get<CheckBox>("cbcputi").Enabled);
				// Turning sampling off replaces the tray icon object and leaves one icon showing
				// #101.
				Assert.NotSame(tray, f.Get<NotifyIcon>("ni"));
				Assert.Equal(new[] { "tray #101" }, Yatm.Tray());
				Assert.Equal(0, new Settaggi().Carica("ShowCpuLoadTY"));
				int points = Yatm.Points(cpu);
				// No new points over 2.2 seconds shows that sampling has stopped.
				Yatm.Pump(2200);
				Assert.Equal(points, Yatm.Points(cpu));

				Yatm.Tap(active);
				Assert.NotNull(f.Get<CpuUsage>("traceCpu"));
				Assert.True(f.Get<NumericUpDown>("nUD").Enabled);
				Yatm.Pump(2200);
				Assert.True(Yatm.Points(cpu) > points);
			});
		}

		[Fact]
		public void UpdateIntervalChangesHowOftenCpuUsageSamples()
		{
			Yatm.Run(f =>
			{
				NumericUpDown interval = f.Get<NumericUpDown>("nUD");
				f.Get<TabControl>("tabControl").SelectedIndex = 1;
				interval.Focus();
				// Five presses of the down arrow are expected to bring the interval to 500 ms.
				for (int i = 0; i < 5; i++)
					interval.DownButton();
				// the new value is taken when the box loses the focus
				f.Get<CheckBox>("checkBoxSM").Focus();
				Assert.Equal(500, f.Get<CpuUsage>("traceCpu").IntUpdate);
				Assert.Equal(500, new Settaggi().Carica("INTAGG"));
				Yatm.Pump(1200);
				int points = Yatm.Points(f.Get<Graph>("graphCpu"));
				Yatm.Pump(2000);
				// At 500 ms, 2000 ms gives about four samples; the range 3 to 5 allows for timer
				// drift.
				Assert.InRange(Yatm.Points(f.Get<Graph>("graphCpu")) - points, 3, 5);
			});
			// A fresh run reads the saved 500 back into the box.
			Yatm.Run(f => Assert.Equal(500m, f.Get<NumericUpDown>("nUD").Value));
		}

		[Fact]
		public void PowerButtonsShowThePressedImageAndAskTheDevice()
		{
			Yatm.Run(f =>
			{
				foreach (string[] b in new[] { new[] { "pictureBoxShutdown", "power off" }, new[] { "pictureBoxReset", "reset" } })
				{
					PictureBox button = f.Get<PictureBox>(b[0]);
					Image up = button.Image;
					MouseEventArgs at = new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0);
					Yatm.Raise(button, "OnMouseDown", at);
					Image down = button.Image;
					Assert.NotSame(up, down);
					// The click prints the power request instead of acting on the machine.
					Assert.Equal("device: " + b[1] + " requested; this machine keeps running\n",
						Yatm.Stdout(() => Yatm.Raise(button, "OnClick", EventArgs.Empty)));
					Yatm.Raise(button, "OnMouseUp", at);
					Assert.NotSame(down, button.Image);
				}
			});
		}

		[Fact]
		public void AboutOpensTheRegistrationThatRefusesBadCodes()
		{
			Yatm.Run(f =>
			{
				Yatm.Modal(() => Yatm.Tap(f.Get<Button>("buttonRegister")), dialog =>
				{
					Assert.Equal("YaTM v" + typeof(YaTM).Assembly.GetName().Version, dialog.Get<Label>("labelProgramma").Text);
					// Each pair is refused with the same message and the dialog stays open.
					foreach (string[] entry in new[] { new[] { "Someone", "12345" }, new[] { "", "1" }, new[] { "Someone", "12a" } })
					{
						dialog.Get<TextBox>("textBoxNome").Text = entry[0];
						dialog.Get<TextBox>("textBoxCodice").Text = entry[1];
						Assert.Equal("The name or the registration code is not valid.",
							Yatm.Message(() => Yatm.Tap(dialog.Get<Button>("buttonRegistra")), DialogResult.OK));
						Assert.True(dialog.Visible);
					}
					Yatm.Tap(dialog.Get<Button>("buttonChiudi"));
				}, close: false);
				// Escape, pressed on this display, closes it too
				Yatm.Modal(() => Yatm.Tap(f.Get<Button>("buttonRegister")), dialog => Yatm.Xdotool("key Escape"), close: false);
				// Neither way of closing stops the exit timer, and no name or code is saved.
				Assert.True(f.Get<Timer>("timer").Enabled);
			});
			Assert.Null(new Settaggi().Carica("RegName"));
			Assert.Null(new Settaggi().Carica("RegCode"));
		}

		[Fact]
		public void UnregisteredSaysPleaseRegisterThenExits()
		{
			string said = null;
			Yatm.Run(f =>
			{
				Timer timer = f.Get<Timer>("timer");
				Timer folks = f.Get<Timer>("timerFolks");
				Assert.True(timer.Enabled);
				// 300000 ms is the five minutes of the message and 10000 ms the ten seconds.
				Assert.Equal(300000, timer.Interval);
				Assert.Equal(10000, folks.Interval);
				// the five minutes and the ten seconds, shortened; the message is left open
				timer.Interval = 1000;
				folks.Interval = 300;
				// Polls every 100 ms for a modal form and keeps its text, since the message is
				// left open.
				Timer look = new Timer { Interval = 100 };
				look.Tick += (s, e) =>
				{
					Form message = Application.OpenForms.Cast<Form>().FirstOrDefault(o => o.Modal);
					if (message != null)
						said = message.Get<string>("msgbox_text");
				};
				look.Start();
			}, false);
			Assert.Equal("Please Register me. The unregistered version only run for 5 minutes.", said);
		}
	}
}
