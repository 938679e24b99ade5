// Stand-in for the vendor's data access and design-time helper libraries: not the real one.
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using DevExpress.Data.Entity;
using DevExpress.Data.Utils;
using DevExpress.DataAccess.Sql;
using DevExpress.DataAccess.Sql.DataProcessing;
using DevExpress.Entity.ProjectModel;
using EnvDTE;

namespace DevExpress.Data.Entity {
	public interface IConnectionStringInfo {
		string Name { get; }
		string ConnectionString { get; }
		string ProviderName { get; }
	}
	public interface IConnectionStringsProvider {
		IConnectionStringInfo[] GetConfigFileConnections();
	}
}

namespace DevExpress.Data.Utils {
	public static class ServiceProviderExtensions {
		public static T GetService<T>(this IServiceProvider provider) {
			return provider?.GetService(typeof(T)) is T service ? service : default(T);
		}
	}
}

namespace DevExpress.DataAccess.Sql {
	public interface IDataConnection { }
	public class SqlDataConnection : IDataConnection {
		public SqlDataConnection(string name, string connectionString) {
			Name = name;
			ConnectionString = connectionString;
		}
		public string Name { get; }
		public string ConnectionString { get; }
	}
	/// <summary>
	/// An empty class in this stub, unlike DevExpress's SqlDataSource, which is a component that
	/// holds its connection and its queries.
	/// </summary>
	public class SqlDataSource { }
	public enum SensitiveInfoSavingBehavior { Never }
	public class SqlWizardSettings {
		public bool MultiQueryWizard { get; set; }
		public bool EnableCustomSql { get; set; }
		public SensitiveInfoSavingBehavior DatabaseCredentialsSavingBehavior { get; set; }
		public SqlDataProviders AvailableDataProviders { get; set; }
	}
}

namespace DevExpress.DataAccess.Sql.DataProcessing {
	[Flags]
	public enum SqlDataProviders { AsProvider = 1, OLEDB = 2, ODBC = 4, SqlServer = 8, MySql = 16, Firebird = 32 }
}

namespace DevExpress.DataAccess.Native {
	public static class AppConfigHelper {
		/// <summary>
		/// Only a SQL Server entry (no provider or SqlClient's) whose string SqlClient reads gives a
		/// connection; any other entry gives null.
		/// </summary>
		public static SqlDataConnection CreateSqlConnection(SqlDataSource dataSource, IConnectionStringInfo info, bool fromConfigFile) {
			if(!string.IsNullOrEmpty(info.ProviderName) && info.ProviderName != "System.Data.SqlClient")
				return null;
			try {
				new SqlConnectionStringBuilder(info.ConnectionString);
			} catch(ArgumentException) {
				return null;
			}
			return new SqlDataConnection(info.Name, info.ConnectionString);
		}
	}
}

namespace DevExpress.DataAccess.Wizard {
	public class DataSourceWizardSettings {
		public SqlWizardSettings SqlWizardSettings { get; set; }
	}
}

namespace DevExpress.DataAccess.Wizard.Services {
	public interface IConnectionStorageService {
		bool CanSaveConnection { get; }
		bool Contains(string connectionName);
		IEnumerable<SqlDataConnection> GetConnections();
		void SaveConnection(string connectionName, IDataConnection connection, bool saveCredentials);
	}
	public interface IParameterService { }
}

namespace DevExpress.DataAccess.UI.Sql {
	public interface ISqlWizardSettingsProvider {
		SqlWizardSettings SqlWizardSettings { get; }
	}
}

namespace DevExpress.DataAccess.UI.Wizard {
	public class SqlWizardSettingsProvider : DevExpress.DataAccess.UI.Sql.ISqlWizardSettingsProvider {
		readonly Func<SqlWizardSettings> getSettings;
		public SqlWizardSettingsProvider(Func<SqlWizardSettings> getSettings) {
			this.getSettings = getSettings;
		}
		public SqlWizardSettings SqlWizardSettings => getSettings();
	}
}

namespace DevExpress.DataAccess.EntityFramework {
	public class BeforeLoadCustomAssemblyEventArgs : EventArgs {
		public bool AllowLoading { get; set; }
	}
	/// <summary>
	/// Only the static event is kept here, and nothing in this stub raises it; DevExpress's
	/// EFDataSource is a full data source component that loads an Entity Framework context.
	/// </summary>
	public class EFDataSource {
		public static event EventHandler<BeforeLoadCustomAssemblyEventArgs> BeforeLoadCustomAssemblyGlobal;
	}
}

