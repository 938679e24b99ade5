/*
 * Exposes the connection strings that NetCoreConnectionStringsProvider reads from configuration
 * files as read-only SQL connections for the data access wizards. Each call to Contains or
 * GetConnections rebuilds the name-to-connection dictionary from the current entries, so nothing
 * is cached. Saving is refused: CanSaveConnection reports false and SaveConnection throws.
 */
using System;
using System.Collections.Generic;
using DevExpress.Data.Entity;
using DevExpress.DataAccess.Native;
using DevExpress.DataAccess.Sql;
using DevExpress.DataAccess.Wizard.Model;
using DevExpress.DataAccess.Wizard.Services;

namespace DevExpress.XtraReports.Design {
	class NetCoreConnectionStorageService : IConnectionStorageService {
		NetCoreConnectionStringsProvider connectionStringsProvider;
		public NetCoreConnectionStorageService(IServiceProvider serviceProvider) {
			this.connectionStringsProvider = new NetCoreConnectionStringsProvider(serviceProvider);
		}
		public bool CanSaveConnection { get { return false; } }
		public bool Contains(string connectionName) {
			return GetConnections(connectionStringsProvider.GetConfigFileConnections()).ContainsKey(connectionName);
		}
		public IEnumerable<SqlDataConnection> GetConnections() {
			return GetConnections(connectionStringsProvider.GetConfigFileConnections()).Values;
		}
		public void SaveConnection(string connectionName, IDataConnection connection, bool saveCredentials) {
			throw new NotSupportedException();
		}
		/// <summary>
		/// Entries for which AppConfigHelper returns null are skipped. Dictionary.Add throws
		/// ArgumentException if two entries share a name.
		/// </summary>
		Dictionary<string, SqlDataConnection> GetConnections(IConnectionStringInfo[] collection) {
			var result = new Dictionary<string, SqlDataConnection>(collection.Length);
			foreach(var item in collection) {
				var connection = AppConfigHelper.CreateSqlConnection((SqlDataSource)null, item, true);
				if(connection != null)
					result.Add(item.Name, connection);
			}
			return result;
		}
	}
}
