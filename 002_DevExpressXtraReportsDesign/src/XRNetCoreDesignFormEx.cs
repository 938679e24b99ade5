/*
 * Report designer form opened from the IDE for .NET Core projects. The constructor hooks the
 * design panel's host loading and loaded events, applies the IDE look-and-feel and hides file
 * commands. While a designer host loads, the form registers .NET Core variants for connection
 * strings, SQL wizard settings, property filtering and connection storage. Once the host has
 * loaded, it removes the rich text toolbox item, preloads project types, installs the wizard
 * customization and adds an Import verb.
 */
using System;
using System.ComponentModel.Design;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DevExpress.Data.Entity;
using DevExpress.Data.Utils;
using DevExpress.DataAccess.Sql;
using DevExpress.DataAccess.Sql.DataProcessing;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.DataAccess.Wizard;
using DevExpress.Entity.ProjectModel;
using DevExpress.LookAndFeel.DesignService;
using DevExpress.XtraReports.Localization;
using DevExpress.XtraReports.UI;
using DevExpress.XtraReports.UserDesigner;
using DevExpress.XtraReports.Wizards;
using DevExpress.XtraReports.Wizards.Native;

namespace DevExpress.XtraReports.Design {
	class XRNetCoreDesignFormEx : XRDesignFormEx {
		readonly IServiceProvider serviceProvider;
		public XRNetCoreDesignFormEx(IServiceProvider serviceProvider) {
			this.serviceProvider = serviceProvider;
			DesignPanel.DesignerHostLoading += DesignPanel_DesignerHostLoading;
			DesignPanel.DesignerHostLoaded += DesignPanel_DesignerHostLoaded;
			if(serviceProvider != null) {
				ILookAndFeelService lookAndFeelService = new VSLookAndFeelService(serviceProvider);
				lookAndFeelService.InitializeRootLookAndFeel(this.LookAndFeel);
			}
			HideReportCommands();
			this.ShowInTaskbar = false;
		}
		public void ShowDialogWithMessageFilter() {
			var uiService = this.serviceProvider.GetService<IUIService>();
			// With no IUIService, the dialog opens without an owner window.
			IWin32Window dialogOwner = uiService != null ? uiService.GetDialogOwnerWindow() : null;
			// The filter raises Application.Idle for this form while the modal dialog runs. It is
			// removed before the using block disposes its timer.
			using(var messageFilter = new IdleEmulatorMessageFilter(this)) {
				Application.AddMessageFilter(messageFilter);
				ShowDialog(dialogOwner);
				Application.RemoveMessageFilter(messageFilter);
			}
		}
		protected override void Dispose(bool disposing) {
			if(disposing) {
				DesignPanel.DesignerHostLoading -= DesignPanel_DesignerHostLoading;
				DesignPanel.DesignerHostLoaded -= DesignPanel_DesignerHostLoaded;
			}
			base.Dispose(disposing);
		}
		void DesignPanel_DesignerHostLoading(object sender, EventArgs e) {
			// The sender is the host being loaded, so each handler call gives that host new
			// service instances.
			var designerHost = ((IServiceProvider)sender).GetService<IDesignerHost>();
			designerHost.AddService(typeof(IConnectionStringsProvider), new NetCoreConnectionStringsProvider(serviceProvider));
			designerHost.AddService(typeof(DevExpress.DataAccess.UI.Sql.ISqlWizardSettingsProvider), new SqlWizardSettingsProvider(GetSqlWizardSettings));
			// The settings provider keeps GetSqlWizardSettings as a delegate, while
			// DataSourceWizardSettings holds one settings object built now.
			designerHost.AddService(typeof(DataSourceWizardSettings), new DataSourceWizardSettings() {
				SqlWizardSettings = GetSqlWizardSettings()
			});
			designerHost.AddService(typeof(IChartDesignerCustomizationService), new ChartDesignerCustomizationService());
			designerHost.AddService(typeof(IPropertyFilterService), new NetCoreSubreportReportSourceCustomizationService());
			designerHost.AddService(typeof(DevExpress.DataAccess.Wizard.Services.IConnectionStorageService), new NetCoreConnectionStorageService(serviceProvider));
		}
		void DesignPanel_DesignerHostLoaded(object sender, DesignerLoadedEventArgs e) {
			var toolboxService = DevExpress.Data.Utils.ServiceProviderExtensions.GetService<IToolboxService>(e.DesignerHost);
			if(toolboxService == null)
				return;
			// XRRichText is found by its full type name and removed from the toolbox for this
			// designer.
			ToolboxItem xrRichTextToolboxItem = toolboxService.GetToolboxItems().Cast<ToolboxItem>().FirstOrDefault((item) => item.TypeName == typeof(XRRichText).FullName);
			if(xrRichTextToolboxItem != null)
				toolboxService.RemoveToolboxItem(xrRichTextToolboxItem);
			// Runs before NetCoreWizardCustomizationService is constructed, whose constructor
			// loads the project's output assembly by name.
			ForceLoadActiveProjectAssemblyIntoAppDomain();
			e.DesignerHost.AddService(typeof(IWizardCustomizationService), new NetCoreWizardCustomizationService(serviceProvider));
			var designer = e.DesignerHost.GetDesigner(DesignPanel.Report);
			designer.Verbs.Add(new XRDesignerVerb(DesignPanel, DesignSR.Verb_Import, XtraReports.UserDesigner.ReportCommand.Import, true, true)); 
		}
		void HideReportCommands() {
			// Each listed command gets CommandVisibility.None, which removes the new, wizard,
			// save, open and model designer entries.
			var commandsToHide = new ReportCommand[] {
				ReportCommand.NewReport,
				ReportCommand.NewReportWizard,
				ReportCommand.SaveAll,
				ReportCommand.SaveFileAs,
				ReportCommand.ModelDesigner,
				ReportCommand.OpenFile
			};
			foreach(var command in commandsToHide)
				DesignPanel.SetCommandVisibility(command, CommandVisibility.None);
		}
		/// <summary>
		/// Builds a fresh object on each call. It allows multiple queries and custom SQL, never
		/// saves credentials and offers only the six listed providers.
		/// </summary>
		static SqlWizardSettings GetSqlWizardSettings() {
			return new SqlWizardSettings() {
				MultiQueryWizard = true,
				EnableCustomSql = true,
				DatabaseCredentialsSavingBehavior = SensitiveInfoSavingBehavior.Never,
				AvailableDataProviders =
					SqlDataProviders.AsProvider |
					SqlDataProviders.OLEDB |
					SqlDataProviders.ODBC |
					SqlDataProviders.SqlServer |
					SqlDataProviders.MySql |
					SqlDataProviders.Firebird
			};
		}
		static void ForceLoadActiveProjectAssemblyIntoAppDomain() {
			try {
				// ToList forces full enumeration of what GetTypes returns; the list is discarded
				// and any exception is swallowed.
				new DevExpress.Design.Entity.DTESolutionTypesProvider().GetTypes().ToList();
			} catch { }
		}
	}
}
