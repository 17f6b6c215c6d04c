using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;
using JetBrains.Annotations;

namespace RenroTia.adTempus.Transport {
   /// <summary>
   /// Holds properties describing the current session
   /// </summary>
   [DataContract]
   [Serializable]
   public sealed class SessionProperties {
      /// <summary>
      /// Unique ID of the session
      /// </summary>
      [DataMember]
      public Guid InstanceID { get; set; }

      /// <summary>
      /// The name of the user
      /// </summary>
      [DataMember]
      public string ClientName { get; set; }

      /// <summary>
      /// The user's domain
      /// </summary>
      [DataMember]
      public string ClientDomain { get; set; }

      /// <summary>
      /// The host computer
      /// </summary>
      [DataMember]
      public string HostComputer { get; set; }

      /// <summary>
      /// The server instance name
      /// </summary>
      [DataMember]
      public string InstanceName { get; set; }

      /// <summary>
      /// Time zone of the server
      /// </summary>
      [DataMember]
      public string TimeZoneInfo { get; set; }

      /// <summary>
      /// The database type
      /// </summary>
      [DataMember]
      public DatabaseType DatabaseType { get; set; }

      /// <summary>
      /// Database description
      /// </summary>
      [DataMember]
      public string DatabaseDescription { get; set; }

      /// <summary>
      /// Indicates whether the database is local.
      /// </summary>
      [DataMember]
      public bool DatabaseIsLocal { get; set; }

      /// <summary>
      /// Server version
      /// </summary>
      [DataMember]
      public string ServerVersion { get; set; }

      /// <summary>
      /// Server edition level
      /// </summary>
      [DataMember]
      public int ServerEditionLevel { get; set; }

      /// <summary>
      /// Server edition name.
      /// </summary>
      [DataMember]
      public string ServerEditionName { get; set; }

      /// <summary>
      /// Product version
      /// </summary>
      [DataMember]
      public string ProductVersion { get; set; }

      /// <summary>
      /// Gets/sets the feature level
      /// </summary>
      [DataMember]
      public int FeatureLevel { get; set; }

      /// <summary>
      /// Latest released server version
      /// </summary>
      [DataMember]
      public string LatestServerVersion { get; set; }

      /// <summary>
      /// Latest released client version of this console
      /// </summary>
      [DataMember]
      [CanBeNull]
      public string CurrentConsoleVersion { get; set; }

      /// <summary>
      /// The minimum client version required
      /// </summary>
      [DataMember]
      public string MinimumClientVersion { get; set; }

      /// <summary>
      /// The engine mode
      /// </summary>
      [DataMember]
      public EngineMode EngineMode { get; set; }

      /// <summary>
      /// Whether the user is an administrator in adTempus
      /// </summary>
      [DataMember]
      public bool IsAdministrator { get; set; }

      /// <summary>
      /// The SID of the client processs
      /// </summary>
      [DataMember]
      public string ClientSID { get; set; }

      /// <summary>
      /// Gets/sets the OID of the login. May be a guest one if not authenticated.
      /// </summary>
      /// <value>The login OID</value>
      [DataMember]
      public Guid ClientLoginOID { get; set; }

      /// <summary>
      /// The current version of the operating system
      /// </summary>
      [DataMember]
      public int OperatingSystemVersion { get; set; }

      /// <summary>
      /// The status of the license
      /// </summary>
      [DataMember]
      public LicenseStatus LicenseStatus { get; set; }

      /// <summary>
      /// License information
      /// </summary>
      [DataMember]
      public string LicenseInfo { get; set; }

      /// <summary>
      /// The session identifier.
      /// </summary>
      [DataMember]
      public string SessionID { get; set; }

      /// <summary>
      /// Indicates whether the login had CanChangePassword set
      /// </summary>
      [DataMember]
      public bool CanChangePassword { get; set; }

      /// <summary>
      /// Permission bits on the root of the security template
      /// </summary>
      [DataMember]
      public int[] RootSecurityTemplatePermissions { get; set; }