namespace DevExpress.Entity.ProjectModel {
	public interface ISolutionTypesProvider {
		IEnumerable<Type> GetTypes();
	}
	public abstract class SolutionTypesProviderBase : ISolutionTypesProvider {
		public abstract IEnumerable<Type> GetTypes();
	}
	public class RuntimeSolutionTypesProvider : SolutionTypesProviderBase {
		readonly Func<IEnumerable<Type>> getTypes;
		public RuntimeSolutionTypesProvider(Func<IEnumerable<Type>> getTypes) {
			this.getTypes = getTypes;
		}
		public override IEnumerable<Type> GetTypes() => getTypes();
	}
}

namespace DevExpress.Design.Entity {
	/// <summary>
	/// Without Visual Studio's type service, the solution's types are the public types of the
	/// assemblies loaded in this process from outside the global assembly cache.
	/// </summary>
	public class DTESolutionTypesProvider : SolutionTypesProviderBase {
		public override IEnumerable<Type> GetTypes() {
			return AppDomain.CurrentDomain.GetAssemblies().Where(assembly => !assembly.IsDynamic && !assembly.GlobalAssemblyCache).SelectMany(assembly => assembly.GetExportedTypes());
		}
	}
}

namespace DevExpress.Utils.Design {
	public static class ProjectHelper {
		/// <summary>
		/// The active project is a web project when a Web.config stands beside its project file.
		/// </summary>
		public static bool IsWebProject(IServiceProvider serviceProvider) {
			var projects = ((_DTE)serviceProvider.GetService<DTE>())?.ActiveSolutionProjects as object[];
			var project = projects?.FirstOrDefault() as Project;
			return project != null && File.Exists(Path.Combine(Path.GetDirectoryName(project.FullName), "Web.config"));
		}
	}
	/// <summary>
	/// Calls the members of an interface that the instance implements, found by the interface's
	/// full name.
	/// </summary>
	public class InterfaceAcessor {
		readonly object instance;
		readonly Type interfaceType;
		public InterfaceAcessor(object instance, string interfaceName) {
			this.instance = instance;
			interfaceType = instance.GetType().GetInterface(interfaceName);
		}
		protected object InvokeMethod(string methodName, Type[] parameterTypes, object[] parameters) {
			try {
				return interfaceType.GetMethod(methodName, parameterTypes).Invoke(instance, parameters);
			} catch(TargetInvocationException e) {
				ExceptionDispatchInfo.Capture(e.InnerException).Throw();
				throw;
			}
		}
	}
}

namespace DevExpress.XtraReports.Native {
	public static class SystemHelper {
		/// <summary>
		/// The local packages folder is set by the NugetPackagesPath environment variable.
		/// </summary>
		public static string NugetPackagesPath => Environment.GetEnvironmentVariable("NugetPackagesPath") ?? string.Empty;
	}
	/// <summary>
	/// Writes to the "Reports" pane of Visual Studio's Output window, adding the pane if needed.
	/// </summary>
	public class DTEOutputService {
		const string PaneName = "Reports";
		readonly DTE dte;
		public DTEOutputService(DTE dte) {
			this.dte = dte;
		}
		public void OutputString(string text) {
			OutputWindowPanes panes = ((OutputWindow)dte.Windows.Item(Constants.vsWindowKindOutput).Object).OutputWindowPanes;
			OutputWindowPane pane;
			try {
				pane = panes.Item(PaneName);
			} catch(ArgumentException) {
				pane = panes.Add(PaneName);
			}
			pane.Activate();
			pane.OutputString(text + Environment.NewLine);
		}
	}
	public interface IReportStorageTool { }
	public interface IReportStorageToolInteractive { }
	public static class ReportStorageService {
		public static IReportStorageTool Tool { get; private set; }
		public static void RegisterTool(IReportStorageTool tool) => Tool = tool;
	}
	public static class ReportStorageServiceInteractive {
		public static IReportStorageToolInteractive Tool { get; private set; }
		public static void RegisterTool(IReportStorageToolInteractive tool) => Tool = tool;
	}
}
