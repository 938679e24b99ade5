/*
 * Gives the data wizards the connection strings listed in the active project's configuration file.
 * The file is read from disk on every call, so edits show up at once. GetConfigFileConnections
 * finds the active project through ReportProjectHelper, looks beside its project file for
 * App.config and then Web.config, and turns each add element under connectionStrings into a
 * ConnectionStringInfo whose properties are set once in its constructor.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DevExpress.Data.Entity;

namespace DevExpress.XtraReports.Design {
	/// <summary>
	/// Reads the connectionStrings of the active project's App.config, or else its Web.config,
	/// afresh on each call. No project or no config file gives no connections.
	/// </summary>
	class NetCoreConnectionStringsProvider : IConnectionStringsProvider {
		readonly IServiceProvider serviceProvider;
		public NetCoreConnectionStringsProvider(IServiceProvider serviceProvider) {
			this.serviceProvider = serviceProvider;
		}
		public IConnectionStringInfo[] GetConfigFileConnections() {
			var project = ReportProjectHelper.GetActiveProject(serviceProvider);
			string folder = project != null ? Path.GetDirectoryName(project.FullName) : null;
			// App.config wins when both files exist, because FirstOrDefault stops at the first
			// name whose file exists; with neither file, configFile stays null.
			string configFile = folder == null ? null : new[] { "App.config", "Web.config" }.Select(name => Path.Combine(folder, name)).FirstOrDefault(File.Exists);
			// Only a connectionStrings element directly under the root counts; a file without one
			// gives an empty array, as does no project at all.
			XElement connectionStrings = configFile == null ? null : XDocument.Load(configFile).Root.Element("connectionStrings");
			if(connectionStrings == null)
				return new IConnectionStringInfo[0];
			// Casting an absent attribute to string gives null, so an add element without
			// providerName yields an info whose ProviderName is null; entries keep their file
			// order.
			return connectionStrings.Elements("add").Select(add => new ConnectionStringInfo((string)add.Attribute("name"), (string)add.Attribute("connectionString"), (string)add.Attribute("providerName"))).ToArray();
		}
		class ConnectionStringInfo : IConnectionStringInfo {
			public ConnectionStringInfo(string name, string connectionString, string providerName) {
				Name = name;
				ConnectionString = connectionString;
				ProviderName = providerName;
			}
			public string Name { get; private set; }
			public string ConnectionString { get; private set; }
			public string ProviderName { get; private set; }
		}
	}
}
