/*
 * Checks that Settaggi values outlive the instance that stored them, and that CpuUsage keeps and
 * stores only update intervals from 200 to 5000 ms. Each test starts on a fresh device made by
 * Yatm.NewDevice.
 */
using Xunit;
using YATM.Win32;

namespace YATM.Tests
{
	public class SettingsTests
	{
		public SettingsTests()
		{
			Yatm.NewDevice();
		}

		[Fact]
		public void AValueOfUnknownKindTakesTheKindOfItsValueAndOutlivesTheKey()
		{
			using (Settaggi s = new Settaggi())
			{
				Assert.True(s.Salva("number", 1500, RegistryValueKind.Unknown));
				Assert.True(s.Salva("text", "abc", RegistryValueKind.Unknown));
				Assert.True(s.Salva("flag", true, RegistryValueKind.DWord));
				Assert.Null(s.Carica("missing"));
			}
			// A second instance reads back what the first stored. The bool saved as DWord reads
			// back as the number 1.
			using (Settaggi s = new Settaggi())
			{
				Assert.Equal(1500, s.Carica("number"));
				Assert.Equal("abc", s.Carica("text"));
				Assert.Equal(1, s.Carica("flag"));
			}
		}

		[Fact]
		public void AnUpdateIntervalOutside200To5000MsIsIgnored()
		{
			Yatm.Run(f =>
			{
				CpuUsage cpu = f.Get<CpuUsage>("traceCpu");
				cpu.IntUpdate = 100;
				cpu.IntUpdate = 5001;
				Assert.Equal(1000, cpu.IntUpdate);
				cpu.IntUpdate = 5000;
				Assert.Equal(5000, new Settaggi().Carica("INTAGG"));
			});
		}
	}
}
