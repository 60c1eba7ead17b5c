using System;

namespace Telsano.BaseData
{
	/// <summary>
	/// Reads and writes the application settings file through XmlFileStore.
	/// </summary>
	public sealed class SettingsStore
	{
		private XmlFileStore store;

		public SettingsStore(Type type, string fileName)
		{
			store = new XmlFileStore(type, fileName);
		}

		/// <summary>
		/// null when the file is missing or cannot be read.
		/// </summary>
		public object GetAppSetting()
		{
			return store.Load();
		}

		public bool SaveAppSetting(object settings)
		{
			return store.Save(settings);
		}
	}
}
