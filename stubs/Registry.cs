// Stand-in for the registry add-on library of the Dbasic run-time: the members that b4p.cs calls,
// over Microsoft.Win32's registry (which Mono keeps in files).
using Microsoft.Win32;

namespace Registry
{
	public class Registry
	{
		private RegistryKey root;

		/// <summary> picks the root by its handle, 0x80000002 for HKEY_LOCAL_MACHINE </summary>
		public void RootKey(uint handle)
		{
			root = RegistryKey.OpenBaseKey((RegistryHive)(int)handle, RegistryView.Default);
		}

		public void SetDWordValue(string key, string name, int value)
		{
			SetValue(key, name, value, RegistryValueKind.DWord);
		}

		public void SetStringValue(string key, string name, string value)
		{
			SetValue(key, name, value, RegistryValueKind.String);
		}

		/// <summary> opens the key, making it where it is missing, and writes the value </summary>
		private void SetValue(string key, string name, object value, RegistryValueKind kind)
		{
			using (RegistryKey k = root.CreateSubKey(key))
			{
				k.SetValue(name, value, kind);
			}
		}
	}
}
