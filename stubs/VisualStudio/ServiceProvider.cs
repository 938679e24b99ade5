// Stand-in for Visual Studio's Shell ServiceProvider: not the real one.
using System;
using System.Runtime.InteropServices;

namespace Microsoft.VisualStudio.Shell {
	/// <summary>
	/// Asks the OLE provider for the type's GUID as an IUnknown and returns that COM object, or
	/// null.
	/// </summary>
	public class ServiceProvider : System.IServiceProvider {
		static Guid IUnknown = new Guid("00000000-0000-0000-C000-000000000046");
		readonly OLE.Interop.IServiceProvider serviceProvider;
		public ServiceProvider(OLE.Interop.IServiceProvider serviceProvider) {
			this.serviceProvider = serviceProvider;
		}
		public object GetService(Type serviceType) {
			Guid service = serviceType.GUID, riid = IUnknown;
			if(serviceProvider.QueryService(ref service, ref riid, out IntPtr unknown) != 0 || unknown == IntPtr.Zero)
				return null;
			try {
				return Marshal.GetObjectForIUnknown(unknown);
			} finally {
				Marshal.Release(unknown);
			}
		}
	}
}
