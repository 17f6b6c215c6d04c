/*
 * Service names built from a shared base string plus a per-service segment and a 4.0 suffix,
 * evaluated once when the type initializes, along with a fixed port number.
 */
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.Transport
{
	internal class ServiceNames
	{
		public static readonly string ClientServices = ProductStrings.WCFServiceNameBase + ".ClientServices.4.0";
		public static readonly string DataServices = ProductStrings.WCFServiceNameBase + ".DataServices.4.0";
		public static readonly string JobHostServices = ProductStrings.WCFServiceNameBase + ".JobHostServices.4.0";
		public static readonly string PeerServices = ProductStrings.WCFServiceNameBase + ".PeerServices.4.0";
		public static readonly string AgentServices = ProductStrings.WCFServiceNameBase + ".AgentServices.4.0";
		public static readonly string ControllerServices = ProductStrings.WCFServiceNameBase + ".ControllerServices.4.0";
		/// <summary>
		/// ServerServices has no service segment; only the version suffix is appended to the base.
		/// </summary>
		public static readonly string ServerServices = ProductStrings.WCFServiceNameBase + ".4.0";
		public static readonly string ApplicationIntegrationServices = ProductStrings.WCFServiceNameBase + ".ApplicationIntegrationServices.4.0";

		/// <summary>
		/// Because this is a const, its value is compiled into calling assemblies, so changing it
		/// requires them to be rebuilt.
		/// </summary>
		public const int PortNumber = 3760;
	}
}
