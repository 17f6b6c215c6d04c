using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Linq;
using System.Runtime.Serialization;

using RenroTia;

using RenroTia.adTempus.Shared;

using RenroTia.adTempus.Resources;

using Path = System.IO.Path;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Describes one database operation: a query, stored procedure, agent job, import, export or
	/// copy. It also holds its connection settings and its related credential and script objects.
	/// Only fields whose Set flag is true are written to XML.
	/// </summary>
	public class DatabaseOperationTaskDTO : TaskDTO, IXmlSerializable
	{
		#region Fields
		private DatabaseTaskType		m_ActionType;
		public bool				ActionTypeSet;
		private string				m_DatabaseType;
		public bool				DatabaseTypeSet;
		private string				m_ServerName;
		public bool				ServerNameSet;
		private string				m_DatabaseName;
		public bool				DatabaseNameSet;
		private string				m_SchemaName;
		public bool				SchemaNameSet;
		private bool				m_WaitForCompletion;
		public bool				WaitForCompletionSet;
		private DatabaseImportExportType		m_ImportExportFormat;
		public bool				ImportExportFormatSet;
		private string				m_TargetVariable;
		public bool				TargetVariableSet;
		private string				m_AdditionalConnectionOptions;
		public bool				AdditionalConnectionOptionsSet;
		private string				m_AdditionalOptions;
		public bool				AdditionalOptionsSet;
		private string				m_CustomConnectionString;
		public bool				CustomConnectionStringSet;
		private string				m_JobName;
		public bool				JobNameSet;
		private string				m_SourceFile;
		public bool				SourceFileSet;
		private string				m_TargetFile;
		public bool				TargetFileSet;
		private string				m_CommandsToExecute;
		public bool				CommandsToExecuteSet;
		private string				m_ProviderName;
		public bool				ProviderNameSet;
		/// <summary>
		/// The value is nullable, so "set to no timeout" is stored as CommandTimeoutSet true with a
		/// null value, which is different from an unset field.
		/// </summary>
		private Nullable<int>				m_CommandTimeout;
		public bool				CommandTimeoutSet;
		private CredentialProfileDTO				m_DatabaseCredentials;
		public bool				DatabaseCredentialsSet;
		private ScriptDTO				m_TargetScript;
		public bool				TargetScriptSet;
		#endregion

		#region Public properties
		/// <summary>
		/// Determines whether to run a SQL query, execute a stored procedure, perform 
		/// a bulk copy, etc.
		/// </summary>
		public DatabaseTaskType ActionType
		{
			get { return m_ActionType; }
			// Assigning through the property marks the field as set, even when the value is null
			// or the default.
			set { m_ActionType = value; ActionTypeSet = true; }
		}
		/// <summary>
		/// Determines the type of the database (SQL Server, Oracle, etc.). 
		/// Matches the ResourceProviderType of the DatabaseResourceProvider used.
		/// </summary>
		public string DatabaseType
		{
			get { return m_DatabaseType; }
			set { m_DatabaseType = value; DatabaseTypeSet = true; }
		}
		/// <summary>
		/// Name of the server hosting this database (optional).
		/// </summary>
		public string ServerName
		{
			get { return m_ServerName; }
			set { m_ServerName = value; ServerNameSet = true; }
		}
		/// <summary>
		/// Name of the database instance to connect to.
		/// </summary>
		public string DatabaseName
		{
			get { return m_DatabaseName; }
			set { m_DatabaseName = value; DatabaseNameSet = true; }
		}
		/// <summary>
		/// Name of the database schema. Only applies to some RDBMS such as 
		/// Postgre.
		/// </summary>
		public string SchemaName
		{
			get { return m_SchemaName; }
			set { m_SchemaName = value; SchemaNameSet = true; }
		}
		/// <summary>
		/// If true, the context will not return until all operations have completed.
		/// </summary>
		public bool WaitForCompletion
		{
			get { return m_WaitForCompletion; }
			set { m_WaitForCompletion = value; WaitForCompletionSet = true; }
		}
		/// <summary>
		/// The format of the file or data stream being imported or exported.
		/// </summary>
		public DatabaseImportExportType ImportExportFormat
		{
			get { return m_ImportExportFormat; }
			set { m_ImportExportFormat = value; ImportExportFormatSet = true; }
		}
		/// <summary>
		/// If the output of the operation is to be saved to the context 
		/// variable, the name of the variable to store it in. Applies 
		/// only to queries and other operations that produce datasets.
		/// </summary>
		public string TargetVariable
		{
			get { return m_TargetVariable; }
			set { m_TargetVariable = value; TargetVariableSet = true; }
		}
		/// <summary>
		/// Contains additional connection options for instructing the provider 
		/// how to handle the database connection. Unless entering a CustomConnectionString, 
		/// these are appended to the end of the standard connection string prior
		/// to connecting to the database. Only options for the standard connection 
		/// string parts should be specified, everything else goes to the Additional 
		/// Options field.
		/// </summary>
		public string AdditionalConnectionOptions
		{
			get { return m_AdditionalConnectionOptions; }
			set { m_AdditionalConnectionOptions = value; AdditionalConnectionOptionsSet = true; }
		}
		/// <summary>
		/// Some providers (e.g. Oracle) allow additional options to be specified in 
		/// the connection string. Enter any additional options for the connection here.
		/// </summary>
		public string AdditionalOptions
		{
			get { return m_AdditionalOptions; }
			set { m_AdditionalOptions = value; AdditionalOptionsSet = true; }
		}
		/// <summary>
		/// Enter a custom connection string here. If this is entered, the provider 
		/// will ignore the values for the remaining connection options.
		/// </summary>
		public string CustomConnectionString
		{
			get { return m_CustomConnectionString; }
			set { m_CustomConnectionString = value; CustomConnectionStringSet = true; }
		}
		/// <summary>
		/// Name of a SQL Server Agent job to run, if using the run job type. Can be
		/// left blank to run all jobs within the specific filters criteria above.
		/// </summary>
		public string JobName
		{
			get { return m_JobName; }
			set { m_JobName = value; JobNameSet = true; }
		}
		/// <summary>
		/// For import and copy operations, the source to copy from; for exports, 
		/// the source to copy to.
		/// </summary>
		public string SourceFile
		{
			get { return m_SourceFile; }
			set { m_SourceFile = value; SourceFileSet = true; }
		}
		/// <summary>
		/// For copy operations, the file or table to copy to.
		/// </summary>
		public string TargetFile
		{
			get { return m_TargetFile; }
			set { m_TargetFile = value; TargetFileSet = true; }
		}
		/// <summary>
		/// The actual query, stored procedure, etc. to execute. Not used for
		/// copy operations.
		/// </summary>
		public string CommandsToExecute
		{
			get { return m_CommandsToExecute; }
			set { m_CommandsToExecute = value; CommandsToExecuteSet = true; }
		}
		public string ProviderName
		{
			get { return m_ProviderName; }
			set { m_ProviderName = value; ProviderNameSet = true; }
		}
		/// <summary>
		/// If specified, defines the command timeout in seconds (used only for RDBMS 
		/// and Azure Blob Storage).
		/// </summary>
		public Nullable<int> CommandTimeout
		{
			get { return m_CommandTimeout; }
			set { m_CommandTimeout = value; CommandTimeoutSet = true; }
		}
		#endregion

		#region Construction and destruction
		public DatabaseOperationTaskDTO()
		{
		}

		public override string ClassKeyName { get { return @"DatabaseOperationTask"; } }

		#region class_ID (ClassID CID)
		///<summary>
		///Public accessor for class ID. Overrides Marshallable.CID.
		///</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID { get { return ClassID.DatabaseOperationTask; } }
		#endregion

		#endregion

		#region Public properties
		/// <summary>
		/// For databases requiring a UserName/Password, the login information.
		/// </summary>
		public CredentialProfileDTO DatabaseCredentials
		{
			get { return m_DatabaseCredentials; }
			set { m_DatabaseCredentials = value; DatabaseCredentialsSet = true; }
		}
		public ScriptDTO TargetScript
		{
			get { return m_TargetScript; }
			set { m_TargetScript = value; TargetScriptSet = true; }
		}
		#endregion
		#region Protected methods
		/// <summary>
		/// Handles one element per call and returns true when the element belongs to this class or
		/// a base class. Base classes get the first chance, so a base element with the same name
		/// never reaches the cases below.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "ActionType":
					// Enum fields are read with an explicit type argument. The current value is
					// passed as the fallback.
					m_ActionType = XmlUtil.ReadValue<DatabaseTaskType>(reader, ActionType);
					ActionTypeSet = true;
					return true;
				case "DatabaseType":
					m_DatabaseType = XmlUtil.ReadValue(reader, DatabaseType);
					DatabaseTypeSet = true;
					return true;
				case "ServerName":
					m_ServerName = XmlUtil.ReadValue(reader, ServerName);
					ServerNameSet = true;
					return true;
				case "DatabaseName":
					m_DatabaseName = XmlUtil.ReadValue(reader, DatabaseName);
					DatabaseNameSet = true;
					return true;
				case "SchemaName":
					m_SchemaName = XmlUtil.ReadValue(reader, SchemaName);
					SchemaNameSet = true;
					return true;
				case "WaitForCompletion":
					m_WaitForCompletion = XmlUtil.ReadValue(reader, WaitForCompletion);
					WaitForCompletionSet = true;
					return true;
				case "ImportExportFormat":
					m_ImportExportFormat = XmlUtil.ReadValue<DatabaseImportExportType>(reader, ImportExportFormat);
					ImportExportFormatSet = true;
					return true;
				case "TargetVariable":
					m_TargetVariable = XmlUtil.ReadValue(reader, TargetVariable);
					TargetVariableSet = true;
					return true;
				case "AdditionalConnectionOptions":
					m_AdditionalConnectionOptions = XmlUtil.ReadValue(reader, AdditionalConnectionOptions);
					AdditionalConnectionOptionsSet = true;
					return true;
				case "AdditionalOptions":
					m_AdditionalOptions = XmlUtil.ReadValue(reader, AdditionalOptions);
					AdditionalOptionsSet = true;
					return true;
				case "CustomConnectionString":
					m_CustomConnectionString = XmlUtil.ReadValue(reader, CustomConnectionString);
					CustomConnectionStringSet = true;
					return true;
				case "JobName":
					m_JobName = XmlUtil.ReadValue(reader, JobName);
					JobNameSet = true;
					return true;
				case "SourceFile":
					m_SourceFile = XmlUtil.ReadValue(reader, SourceFile);
					SourceFileSet = true;
					return true;
				case "TargetFile":
					m_TargetFile = XmlUtil.ReadValue(reader, TargetFile);
					TargetFileSet = true;
					return true;
				case "CommandsToExecute":
					m_CommandsToExecute = XmlUtil.ReadValue(reader, CommandsToExecute);
					CommandsToExecuteSet = true;
					return true;
				case "ProviderName":
					m_ProviderName = XmlUtil.ReadValue(reader, ProviderName);
					ProviderNameSet = true;
					return true;
				case "CommandTimeout":
					// A CommandTimeout element marks the field as set, whatever value is read from
					// it.
					m_CommandTimeout = XmlUtil.ReadValue(reader, CommandTimeout);
					CommandTimeoutSet = true;
					return true;
				case "DatabaseCredentials":
					// Related DTOs are read by ReadRelatedDTO. It assigns both the field and its
					// Set flag through out parameters, so no separate flag assignment follows
					// here.
					this.ReadRelatedDTO<CredentialProfileDTO>(context, reader, "DatabaseCredentials", out m_DatabaseCredentials, out DatabaseCredentialsSet);
					return true;
				case "TargetScript":
					this.ReadRelatedDTO<ScriptDTO>(context, reader, "TargetScript", out m_TargetScript, out TargetScriptSet);
					return true;
			}

			// Elements not matched above are passed on to the custom hook.
			return CustomReadXml(context, reader);
		}

		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already written in this pass is written only as a ref attribute carrying
			// its UniqueID. This keeps credentials or scripts shared between tasks from being
			// written more than once.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString(@"ref", UniqueID.ToString());
				return;
			}

			base.WriteXml(context, writer);

			// A DTO marked as a reference writes only what the base class wrote.
			if (IsReference)
				return;

			// Elements are written in the same order as the fields are declared. Unset fields are
			// left out, so reading the XML back leaves their Set flags false.
			if (ActionTypeSet) XmlUtil.WriteValue<DatabaseTaskType>(writer, TargetDTOVersion, "ActionType", ActionType);
			if (DatabaseTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "DatabaseType", DatabaseType);
			if (ServerNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ServerName", ServerName);
			if (DatabaseNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "DatabaseName", DatabaseName);
			if (SchemaNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SchemaName", SchemaName);
			if (WaitForCompletionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "WaitForCompletion", WaitForCompletion);
			if (ImportExportFormatSet) XmlUtil.WriteValue<DatabaseImportExportType>(writer, TargetDTOVersion, "ImportExportFormat", ImportExportFormat);
			if (TargetVariableSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "TargetVariable", TargetVariable);
			if (AdditionalConnectionOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalConnectionOptions", AdditionalConnectionOptions);
			if (AdditionalOptionsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalOptions", AdditionalOptions);
			if (CustomConnectionStringSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomConnectionString", CustomConnectionString);
			if (JobNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "JobName", JobName);
			if (SourceFileSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SourceFile", SourceFile);
			if (TargetFileSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "TargetFile", TargetFile);
			if (CommandsToExecuteSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CommandsToExecute", CommandsToExecute);
			if (ProviderNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProviderName", ProviderName);
			if (CommandTimeoutSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CommandTimeout", CommandTimeout);
			// Related objects go through WriteRelatedDTO, which receives the same context so that
			// objects already written can be recognised.
			if (DatabaseCredentialsSet) WriteRelatedDTO(context, writer, "DatabaseCredentials", DatabaseCredentials);
			if (TargetScriptSet) WriteRelatedDTO(context, writer, "TargetScript", TargetScript);

			CustomWriteXml(context, writer);
		}
		#endregion
	}
}
