// Stand-in for the vendor's report and report designer libraries: not the real one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using DevExpress.DataAccess.UI.Wizard;
using DevExpress.DataAccess.UI.Wizard.Views;
using DevExpress.DataAccess.Wizard.Services;
using DevExpress.DataAccess.Wizard.Views;
using DevExpress.Data.WizardFramework;
using DevExpress.Design.Entity;
using DevExpress.Entity.ProjectModel;
using DevExpress.LookAndFeel;
using DevExpress.Utils.IoC;
using DevExpress.XtraReports.UI;
using DevExpress.XtraReports.Wizards;

namespace DevExpress.XtraReports.UI {
	/// <summary>
	/// Imitates report classes and an end-user report designer: a form hosts a panel whose
	/// OpenReport builds a designer host around the report, registers the list-box toolbox, raises
	/// the loading and loaded events, fills the command strip from the root designer's verbs and
	/// lists the report for the property grid. Adding from the toolbox creates components through
	/// the host, and the data source command runs the wizard with parts registered in a container.
	/// </summary>
	public class XtraReport : Component {
		public object DataSource { get; set; }
	}
	public class XRControl : Component {
		public string Text { get; set; }
	}
	public class XRLabel : XRControl { }
	public class XRRichText : XRControl { }
	public class XRSubreport : XRControl {
		public XtraReport ReportSource { get; set; }
	}
	public interface IPropertyFilterService {
		void PreFilterEvents(IDictionary events, object component);
		void PreFilterProperties(IDictionary properties, object component);
	}
}

namespace DevExpress.XtraReports.Localization {
	public static class DesignSR {
		public const string Verb_Import = "Import";
	}
}

