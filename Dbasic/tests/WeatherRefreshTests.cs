using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using Stubs;
using Xunit;

namespace Dbasic.Tests
{
	/// <summary> runs the weather refresh the way Main does; the tests of one class never run at the same time </summary>
	public class WeatherRefreshTests
	{
		private const string Skin = @"\Program Files\Selrovel\rp5weather\Default\";
		private static readonly string[] PageValues = { "img1", "img2", "temperature", "dn", "day", "datetime", "falls", "cloud_cover", "wind", "swind" };

		static WeatherRefreshTests()
		{
			// Mono keeps HKEY_LOCAL_MACHINE in files under this folder, read at the registry's first use.
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "dbasic-tests-" + Guid.NewGuid().ToString("N")));
		}

		/// <summary> runs the program with config.txt beside it against a stand-in server holding the forecasts of
		/// folder, answers Yes (continue) to each dialog, and gives their captions and texts </summary>
		private static List<string> RunProgram(string folder)
		{
			ForecastServer server = new ForecastServer(0, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, folder));
			WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + server.Port + "/");
			List<string> dialogs = new List<string>();
			Timer answer = new Timer { Interval = 100 };
			answer.Tick += delegate
			{
				// Answering closes the dialog, which leaves Application.OpenForms: one a tick.
				if (Application.OpenForms.Count > 0)
				{
					Form dialog = Application.OpenForms[0];
					// Mono's message box keeps its text in this field.
					dialogs.Add(dialog.Text + ": " + dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dialog));
					dialog.DialogResult = DialogResult.Yes;
				}
			};
			answer.Start();
			try
			{
				new b4p(new string[0]);
			}
			finally
			{
				answer.Stop();
				server.Stop();
			}
			return dialogs;
		}

		private static object Value(string key, string name)
		{
			return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key).GetValue(name);
		}

		private static void AssertPages(params string[] pages)
		{
			for (int n = 0; n < pages.Length; n++)
			{
				foreach (string root in new[] { @"Software\Microsoft\CHome", @"Security\CHome\DefaultSettings" })
				{
					string[] values = new string[PageValues.Length];
					for (int i = 0; i < values.Length; i++) values[i] = (string)Value(root + @"\rp5weather\Page" + (n + 1), PageValues[i]);
					Assert.Equal(pages[n], string.Join("|", values));
				}
			}
		}

		[Fact]
		public void WritesTheFourPeriodsOfTheForecast()
		{
			Assert.Empty(RunProgram("forecasts"));
			AssertPages(
				Skin + "2d.png|" + Skin + "clear.png|-3 °C|День|Вторник|15 декабря|Без осадков|Переменная облачность|СЗ|4 м/с",
				Skin + "4n.png|" + Skin + "s2.png|-7 °C|Ночь|Среда|16 декабря|Снег|Значительная облачность|С|6 м/с",
				Skin + "1d.png|" + Skin + "d1.png|+2 °C|День|Среда|16 декабря|Дождь|Небольшая облачность|З|3 м/с",
				Skin + "4n.png|" + Skin + "ds3.png|+0 °C|Ночь|Четверг|17 декабря|Дождь со снегом|Пасмурная погода|ЮЗ|8 м/с");
			Assert.Matches(@"^Москва -3°C, СЗ 4 м/с \(\d\d:\d\d\)$", (string)Value(@"Software\Microsoft\CHome\rp5weather\CondensedPage", "PluginLabel"));
			Assert.Equal(1, Value(@"Software\Microsoft\CHome\rp5weather", "Updated"));
		}

		[Fact]
		public void PagesFollowTheBandsAndDateRulesOfSave()
		{
			// Hour 10 is day; cloud cover has other bands for the icon than for the text; a day below 10 loses its
			// leading zero, and a month of one digit is read too; drops choose the second icon's band.
			Assert.Empty(RunProgram("rules"));
			AssertPages(
				Skin + "1n.png|" + Skin + "d2.png|+12 °C|Ночь|Воскресенье|7 марта|Дождь|Ясно|В|2 м/с",
				Skin + "3d.png|" + Skin + "d3.png|-1 °C|День|Пятница|1 января|Дождь|Облачно с прояснениями|В|2 м/с",
				Skin + "3d.png|" + Skin + "ds2.png|+0 °C|День|Понедельник|8 марта|Дождь со снегом|Значительная облачность|В|2 м/с",
				Skin + "2n.png|" + Skin + "s1.png|+3 °C|Ночь|Суббота|2 января|Снег|Небольшая облачность|В|2 м/с");
		}

		[Fact]
		public void APointWithoutForecastShowsTheErrorAndLeavesUpdatedAtZero()
		{
			Assert.Equal(new[] { "Basic4ppc: An error occurred on sub __main_save.\r\n\r\nInput string was not in a correct format.\r\nContinue?" }, RunProgram("no-forecasts"));
			Assert.Equal(0, Value(@"Software\Microsoft\CHome\rp5weather", "Updated"));
		}
	}
}
