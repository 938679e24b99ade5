// Stand-in for Visual Studio's NuGet installer interface: not the real one.
using EnvDTE;

namespace NuGet.VisualStudio {
	public interface IVsPackageInstaller {
		void InstallPackage(string source, Project project, string packageId, string version, bool ignoreDependencies);
	}
}