namespace DevExpress.XtraReports.UserDesigner {
	public enum ReportCommand { NewReport, NewReportWizard, OpenFile, SaveAll, SaveFileAs, ModelDesigner, Import, AddNewDataSource }
	public enum CommandVisibility { None, All }
	public interface IChartDesignerCustomizationService { }
	public class ChartDesignerCustomizationService : IChartDesignerCustomizationService { }
	public class DesignerLoadedEventArgs : EventArgs {
		public DesignerLoadedEventArgs(IDesignerHost designerHost) {
			DesignerHost = designerHost;
		}
		public IDesignerHost DesignerHost { get; }
	}
	public class XRDesignerVerb : DesignerVerb {
		public XRDesignerVerb(XRDesignPanel panel, string text, ReportCommand command, bool visible, bool enabled)
			: base(text, (sender, e) => panel.ExecCommand(command)) {
			Visible = visible;
			Enabled = enabled;
		}
	}
	public class XRDesignFormEx : Form {
		public XRDesignFormEx() {
			Text = "Report Designer";
			Size = new Size(960, 640);
			Controls.Add(DesignPanel);
		}
		public XRDesignPanel DesignPanel { get; } = new XRDesignPanel { Dock = DockStyle.Fill };
		public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
		protected override void OnLoad(EventArgs e) {
			Font = LookAndFeel.Font ?? Font;
			base.OnLoad(e);
		}
	}
	/// <summary>
	/// Commands and verbs on top, the toolbox on the left, the report's components in the middle
	/// and their properties on the right.
	/// </summary>
	public class XRDesignPanel : UserControl {
		readonly Dictionary<ReportCommand, CommandVisibility> visibility = new Dictionary<ReportCommand, CommandVisibility>();
		readonly ToolStrip commands = new ToolStrip();
		readonly ToolboxListBox toolbox = new ToolboxListBox { Dock = DockStyle.Left, Width = 160 };
		readonly ListBox components = new ListBox { Dock = DockStyle.Fill };
		readonly PropertyGrid propertyGrid = new PropertyGrid { Dock = DockStyle.Right, Width = 300 };
		DesignerHost host;
		public XRDesignPanel() {
			components.SelectedIndexChanged += (sender, e) => propertyGrid.SelectedObject = components.SelectedItem;
			toolbox.DoubleClick += (sender, e) => AddComponent(toolbox.SelectedItem as ToolboxItem);
			Controls.AddRange(new Control[] { components, propertyGrid, toolbox, commands });
		}
		public event EventHandler DesignerHostLoading;
		public event EventHandler<DesignerLoadedEventArgs> DesignerHostLoaded;
		public XtraReport Report { get; private set; }
		public void SetCommandVisibility(ReportCommand command, CommandVisibility commandVisibility) {
			visibility[command] = commandVisibility;
		}
		public CommandVisibility GetCommandVisibility(ReportCommand command) {
			return visibility.TryGetValue(command, out CommandVisibility commandVisibility) ? commandVisibility : CommandVisibility.All;
		}
		public void OpenReport(XtraReport report) {
			Report = report;
			host = new DesignerHost(report);
			toolbox.Items.Clear();
			foreach(Type type in new[] { typeof(XRLabel), typeof(XRSubreport), typeof(XRRichText) })
				toolbox.Items.Add(new ToolboxItem(type));
			host.AddService(typeof(IToolboxService), toolbox);
			DesignerHostLoading?.Invoke(host, EventArgs.Empty);
			DesignerHostLoaded?.Invoke(this, new DesignerLoadedEventArgs(host));
			commands.Items.Clear();
			foreach(DesignerVerb verb in host.GetDesigner(report).Verbs)
				if(verb.Visible)
					commands.Items.Add(verb.Text, null, (sender, e) => verb.Invoke()).Enabled = verb.Enabled;
			if(GetCommandVisibility(ReportCommand.AddNewDataSource) != CommandVisibility.None)
				commands.Items.Add("Add Data Source", null, (sender, e) => ExecCommand(ReportCommand.AddNewDataSource));
			components.Items.Clear();
			components.Items.Add(report);
			components.SelectedIndex = 0;
		}
		/// <summary>
		/// The stand-in runs only the data source wizard; other commands do nothing.
		/// </summary>
		public void ExecCommand(ReportCommand command) {
			if(command == ReportCommand.AddNewDataSource)
				RunDataSourceWizard();
		}
		void AddComponent(ToolboxItem item) {
			if(item == null)
				return;
			IComponent component = host.CreateComponent(typeof(XtraReport).Assembly.GetType(item.TypeName));
			components.Items.Add(component);
			components.SelectedItem = component;
		}
		/// <summary>
		/// The registered wizard customization service may change the wizard's parts and create the
		/// data source; otherwise the chosen connection or type becomes the report's data source.
		/// </summary>
		void RunDataSourceWizard() {
			var container = new IntegrityContainer();
			var storage = (IConnectionStorageService)host.GetService(typeof(IConnectionStorageService));
			container.RegisterInstance(storage);
			container.RegisterType<ISolutionTypesProvider, DTESolutionTypesProvider>();
			container.RegisterType<IListPageView, ListPageView>();
			container.RegisterType<IChooseObjectAssemblyPageView, ChooseObjectAssemblyPageView>();
			container.RegisterType<IChooseObjectTypePageView, ChooseObjectTypePageView>();
			container.RegisterType<IChooseEFContextPageView, ChooseEFContextPageView>();
			var service = (IWizardCustomizationService)host.GetService(typeof(IWizardCustomizationService));
			service?.CustomizeDataSourceWizard(new WizardCustomization<XtraReportModel>(container));
			// Without stored connections there is no database to choose: the object pages come first.
			Type startPage = storage?.GetConnections().Any() == true ? typeof(ChooseDataSourceTypePage<XtraReportModel>) : typeof(ChooseObjectAssemblyPage<XtraReportModel>);
			XtraReportModel model = WizardRunner.Run(container, startPage, new XtraReportModel(), "Data Source Wizard", null, FindForm());
			if(model == null)
				return;
			if(service == null || !service.TryCreateDataSource(model, out object dataSource, out string dataMember))
				dataSource = (object)model.DataConnection ?? model.ObjectType;
			Report.DataSource = dataSource;
			propertyGrid.Refresh();
		}
	}
	/// <summary>
	/// Activation, transactions, destroying components and type lookup throw NotSupportedException
	/// here, and Loading and InTransaction are fixed at false, whereas a host made by .NET's
	/// DesignSurface supports all of these.
	/// </summary>
	class DesignerHost : ServiceContainer, IDesignerHost {
		static Exception NotSupported => new NotSupportedException();
		readonly HostContainer container;
		readonly ReportDesigner designer = new ReportDesigner();
		public DesignerHost(XtraReport report) {
			container = new HostContainer(this);
			AddService(typeof(IDesignerHost), this);
			AddService(typeof(ITypeDescriptorFilterService), new PropertyFilter(this));
			container.Add(report, report.GetType().Name);
			designer.Initialize(report);
			RootComponent = report;
		}
		public IContainer Container => container;
		public IComponent RootComponent { get; }
		public string RootComponentClassName => RootComponent.GetType().FullName;
		public bool Loading => false;
		public bool InTransaction => false;
		public string TransactionDescription => null;
		/// <summary>
		/// Only the root report has a designer here, while .NET's DesignSurface gives each
		/// component it creates a designer of its own.
		/// </summary>
		public IDesigner GetDesigner(IComponent component) => component == RootComponent ? designer : null;
		public IComponent CreateComponent(Type componentClass) => CreateComponent(componentClass, componentClass.Name + container.Components.Count);
		public IComponent CreateComponent(Type componentClass, string name) {
			var component = (IComponent)Activator.CreateInstance(componentClass);
			container.Add(component, name);
			return component;
		}
		public event EventHandler Activated, Deactivated, LoadComplete, TransactionOpened, TransactionOpening;
		public event DesignerTransactionCloseEventHandler TransactionClosed, TransactionClosing;
		void IDesignerHost.Activate() => throw NotSupported;
		DesignerTransaction IDesignerHost.CreateTransaction() => throw NotSupported;
		DesignerTransaction IDesignerHost.CreateTransaction(string description) => throw NotSupported;
		void IDesignerHost.DestroyComponent(IComponent component) => throw NotSupported;
		Type IDesignerHost.GetType(string typeName) => throw NotSupported;
	}
	/// <summary>
	/// Sites of the report's components ask the designer host for services.
	/// </summary>
	class HostContainer : Container {
		readonly IServiceProvider host;
		public HostContainer(IServiceProvider host) {
			this.host = host;
		}
		protected override object GetService(Type service) => host.GetService(service) ?? base.GetService(service);
	}
	/// <summary>
	/// Hands the properties and events of every sited component to the registered property filter,
	/// afresh each time.
	/// </summary>
	class PropertyFilter : ITypeDescriptorFilterService {
		readonly IServiceProvider host;
		public PropertyFilter(IServiceProvider host) {
			this.host = host;
		}
		IPropertyFilterService Service => (IPropertyFilterService)host.GetService(typeof(IPropertyFilterService));
		public bool FilterAttributes(IComponent component, IDictionary attributes) => true;
		public bool FilterEvents(IComponent component, IDictionary events) {
			Service?.PreFilterEvents(events, component);
			return false;
		}
		public bool FilterProperties(IComponent component, IDictionary properties) {
			Service?.PreFilterProperties(properties, component);
			return false;
		}
	}
	class ReportDesigner : IDesigner {
		public IComponent Component { get; private set; }
		public DesignerVerbCollection Verbs { get; } = new DesignerVerbCollection();
		public void Initialize(IComponent component) => Component = component;
		public void DoDefaultAction() { }
		public void Dispose() { }
	}
	/// <summary>
	/// Apart from listing and removing items, every toolbox service member throws
	/// NotSupportedException here, though the IToolboxService contract expects them to add items,
	/// handle categories and track the selected item.
	/// </summary>
	class ToolboxListBox : ListBox, IToolboxService {
		static Exception NotSupported => new NotSupportedException();
		public ToolboxItemCollection GetToolboxItems() => new ToolboxItemCollection(Items.Cast<ToolboxItem>().ToArray());
		public void RemoveToolboxItem(ToolboxItem toolboxItem) => Items.Remove(toolboxItem);
		CategoryNameCollection IToolboxService.CategoryNames => throw NotSupported;
		string IToolboxService.SelectedCategory { get => throw NotSupported; set => throw NotSupported; }
		void IToolboxService.AddCreator(ToolboxItemCreatorCallback creator, string format) => throw NotSupported;
		void IToolboxService.AddCreator(ToolboxItemCreatorCallback creator, string format, IDesignerHost host) => throw NotSupported;
		void IToolboxService.AddLinkedToolboxItem(ToolboxItem toolboxItem, IDesignerHost host) => throw NotSupported;
		void IToolboxService.AddLinkedToolboxItem(ToolboxItem toolboxItem, string category, IDesignerHost host) => throw NotSupported;
		void IToolboxService.AddToolboxItem(ToolboxItem toolboxItem) => throw NotSupported;
		void IToolboxService.AddToolboxItem(ToolboxItem toolboxItem, string category) => throw NotSupported;
		ToolboxItem IToolboxService.DeserializeToolboxItem(object serializedObject) => throw NotSupported;
		ToolboxItem IToolboxService.DeserializeToolboxItem(object serializedObject, IDesignerHost host) => throw NotSupported;
		ToolboxItem IToolboxService.GetSelectedToolboxItem() => throw NotSupported;
		ToolboxItem IToolboxService.GetSelectedToolboxItem(IDesignerHost host) => throw NotSupported;
		ToolboxItemCollection IToolboxService.GetToolboxItems(IDesignerHost host) => throw NotSupported;
		ToolboxItemCollection IToolboxService.GetToolboxItems(string category) => throw NotSupported;
		ToolboxItemCollection IToolboxService.GetToolboxItems(string category, IDesignerHost host) => throw NotSupported;
		bool IToolboxService.IsSupported(object serializedObject, IDesignerHost host) => throw NotSupported;
		bool IToolboxService.IsSupported(object serializedObject, ICollection filterAttributes) => throw NotSupported;
		bool IToolboxService.IsToolboxItem(object serializedObject) => throw NotSupported;
		bool IToolboxService.IsToolboxItem(object serializedObject, IDesignerHost host) => throw NotSupported;
		void IToolboxService.Refresh() => throw NotSupported;
		void IToolboxService.RemoveCreator(string format) => throw NotSupported;
		void IToolboxService.RemoveCreator(string format, IDesignerHost host) => throw NotSupported;
		void IToolboxService.RemoveToolboxItem(ToolboxItem toolboxItem, string category) => throw NotSupported;
		void IToolboxService.SelectedToolboxItemUsed() => throw NotSupported;
		object IToolboxService.SerializeToolboxItem(ToolboxItem toolboxItem) => throw NotSupported;
		bool IToolboxService.SetCursor() => throw NotSupported;
		void IToolboxService.SetSelectedToolboxItem(ToolboxItem toolboxItem) => throw NotSupported;
	}
}
