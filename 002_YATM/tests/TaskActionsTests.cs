/*
 * Exercises the task tab's buttons and filter on real processes. It covers Kill on two sleep
 * processes and on a second YaTM, and Activate on two X clients. It also covers the option that
 * lists only processes owning a window, which must still be set after a restart.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Xunit;
using YATM.ToolHelp;

namespace YATM.Tests
{
	public class TaskActionsTests
	{
		public TaskActionsTests()
		{
			Yatm.NewDevice();
		}

		[Fact]
		public void KillEndsTheSelectedTaskAndKeepsTheRowsInStep()
		{
			using (Yatm.Started first = new Yatm.Started("sleep", "300"))
			using (Yatm.Started second = new Yatm.Started("sleep", "301"))
			{
				Yatm.Run(f =>
				{
					Button kill = f.Get<Button>("buttonKill");
					// With no row selected, Kill must neither change the row count nor end a
					// process.
					int rows = f.listViewTasks.Items.Count;
					Yatm.Tap(kill);
					Assert.Equal(rows, f.listViewTasks.Items.Count);
					Assert.False(first.Process.HasExited);

					foreach (Yatm.Started sleep in new[] { first, second })
					{
						Yatm.Select(f, sleep.Id);
						Yatm.Tap(kill);
						Assert.True(sleep.Process.WaitForExit(5000));
						Assert.DoesNotContain(Yatm.Rows(f), r => r[1] == sleep.Id.ToString());
						// pl is the form's process array. After each kill, row i must still show
						// the pid of pl[i], so the list and the array stay aligned.
						ProcessEntry[] pl = f.Get<ProcessEntry[]>("pl");
						for (int i = 0; i < f.listViewTasks.Items.Count; i++)
							Assert.Equal(pl[i].ProcessID.ToString(), f.listViewTasks.Items[i].SubItems[1].Text);
					}
				});
			}
		}

		[Fact]
		public void KillOnYaTMItselfClosesYaTM()
		{
			// Selecting another YaTM's row and tapping Kill must hide this form, while the other
			// process keeps running.
			using (Yatm.Started other = new Yatm.Started("mono", typeof(YaTM).Assembly.Location))
			{
				Yatm.WaitForWindow("YaTM");
				Yatm.Run(f =>
				{
					Yatm.Select(f, other.Id);
					Yatm.Tap(f.Get<Button>("buttonKill"));
					Assert.False(f.Visible);
					Assert.False(other.Process.HasExited);
				});
			}
		}

		[DllImport("coredll.dll")]
		private static extern IntPtr GetActiveWindow();

		[Fact]
		public void ActivateBringsTheSelectedTasksWindowToTheFront()
		{
			using (Yatm.Started clock = new Yatm.Started("xclock"))
			using (Yatm.Started eyes = new Yatm.Started("xeyes"))
			{
				Yatm.WaitForWindow("xclock");
				Yatm.WaitForWindow("xeyes");
				Yatm.Run(f =>
				{
					// At first the active window belongs to this test process, which hosts the
					// form. Each Activate must then make the selected client's window active,
					// checked by the pid that owns it.
					Assert.Equal((uint)System.Diagnostics.Process.GetCurrentProcess().Id, Util.TrovaProcId(GetActiveWindow()));
					foreach (Yatm.Started other in new[] { clock, eyes })
					{
						Yatm.Select(f, other.Id);
						Yatm.Tap(f.Get<Button>("buttonActivate"));
						Assert.Equal((uint)other.Id, Util.TrovaProcId(GetActiveWindow()));
					}
				});
			}
		}

		[Fact]
		public void ListOnlyUserTasksKeepsProcessesThatOwnAWindowAndIsStored()
		{
			int own = System.Diagnostics.Process.GetCurrentProcess().Id;
			using (Yatm.Started sleep = new Yatm.Started("sleep", "300"))
			{
				Yatm.Run(f =>
				{
					CheckBox userTasks = f.Get<CheckBox>("checkBoxUT");
					// The first tap leaves only the test process listed and stores 1 under
					// OnlyUserTasks. The second tap lists sleep again. The third sets the filter
					// once more, so the next start reads it back checked.
					Yatm.Tap(userTasks);
					Assert.Equal(new[] { own.ToString() }, Yatm.Rows(f).Select(r => r[1]));
					Assert.Equal(1, new Settaggi().Carica("OnlyUserTasks"));
					Yatm.Tap(userTasks);
					Assert.Contains(Yatm.Rows(f), r => r[1] == sleep.Id.ToString());
					Yatm.Tap(userTasks);
				});
				Yatm.Run(f =>
				{
					Assert.True(f.Get<CheckBox>("checkBoxUT").Checked);
					Assert.Equal(new[] { own.ToString() }, Yatm.Rows(f).Select(r => r[1]));
				});
			}
		}
	}
}
