/*
 * Decides whether the active IDE project can use the .NET Standard or ASP.NET Core paths by
 * reading its target framework. A service provider yields the EnvDTE automation object, which
 * yields the first active solution project, whose TargetFrameworkMoniker property is parsed into a
 * FrameworkName for identifier and version checks. A null provider, automation object, project
 * list or property value gives null or false instead of a framework.
 */
using System;
using System.Runtime.Versioning;
using EnvDTE;
using DevExpress.Data.Utils;
using DevExpress.XtraReports.UserDesigner;
using DevExpress.Utils.Design;

namespace DevExpress.XtraReports.Design {
	class ReportProjectHelper {
		public static Project GetActiveProject(DTE dte) {
			// ActiveSolutionProjects is typed as object, so a non-array result and an empty array
			// both end here as null; only the first selected project is ever used.
			object[] activeSolutionProjects = dte.ActiveSolutionProjects as object[];
			if (activeSolutionProjects == null || activeSolutionProjects.Length <= 0)
				return null;
			return activeSolutionProjects[0] as Project;
		}
		public static Project GetActiveProject(IServiceProvider serviceProvider) {
			var dte = serviceProvider.GetService<DTE>();
			if (dte == null)
				return null;
			return GetActiveProject(dte);
		}
		public static FrameworkName GetTargetFramework(Project project) {
			if (project == null)
				return null;
			var prop = project.Properties.Item("TargetFrameworkMoniker");
			if (prop == null || prop.Value == null)
				return null;
			// A moniker such as ".NETCoreApp,Version=v2.1" parses to Identifier ".NETCoreApp" and
			// Version 2.1.
			return new FrameworkName(prop.Value.ToString());
		}
		public static bool IsNetStandardOrAspNetCoreSupported(IServiceProvider serviceProvider) {
			if(serviceProvider == null) return false;
			var activeProject = GetActiveProject(serviceProvider);
			return IsNetStandardOrAspNetCoreSupported(activeProject);
		}
		static bool IsNetStandardOrAspNetCoreSupported(Project project) {
			FrameworkName framework = GetTargetFramework(project);
			// For ".NETFramework,Version=v4.7.2" the first test fails and the second passes its
			// version check, since 4.7.2 is at least 4.6.1, so the result rests on
			// IsAspNetCoreProject; a non-null framework implies a non-null project there.
			return IsNetStandardOrNetCoreAppSupported(framework) || 
				(framework != null && framework.Identifier == ".NETFramework" && framework.Version >= new Version(4, 6, 1) && IsAspNetCoreProject(project));
		}
		public static bool IsNetStandardOrNetCoreAppSupported(Project project) {
			FrameworkName framework = GetTargetFramework(project);
			return IsNetStandardOrNetCoreAppSupported(framework);
		}
		static bool IsNetStandardOrNetCoreAppSupported(FrameworkName targetFramework) {
			// ".NETStandard,Version=v1.6" gives false and ".NETCoreApp,Version=v3.1" gives true.
			return targetFramework != null && (targetFramework.Identifier == ".NETStandard" || IsNetCoreAppSupported(targetFramework)) && targetFramework.Version >= new Version(2, 0);
		}
		static bool IsNetCoreAppSupported(FrameworkName targetFramework) {
			return targetFramework.Identifier == ".NETCoreApp";
		}
		static bool IsAspNetCoreProject(Project project) {
			string projectUrl;
			return TryGetOptionalPropertyValue(project.Properties, "ProjectUrl", out projectUrl) && !string.IsNullOrEmpty(projectUrl);
		}
		static bool TryGetOptionalPropertyValue<T>(Properties properties, string name, out T value) {
			value = default(T);
			// An absent property falls through to false, and the first property with a matching
			// name decides the result.
			foreach(Property property in properties) {
				if(property.Name == name) {
					try {
						// A value that is not a T fails the cast and is reported as false with the
						// default value.
						value = (T) property.Value;
						return true;
					} catch {
						value = default(T);
						return false;
					}
				}
			}
			return false;
		}
	}
}
