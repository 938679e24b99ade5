// Stand-in for Visual Studio as its wizards and designers see it (DTE, services, NuGet installer): not the real one.
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Xml.Linq;
using EnvDTE;
using Microsoft.VisualStudio.ComponentModelHost;
using NuGet.VisualStudio;

namespace VisualStudio.StandIns {
	/// <summary>
	/// Visual Studio with one active project: the OLE service provider it hands wizards as
	/// automationObject, and a System.IServiceProvider. The Output window's text goes to Output.
	/// </summary>
	public class VisualStudio : Microsoft.VisualStudio.OLE.Interop.IServiceProvider, IServiceProvider {
		readonly Dictionary<Type, object> services = new Dictionary<Type, object>();
		Form mainWindow;
		public DTE DTE { get; }
		public Project Project { get; }
		public StringBuilder Output { get; } = new StringBuilder();
		public bool NuGetInstallerFails { get; set; }

		public VisualStudio(string projectFile, string targetFrameworkMoniker, string projectUrl, string outputAssembly) {
			var properties = new Dictionary<string, object> {
				{ "TargetFrameworkMoniker", targetFrameworkMoniker },
				{ "OutputFileName", Path.GetFileName(outputAssembly) },
			};
			if(projectUrl != null)
				properties.Add("ProjectUrl", projectUrl);
			var items = Automation.Create<ProjectItems>((member, args) => member == "AddFromFile" ? ProjectItem() : null);
			Project = Automation.Create<Project>((member, args) => member switch {
				"get_FullName" => Path.GetFullPath(projectFile),
				"get_Properties" => PropertiesOf(properties),
				"get_ProjectItems" => items,
				_ => null
			});
			var panes = new Dictionary<string, OutputWindowPane>();
			var outputWindowPanes = Automation.Create<OutputWindowPanes>((member, args) => member switch {
				"Item" => panes.TryGetValue((string)args[0], out var found) ? found : throw new ArgumentException("No pane " + args[0]),
				"Add" => panes[(string)args[0]] = OutputPane(),
				_ => null
			});
			var outputWindow = Automation.Create<OutputWindow>((member, args) => member == "get_OutputWindowPanes" ? outputWindowPanes : null);
			DTE = Automation.Create<DTE>((member, args) => member switch {
				"get_ActiveSolutionProjects" => new object[] { Project },
				"get_Windows" => Automation.Create<Windows>((windowsMember, windowsArgs) => windowsMember == "Item" && (string)windowsArgs[0] == Constants.vsWindowKindOutput ?
					Automation.Create<Window>((windowMember, windowArgs) => windowMember == "get_Object" ? outputWindow : null) : null),
				_ => null
			}, typeof(_DTE));
			var exports = new CompositionContainer();
			exports.ComposeExportedValue<IVsPackageInstaller>(new PackageInstaller(this));
			services[typeof(DTE)] = DTE;
			services[typeof(SComponentModel)] = Automation.Create<IComponentModel>((member, args) => member == "get_DefaultExportProvider" ? exports : null);
			services[typeof(IUIService)] = Automation.Create<IUIService>((member, args) => member switch {
				"GetDialogOwnerWindow" => MainWindow,
				"get_Styles" => new System.Collections.Hashtable { { "DialogFont", Control.DefaultFont } },
				_ => null
			});
		}
		/// <summary>
		/// Visual Studio's own window, shown the first time a dialog needs an owner.
		/// </summary>
		public Form MainWindow {
			get {
				if(mainWindow == null) {
					mainWindow = new Form { Text = "Visual Studio", Width = 1024, Height = 720 };
					mainWindow.Show();
				}
				return mainWindow;
			}
		}
		ProjectItem ProjectItem() => Automation.Create<ProjectItem>((member, args) => member switch {
			"get_ContainingProject" => Project,
			"get_DTE" => DTE,
			_ => null
		});
		Properties PropertiesOf(Dictionary<string, object> values) {
			Property PropertyOf(string name) => Automation.Create<Property>((member, args) => member switch {
				"get_Name" => name,
				"get_Value" => values[name],
				_ => null
			});
			return Automation.Create<Properties>((member, args) => member switch {
				"Item" => values.ContainsKey((string)args[0]) ? PropertyOf((string)args[0]) : throw new ArgumentException("No property " + args[0]),
				"GetEnumerator" => values.Keys.Select(PropertyOf).ToList().GetEnumerator(),
				_ => null
			});
		}
		OutputWindowPane OutputPane() => Automation.Create<OutputWindowPane>((member, args) => member switch {
			"OutputString" => Output.Append((string)args[0]),
			"Activate" => Output,
			_ => null
		});
		public object GetService(Type serviceType) {
			return services.TryGetValue(serviceType, out object service) ? service : null;
		}
		/// <summary>
		/// Finds the service by its type's GUID and hands out its IUnknown, as COM does.
		/// </summary>
		public int QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject) {
			Guid wanted = guidService;
			object service = services.FirstOrDefault(pair => pair.Key.GUID == wanted).Value;
			ppvObject = service == null || wanted == Guid.Empty ? IntPtr.Zero : Marshal.GetIUnknownForObject(service);
			return ppvObject == IntPtr.Zero ? unchecked((int)0x80004002) : 0;
		}

