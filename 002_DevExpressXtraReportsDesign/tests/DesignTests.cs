/*
 * Tests the design-time pieces against a Visual Studio object: the repx and report item wizards,
 * the modal designer and its services, the wizard customization, the connection storage and the
 * target-framework check. A test that opens a modal form first arms WhenOpen and then makes the
 * blocking call; the timer ticks inside the modal loop and drive the form from there. An assertion
 * failure inside a tick is stored in failure, the modal forms are closed so the call returns, and
 * Dispose rethrows it after cleanup. Tests run one at a time because they share
 * Application.OpenForms and the NugetPackagesPath environment variable.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using DevExpress.Data.Entity;
using DevExpress.DataAccess.Sql;
using DevExpress.DataAccess.UI.Sql;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.DataAccess.Wizard;
using DevExpress.DataAccess.Wizard.Services;
using DevExpress.DataAccess.Wizard.Views;
using DevExpress.Design.Entity;
using DevExpress.Entity.ProjectModel;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using DevExpress.XtraReports.Design.Wizard;
using DevExpress.XtraReports.UI;
using DevExpress.XtraReports.UserDesigner;
using DevExpress.XtraReports.Wizards;
using Microsoft.VisualStudio.TemplateWizard;
using Xunit;
using StandInVisualStudio = VisualStudio.StandIns.VisualStudio;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DevExpress.XtraReports.Design.Tests {
	/// <summary>
	/// The test assembly is the project's default output, so these two classes are the project
	/// reports that the inherited-report page and the type pages offer.
	/// </summary>
	public class SalesReport : XtraReport { }
	public class InvoiceReport : XtraReport { }
	/// <summary>
	/// A control that is not a subreport but also has a ReportSource property, so the test can show
	/// that the property is hidden on XRSubreport only.
	/// </summary>
	public class ReportSourceHolder : XRControl {
		public XtraReport ReportSource { get; set; }
	}

	/// <summary>
	/// Each test plays Visual Studio with an active project in a folder of its own; the project's
	/// output assembly is this one, which holds two report classes.
	/// </summary>
	public class DesignTests : IDisposable {
		/// <summary>
		/// xUnit creates a new instance for each test, so each test gets its own folder under the
		/// temp path.
		/// </summary>
		readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
		/// <summary>
		/// Only the first failure from a timer tick is kept, and Dispose rethrows it.
		/// </summary>
		Exception failure;

		StandInVisualStudio NewVisualStudio(string targetFrameworkMoniker, string projectUrl = null, string outputAssembly = null) {
			Directory.CreateDirectory(folder);
			string projectFile = Path.Combine(folder, "Project.csproj");
			// A minimal SDK-style project file; tests that install packages read this file back to
			// look for PackageReference lines.
			File.WriteAllText(projectFile, "<Project Sdk=\"Microsoft.NET.Sdk\" />");
			return new StandInVisualStudio(projectFile, targetFrameworkMoniker, projectUrl, outputAssembly ?? typeof(SalesReport).Assembly.Location);
		}
		/// <summary>
		/// Points NugetPackagesPath at a packages folder inside the test folder. With withPackage
		/// it also adds an empty DevExpress.Reporting.Core 18.1.3 package file, the version that
		/// the install tests expect.
		/// </summary>
		string PackagesFolder(bool withPackage) {
			string packages = Path.Combine(folder, "packages");
			Directory.CreateDirectory(packages);
			if(withPackage)
				File.WriteAllText(Path.Combine(packages, "DevExpress.Reporting.Core.18.1.3.nupkg"), "");
			Environment.SetEnvironmentVariable("NugetPackagesPath", packages);
			return packages;
		}
		/// <summary>
		/// Unlike the example program, it writes no item file and calls neither
		/// ShouldAddProjectItem nor RunFinished.
		/// </summary>
		void AddRepxItem(StandInVisualStudio visualStudio) {
			var wizard = new RepxTemplateWizard();
			wizard.RunStarted(visualStudio, new Dictionary<string, string> { { "$rootname$", "Report1.repx" } }, WizardRunKind.AsNewItem, new object[0]);
			wizard.ProjectItemFinishedGenerating(visualStudio.Project.ProjectItems.AddFromFile(Path.Combine(folder, "Report1.repx")));
		}
		/// <summary>
		/// Once an open form matches, runs the action on it from the modal loop. A failure closes the
		/// modal forms and fails the test.
		/// </summary>
		void WhenOpen(Func<Form, bool> match, Action<Form> action) {
			// A WinForms timer ticks on the UI thread through the message loop, which a modal
			// dialog keeps pumping; it polls every 100 ms until a visible form matches.
			var timer = new Timer { Interval = 100 };
			timer.Tick += (sender, e) => {
				Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(open => open.Visible && match(open));
				if(form == null)
					return;
				// Disposed before the action runs, because the action may open a nested modal form
				// whose loop would otherwise keep firing this tick.
				timer.Dispose();
				try {
					action(form);
				} catch(Exception exception) {
					failure = failure ?? exception;
					// ToList takes a snapshot, because closing forms changes OpenForms. Closing
					// the modal forms ends their ShowDialog calls, so the test does not hang after
					// a failure.
					foreach(Form modal in Application.OpenForms.Cast<Form>().Where(open => open.Modal).ToList())
						modal.Close();
				}
			};
			timer.Start();
		}
		static Func<Form, bool> IsWindow(string title) => form => form.Text == title;
		/// <summary>
		/// Depth-first: each child comes before its own descendants, so Find returns the first
		/// match in that order.
		/// </summary>
		static IEnumerable<Control> All(Control parent) => parent.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(All(child)));
		static T Find<T>(Control parent) => All(parent).OfType<T>().First();
		/// <summary>
		/// Takes the first button that is not Cancel, so it depends on the wizard adding its
		/// forward button ahead of the others.
		/// </summary>
		static Button NextButton(Form wizard) => All(wizard).OfType<Button>().First(button => button.Text != "Cancel");
		/// <summary>
		/// The report has a Site only once the designer has opened it, so this works only inside a
		/// WhenOpen action.
		/// </summary>
		static IDesignerHost Host(XtraReport report) => (IDesignerHost)report.Site.GetService(typeof(IDesignerHost));
		/// <summary>
		/// Forms are disposed, the variable is cleared and the folder is deleted before the stored
		/// failure is rethrown, so a failing test still cleans up.
		/// </summary>
		public void Dispose() {
			foreach(Form form in Application.OpenForms.Cast<Form>().ToList())
				form.Dispose();
			Environment.SetEnvironmentVariable("NugetPackagesPath", null);
			if(Directory.Exists(folder))
				Directory.Delete(folder, true);
			if(failure != null)
				ExceptionDispatchInfo.Capture(failure).Throw();
		}

		[Fact]
		public void RepxItemInstallsTheReportingPackageOfTheLocalFolder() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			PackagesFolder(true);
			AddRepxItem(visualStudio);
			Assert.Contains("<PackageReference Include=\"DevExpress.Reporting.Core\" Version=\"18.1.3\" />", File.ReadAllText(visualStudio.Project.FullName));
		}

		[Theory]
		[InlineData(false, false, false)]
		[InlineData(true, false, false)]
		[InlineData(true, true, true)]
		public void RepxItemInstallsNothingWithoutFolderOrPackageAndReportsAFailedInstall(bool folderSet, bool withPackage, bool installerFails) {
			var visualStudio = NewVisualStudio(".NETStandard,Version=v2.0");
			visualStudio.NuGetInstallerFails = installerFails;
			string packages = folderSet ? PackagesFolder(withPackage) : null;
			AddRepxItem(visualStudio);
			Assert.DoesNotContain("PackageReference", File.ReadAllText(visualStudio.Project.FullName));
			if(installerFails)
				Assert.StartsWith("source: " + packages + "\r\nversion: 18.1.3\r\n\r\nSystem.InvalidOperationException: Installing DevExpress.Reporting.Core 18.1.3 failed.", visualStudio.Output.ToString());
			else
				Assert.Equal("", visualStudio.Output.ToString());
		}

		[Fact]
		public void RepxItemIsRefusedForAnyOtherProject() {
			// .NET Framework 4.0 fails the target check, so the repx wizard must warn and cancel.
			var visualStudio = NewVisualStudio(".NETFramework,Version=v4.0");
			string message = null, icon = null;
			WhenOpen(IsWindow(RepxTemplateWizard.TemplateName), box => {
				// The message text and icon are read from the form's non-public fields by
				// reflection, so the test depends on those field names.
				message = (string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box);
				icon = box.GetType().GetField("alert_type", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box).ToString();
				box.Close();
			});
			// RunStarted blocks while the warning box is open; the tick captures its text and
			// closes it, and RunStarted then throws.
			Assert.Throws<WizardCancelledException>(() => new RepxTemplateWizard().RunStarted(visualStudio, new Dictionary<string, string>(), WizardRunKind.AsNewItem, new object[0]));
			Assert.Contains("Try using the 'DevExpress v18.1 Report Wizard (.NET Framework)' template instead.", message);
			Assert.Equal("Warning", icon);
		}

		[Fact]
		public void ReportWizardDerivesTheNewReportFromTheChosenProjectReport() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			string[] offered = null;
			// Chooses Inherited Report, moves to the next page, records the offered types sorted
			// by name (GetTypes gives no fixed order), picks InvoiceReport and finishes.
			WhenOpen(IsWindow("Report Wizard"), wizard => {
				var gallery = Find<GalleryControl>(wizard);
				gallery.SelectedItem = gallery.Items.Cast<GalleryItem>().Single(item => item.Caption == "Inherited Report");
				NextButton(wizard).PerformClick();
				var reports = Find<ListBox>(wizard);
				offered = reports.Items.Cast<Type>().Select(type => type.Name).OrderBy(name => name).ToArray();
				reports.SelectedItem = typeof(InvoiceReport);
				NextButton(wizard).PerformClick();
			});
			var replacements = new Dictionary<string, string> { { "$rootname$", "Report1" } };
			// ReportTemplateWizard is internal, so the test creates it from its assembly-qualified
			// name, as the example program does.
			var reportWizard = (IWizard)Activator.CreateInstance(Type.GetType("DevExpress.XtraReports.Design.ReportTemplateWizard, DevExpress.XtraReports.Design"));
			reportWizard.RunStarted(visualStudio, replacements, WizardRunKind.AsNewItem, new object[0]);
			Assert.Equal(new[] { "InvoiceReport", "SalesReport" }, offered);
			Assert.Equal(typeof(InvoiceReport).FullName, replacements["$basereporttype$"]);
		}

		[Fact]
		public void ReportWizardRunnerHandsTheCustomizationToItsCallbackAndCancelStopsTheItem() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			object pageView = null;
			// Cancel is clicked as soon as the wizard shows; the callback has already recorded
			// which view is registered for the inherited-report page.
			WhenOpen(IsWindow("Report Wizard"), wizard => All(wizard).OfType<Button>().Single(button => button.Text == "Cancel").PerformClick());
			Assert.Throws<WizardCancelledException>(() => new ReportTemplateWizardRunner().RunStarted(visualStudio, services => pageView = services.GetService(typeof(IInheritedReportPageView))));
			Assert.IsType<InheritedReportView>(pageView);
		}

		[Fact]
		public void DesignerOpensModallyOverVisualStudioWithTheNetCoreServicesAndCommands() {
			var visualStudio = NewVisualStudio(".NETStandard,Version=v2.0");
			var report = new XtraReport();
			// Every check runs inside the tick while the designer's modal loop is active; the form
			// is closed last so that ShowDesigner returns.
			WhenOpen(form => form is XRNetCoreDesignFormEx, form => {
				var designForm = (XRNetCoreDesignFormEx)form;
				IDesignerHost host = Host(report);
				Assert.Same(visualStudio.MainWindow, designForm.Owner);
				Assert.Same(Control.DefaultFont, designForm.LookAndFeel.Font);
				Assert.DoesNotContain(typeof(XRRichText).FullName, ((IToolboxService)host.GetService(typeof(IToolboxService))).GetToolboxItems().Cast<ToolboxItem>().Select(item => item.TypeName));
				Assert.Contains("Import", host.GetDesigner(report).Verbs.Cast<DesignerVerb>().Select(verb => verb.Text));
				// These six commands must be hidden in the designer.
				foreach(ReportCommand command in new[] { ReportCommand.NewReport, ReportCommand.NewReportWizard, ReportCommand.SaveAll, ReportCommand.SaveFileAs, ReportCommand.ModelDesigner, ReportCommand.OpenFile })
					Assert.Equal(CommandVisibility.None, designForm.DesignPanel.GetCommandVisibility(command));
				Assert.IsType<NetCoreConnectionStringsProvider>(host.GetService(typeof(IConnectionStringsProvider)));
				Assert.IsType<NetCoreConnectionStorageService>(host.GetService(typeof(IConnectionStorageService)));
				Assert.IsType<NetCoreSubreportReportSourceCustomizationService>(host.GetService(typeof(IPropertyFilterService)));
				Assert.IsType<ChartDesignerCustomizationService>(host.GetService(typeof(IChartDesignerCustomizationService)));
				Assert.IsType<NetCoreWizardCustomizationService>(host.GetService(typeof(IWizardCustomizationService)));
				Assert.True(((ISqlWizardSettingsProvider)host.GetService(typeof(ISqlWizardSettingsProvider))).SqlWizardSettings.EnableCustomSql);
				Assert.Equal(SensitiveInfoSavingBehavior.Never, ((DataSourceWizardSettings)host.GetService(typeof(DataSourceWizardSettings))).SqlWizardSettings.DatabaseCredentialsSavingBehavior);
				form.Close();
			});
			NetCoreReportDesigner.ShowDesigner(visualStudio, report);
		}

		[Fact]
		public void DesignerHidesTheReportSourceOfSubreportsOnly() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			var report = new XtraReport();
			WhenOpen(form => form is XRNetCoreDesignFormEx, form => {
				IDesignerHost host = Host(report);
				// CreateComponent sites the component in the host, so the property filter service
				// applies to it when TypeDescriptor reads its properties.
				Assert.False(TypeDescriptor.GetProperties(host.CreateComponent(typeof(XRSubreport)))["ReportSource"].IsBrowsable);
				Assert.True(TypeDescriptor.GetProperties(host.CreateComponent(typeof(ReportSourceHolder)))["ReportSource"].IsBrowsable);
				form.Close();
			});
			NetCoreReportDesigner.ShowDesigner(visualStudio, report);
		}

		[Fact]
		public void DataSourceWizardOfTheDesignerWarnsAndOffersTheProjectTypes() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			var report = new XtraReport();
			// The first LabelControl in the wizard must carry both the expected text and a warning
			// image.
			void AssertWarning(Form wizard, string message) {
				LabelControl warning = Find<LabelControl>(wizard);
				Assert.Equal(message, warning.Text);
				Assert.NotNull(warning.Appearance.Image);
			}
			WhenOpen(form => form is XRNetCoreDesignFormEx, form => {
				// Armed from inside the designer's tick, this timer then drives the data source
				// wizard during the modal loop that ExecCommand starts below; the designer closes
				// only after that wizard returns.
				WhenOpen(IsWindow("Data Source Wizard"), wizard => {
					Assert.IsType<NetCoreChooseObjectAssemblyPageView>(Find<IChooseObjectAssemblyPageView>(wizard));
					AssertWarning(wizard, "Not all assemblies can be present in the list because they target .NET Core.");
					// The assembly page must list exactly one assembly, this test assembly.
					Assert.Equal(new object[] { typeof(SalesReport).Assembly }, Find<ListBox>(wizard).Items.Cast<object>());
					NextButton(wizard).PerformClick();
					Assert.IsType<NetCoreChooseObjectTypePageView>(Find<IChooseObjectTypePageView>(wizard));
					AssertWarning(wizard, NetCoreChooseObjectTypePageView.Message);
					Find<ListBox>(wizard).SelectedItem = typeof(SalesReport);
					NextButton(wizard).PerformClick();
				});
				((XRNetCoreDesignFormEx)form).DesignPanel.ExecCommand(ReportCommand.AddNewDataSource);
				form.Close();
			});
			NetCoreReportDesigner.ShowDesigner(visualStudio, report);
		}

		/// <summary>
		/// Records each registration by its service or view type, so a later registration for the
		/// same type overwrites the earlier one. Resolve throws, so the test fails if the service
		/// resolves anything.
		/// </summary>
		class Customization : IWizardCustomization<XtraReportModel> {
			public readonly Dictionary<Type, object> Registered = new Dictionary<Type, object>();
			public void RegisterType<TService, TImplementation>() where TImplementation : TService => Registered[typeof(TService)] = typeof(TImplementation);
			public void RegisterPageView<TView, TImplementation>() where TImplementation : TView => Registered[typeof(TView)] = typeof(TImplementation);
			public void RegisterInstance<T>(T instance) => Registered[typeof(T)] = instance;
			public object Resolve(Type type) => throw new NotSupportedException();
		}

		/// <summary>
		/// A .NET Core project gets the EF context page view registered even though its output
		/// assembly, Missing.dll, does not exist; a .NET Framework project does not. Both get
		/// DTESolutionTypesProvider.
		/// </summary>
		[Theory]
		[InlineData(".NETCoreApp,Version=v2.1", "Missing.dll", true)]
		[InlineData(".NETFramework,Version=v4.6.1", null, false)]
		public void WizardCustomizationOffersProjectTypesOnlyFromTheLoadedAssemblyOfANetCoreProject(string targetFrameworkMoniker, string outputAssembly, bool netCorePages) {
			var customization = new Customization();
			new NetCoreWizardCustomizationService(NewVisualStudio(targetFrameworkMoniker, "http://localhost/", outputAssembly)).CustomizeReportWizard(customization);
			Assert.Equal(typeof(DTESolutionTypesProvider), customization.Registered[typeof(ISolutionTypesProvider)]);
			Assert.Equal(netCorePages, customization.Registered.ContainsKey(typeof(IChooseEFContextPageView)));
		}

		[Fact]
		public void ConnectionStorageListsTheConfigFilesSqlConnectionsAfreshAndRefusesToSave() {
			var visualStudio = NewVisualStudio(".NETCoreApp,Version=v2.1");
			// Overwrites App.config each time, replacing all earlier entries.
			void WriteConfig(params string[] entries) => File.WriteAllText(Path.Combine(folder, "App.config"), "<configuration><connectionStrings>" + string.Concat(entries) + "</connectionStrings></configuration>");
			// A SqlClient entry, a SQLite entry and an entry with no provider; only Northwind and
			// Sales are expected to be listed, while Cache is not.
			WriteConfig("<add name=\"Northwind\" connectionString=\"Data Source=localhost;Initial Catalog=Northwind\" providerName=\"System.Data.SqlClient\" />",
				"<add name=\"Cache\" connectionString=\"Data Source=cache.db\" providerName=\"System.Data.SQLite\" />",
				"<add name=\"Sales\" connectionString=\"Server=127.0.0.1;Database=Sales\" />");
			var storage = new NetCoreConnectionStorageService(visualStudio);
			Assert.Equal(new[] { "Northwind", "Sales" }, storage.GetConnections().Select(connection => connection.Name));
			Assert.False(storage.Contains("Cache"));
			// Rewritten after the storage was created; finding Orders shows that the file is read
			// again on each call.
			WriteConfig("<add name=\"Orders\" connectionString=\"Server=127.0.0.1;Database=Orders\" />");
			Assert.True(storage.Contains("Orders"));
			Assert.False(storage.CanSaveConnection);
			// Single works because the rewritten file holds only Orders; saving must still throw
			// NotSupportedException.
			Assert.Throws<NotSupportedException>(() => storage.SaveConnection("Orders", storage.GetConnections().Single(), false));
		}

		/// <summary>
		/// .NET Standard 2.0 and .NET Core App 2.0 pass without a URL, while .NET Core App 1.1
		/// fails. .NET Framework passes only from 4.6.1 and only with a non-empty project URL; an
		/// empty string fails just as null does.
		/// </summary>
		[Theory]
		[InlineData(".NETStandard,Version=v2.0", null, true)]
		[InlineData(".NETCoreApp,Version=v2.0", null, true)]
		[InlineData(".NETCoreApp,Version=v1.1", null, false)]
		[InlineData(".NETFramework,Version=v4.6.1", "http://localhost:5000/", true)]
		[InlineData(".NETFramework,Version=v4.6.1", "", false)]
		[InlineData(".NETFramework,Version=v4.6.1", null, false)]
		[InlineData(".NETFramework,Version=v4.6", "http://localhost:5000/", false)]
		public void ReportItemsNeedNetStandardOrNetCoreAppFrom20OrNetFrameworkFrom461WithAProjectUrl(string targetFrameworkMoniker, string projectUrl, bool supported) {
			Assert.Equal(supported, ReportProjectHelper.IsNetStandardOrAspNetCoreSupported(NewVisualStudio(targetFrameworkMoniker, projectUrl)));
		}
	}
}
