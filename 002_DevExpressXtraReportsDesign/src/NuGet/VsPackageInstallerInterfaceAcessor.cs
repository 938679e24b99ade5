/*
 * Wraps a NuGet IVsPackageInstaller and forwards InstallPackage to it through the InterfaceAcessor
 * base. The call is looked up by method name and exact parameter types rather than made through
 * the interface directly.
 */
using System;
using DevExpress.Utils.Design;
using EnvDTE;
using NuGet.VisualStudio;

namespace DevExpress.XtraReports.Design.NuGet {
	class VsPackageInstallerInterfaceAcessor : InterfaceAcessor, IVsPackageInstaller {
		public VsPackageInstallerInterfaceAcessor(IVsPackageInstaller instance) : base(instance, typeof(IVsPackageInstaller).FullName) { }
		public void InstallPackage(string source, Project project, string packageId, string version, bool ignoreDependencies) {
			// These types select the overload and must stay in step with the argument array below.
			var parameterTypes = new Type[] { typeof(string), typeof(Project), typeof(string), typeof(string), typeof(bool) };
			InvokeMethod("InstallPackage", parameterTypes, new object[] { source, project, packageId, version, ignoreDependencies });
		}
	}
}