      /// <summary>
      /// The list of installed features
      /// </summary>
      [DataMember]
      public Dictionary<string, FeatureInformation> InstalledFeatures { get; set; }

      /// <summary>
      /// Additional properties
      /// </summary>
      [DataMember]
      public Dictionary<string, string> AdditionalProperties { get; set; }

      /// <summary>
      /// Diagnostic log information
      /// </summary>
      [DataMember]
      public string DiagnosticInformation { get; set; }

      /// <summary>
      /// Gets/sets the server certificate
      /// </summary>
      [DataMember]
      public string ServerCertificate { get; set; }

      /// <summary>
      /// Gets/sets the session key
      /// </summary>
      [DataMember]
      public byte[] SessionKey { get; set; }

      /// <summary>
      /// Messages sent from the software update directory.
      /// </summary>
      [DataMember]
      public ReadOnlyCollection<SoftwareUpdateMessage> SoftwareUpdateMessages { get; set; }

      /// <summary>
      /// Last time updates were checked for
      /// </summary>
      [DataMember]
      public DateTime? LastUpdateCheck;

      /// <summary>
      /// Data related to the session
      /// </summary>
      [DataMember]
      public string AdditionalData { get; set; }

      /// <summary>
      /// May jobs run interactive?
      /// </summary>
      [DataMember]
      public bool AllowInteractiveJobs;

      /// <summary>
      /// The current schema. Automatically updated if missing.
      /// </summary>
      [DataMember]
      public int SchemaVersion { get; set; }

      /// <summary>
      /// Every member set in InitializeDefaults starts at its default here, so a new instance never
      /// has null strings or dictionaries for those members.
      /// </summary>
      public SessionProperties() {
         InitializeDefaults();
      }

      /// <summary>
      /// The data contract serializer creates the object without running the constructor, so this
      /// callback sets the same defaults before members are read. Any member missing from the
      /// incoming message then keeps its default (for example FeatureLevel 50000 and
      /// AllowInteractiveJobs true) instead of zero, false or null.
      /// </summary>
      [OnDeserializing]
      private void OnDeserializing(StreamingContext context) {
         InitializeDefaults();
      }

      /// <summary>
      /// Runs after every member has been read. Assigning Server when the value is already Server
      /// leaves EngineMode unchanged.
      /// </summary>
      [OnDeserialized]
      private void OnDeserialized(StreamingContext context) {
         if (EngineMode == EngineMode.Server)
            EngineMode = EngineMode.Server;
      }

      /// <summary>
      /// Initializes some data members when the object is created or deserialized
      /// </summary>
      private void InitializeDefaults() {
         // Only the members listed here get defaults. All others, such as InstanceID, SessionKey,
         // ServerCertificate and SoftwareUpdateMessages, stay at their type defaults (null, zero
         // or Guid.Empty) unless the sender supplies them.
         ClientName = "";
         ClientDomain = "";
         HostComputer = "";
         DatabaseType = DatabaseType.None;
         ServerVersion = "";
         EngineMode = EngineMode.None;
         IsAdministrator = false;
         ClientSID = "";
         OperatingSystemVersion = 0;
         LicenseStatus = LicenseStatus.None;
         LicenseInfo = "";
         CanChangePassword = false;
         // Feature names are looked up without regard to case, so "Reports" and "reports" are the
         // same key, and adding both throws. After deserialization this holds only if the
         // serializer fills this instance rather than replacing it with a new dictionary that uses
         // the default comparer.
         InstalledFeatures = new Dictionary<string, FeatureInformation>(StringComparer.OrdinalIgnoreCase);
         // Unlike InstalledFeatures, these keys are case-sensitive.
         AdditionalProperties = new Dictionary<string, string>();
         // Defaults to true, so a message without this field allows interactive jobs.
         AllowInteractiveJobs = true;
         // A message without this field is treated as feature level 50000, not 0.
         FeatureLevel = 50000;
         // Zero means no schema version was set.
         SchemaVersion = 0;
      }
   }
}