		/// <summary>
		/// Installs a package from a local folder into the project by adding its PackageReference
		/// to the project file. Fails when Visual Studio's NuGetInstallerFails is set.
		/// </summary>
		public class PackageInstaller : IVsPackageInstaller {
			readonly VisualStudio visualStudio;
			public PackageInstaller(VisualStudio visualStudio) {
				this.visualStudio = visualStudio;
			}
			public void InstallPackage(string source, Project project, string packageId, string version, bool ignoreDependencies) {
				if(visualStudio.NuGetInstallerFails)
					throw new InvalidOperationException(string.Format("Installing {0} {1} failed.", packageId, version));
				if(!File.Exists(Path.Combine(source, packageId + "." + version + ".nupkg")))
					throw new InvalidOperationException(string.Format("Unable to find package {0} {1} in {2}.", packageId, version, source));
				XDocument projectFile = XDocument.Load(project.FullName);
				projectFile.Root.Add(new XElement("ItemGroup", new XElement("PackageReference", new XAttribute("Include", packageId), new XAttribute("Version", version))));
				projectFile.Save(project.FullName);
			}
		}
	}

	/// <summary>
	/// A COM object of Visual Studio's: each call goes to answer with the member's name and
	/// arguments; a member it does not answer (null) throws NotImplementedException.
	/// </summary>
	class Automation : RealProxy, System.Runtime.Remoting.IRemotingTypeInfo {
		readonly Type[] types;
		readonly Func<string, object[], object> answer;
		Automation(Type[] types, Func<string, object[], object> answer) : base(typeof(MarshalByRefObject)) {
			this.types = types;
			this.answer = answer;
		}
		/// <summary>
		/// The object can be cast to T and to the other interfaces given, as COM's QueryInterface allows.
		/// </summary>
		public static T Create<T>(Func<string, object[], object> answer, params Type[] otherInterfaces) {
			return (T)new Automation(otherInterfaces.Concat(new[] { typeof(T) }).ToArray(), answer).GetTransparentProxy();
		}
		public string TypeName { get; set; }
		public bool CanCastTo(Type fromType, object o) {
			return types.Any(fromType.IsAssignableFrom);
		}
		public override IMessage Invoke(IMessage message) {
			var call = (IMethodCallMessage)message;
			try {
				object result = answer(call.MethodName, call.Args);
				if(result == null)
					throw new NotImplementedException(types.Last().Name + "." + call.MethodName);
				return new ReturnMessage(((System.Reflection.MethodInfo)call.MethodBase).ReturnType == typeof(void) ? null : result, null, 0, call.LogicalCallContext, call);
			} catch(Exception e) {
				return new ReturnMessage(e, call);
			}
		}
	}
}
