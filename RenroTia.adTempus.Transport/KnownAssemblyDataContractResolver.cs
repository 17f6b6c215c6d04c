/*
 * A DataContractResolver that maps wire type names to CLR types by scanning whole assemblies.
 * LoadTypes loads an assembly by name and collects the types named in KnownType attributes into
 * KnownTypes. It records the name and namespace of every other type in a shared XmlDictionary,
 * along with a map from namespace to assembly. ResolveName and TryResolveType answer from that
 * dictionary and map, and otherwise pass the call to the serializer's own resolver. AddToContract
 * installs this instance on each operation of a service contract.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;
using System.ServiceModel.Description;
using System.Xml;
using log4net;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.Transport
{
	internal class KnownAssemblyDataContractResolver : DataContractResolver
	{
		#region Constructors and Initialization

		/// <summary>
		/// Scans only the named assembly; the assembly map is created first because LoadTypes fills
		/// it.
		/// </summary>
		public KnownAssemblyDataContractResolver(string assemblyName)
		{
			assemblies = new Dictionary<string, Assembly>(StringComparer.InvariantCultureIgnoreCase);

			LoadTypes(assemblyName);
		}

		public KnownAssemblyDataContractResolver()
		{
			assemblies = new Dictionary<string, Assembly>(StringComparer.InvariantCultureIgnoreCase);

			// Shared is always attempted, and Client is scanned only when EntityCore fails to
			// load, so at most one of those two is used.
			LoadTypes(ProductStrings.NamespaceBase + ".Shared" );
			// Try EntityCore first, then Client for legacy.  This causes core entity types (Job, Step, Queue, Agent)
			// to be resolved first.
			if (!LoadTypes(ProductStrings.NamespaceBase + ".EntityCore"))
				LoadTypes(ProductStrings.NamespaceBase + ".Client");
		}

		/// <summary>
		/// Each call adds to KnownTypes, so known types from every loaded assembly are kept;
		/// the dictionary and namespace map keep growing as well.
		/// </summary>
		public bool LoadTypes(string assemblyName)
		{
			// The public setter can replace KnownTypes, even with null, so the list is recreated
			// here before use.
			if (KnownTypes == null)
				KnownTypes = new List<Type>();

			if(log.IsInfoEnabled)
				log.Info("Loading assembly " + assemblyName);
			Assembly assembly;
			try 
			{
				assembly = Assembly.Load(new AssemblyName(assemblyName));
			}
			catch(Exception loadException)
			{
				// A failed EntityCore load is logged only as info, since the parameterless
				// constructor then falls back to Client. Any other failure is logged as a warning.
				// Both cases return false and change no state.
				if (string.Equals(assemblyName, ProductStrings.NamespaceBase + ".EntityCore",
					StringComparison.OrdinalIgnoreCase))
				{
					if (log.IsInfoEnabled)
						log.Info("Ignoring EntityCore");
				}
				else
				{
					if(log.IsInfoEnabled)
						log.Warn("Load failed", loadException);
				}
				return false;
			}

			if(log.IsInfoEnabled)
				log.Info("Loaded " + assembly.FullName + ": " + assembly.Location);
			try
			{
				Type[] types;
				try
				{
					// If any type cannot be loaded, GetTypes throws and the whole assembly is
					// skipped, with each loader exception logged.
					types = assembly.GetTypes();
				}
				catch(ReflectionTypeLoadException rtle) 
				{
					log.Warn("Could not get types", rtle);
					foreach (var e in rtle.LoaderExceptions)
					{
						log.Warn("LoaderException: " + e.GetRecursiveMessage());
					}
					return false;
				}
				catch(Exception e)
				{
					log.Warn("Could not get types", e);
					return false;
				}

				foreach(Type type in types)
				{
					// ttm marks a type that carries at least one KnownTypeAttribute; such a type
					// adds its known types and stays out of the dictionary.
					bool	ttm = false;
					object[]	attrs = Attribute.GetCustomAttributes(type);
					if (attrs.Length > 0)
					{
						foreach (var attr in attrs)
						{
							if (attr is KnownTypeAttribute)
							{
								Type	knownType = ((KnownTypeAttribute) attr).Type;
								// IndexOf keeps KnownTypes free of duplicates when several types
								// or assemblies name the same known type.
								if (KnownTypes.IndexOf(knownType) < 0)
									KnownTypes.Add(knownType);
								ttm = true;
							}
						}
					}

					if (!ttm)
					{
						string	 typeName = type.Name;
						string typeNamespace = type.Namespace;

						// DictionaryReadOnlyStream.ReadDictionaryStringCore (getting to string table in source) calls Dictionary.Add
						// (self.binarySerializedStrings) on non-unique names and namespaces
						// so for now, don't add.
						XmlDictionaryString	val;
						if (!string.IsNullOrEmpty(typeName) && !dictionary.TryLookup(typeName, out val))
							dictionary.Add(typeName);
						// This block runs only the first time a namespace string is seen. The
						// first assembly that contains a namespace therefore owns it in the map,
						// later assemblies with the same namespace are not recorded, and
						// ResolveName looks for their types in that first assembly.
						if (
							!string.IsNullOrEmpty(typeNamespace) && !dictionary.TryLookup(typeNamespace, out val)
							)
						{
							dictionary.Add(typeNamespace);
							// putting this here so that only namespaces that are known to be unique are in this map
							// resulting in the error branch below happening less often
							if (!assemblies.ContainsKey(typeNamespace))
								assemblies.Add(typeNamespace, assembly);
						}
					}
				}
				return true;
			}
			catch(ReflectionTypeLoadException rtle) 
			{
				log.Error("Load failed", rtle);
				foreach (var e in rtle.LoaderExceptions)
				{
					log.Warn("LoaderException: " + e.GetRecursiveMessage());
				}
				return false;
			}
			catch(Exception e)
			{
				log.Error("Load failed", e);
				return false;
			}
		}
		#endregion

		#region Properties and Methods

		public IList<Type> KnownTypes { get; set; }

		/// <summary>
		/// Resolves a type only when the name and a non-empty namespace are both already in the
		/// dictionary. Example: for name Job in namespace A.B, the map entry for A.B gives the
		/// assembly and the lookup is A.B.Job; Assembly.GetType returns null if that assembly has
		/// no such type. When no assembly is mapped, an error is logged and the serializer's
		/// resolver decides.
		/// </summary>
		public override Type ResolveName(string typeName, string typeNamespace, Type declaredType,
		                                 DataContractResolver knownTypeResolver)
		{
			XmlDictionaryString	name, ns;
			if (dictionary.TryLookup(typeName, out name) && !string.IsNullOrEmpty(typeNamespace) &&
			    dictionary.TryLookup(typeNamespace, out ns))
			{
				Assembly	assembly;
				if (!assemblies.TryGetValue(ns.Value, out assembly))
				{
					log.Error("Assembly not found for " + typeNamespace + ", " + typeName + ", " + declaredType.Name);
				}
				else
				{
					return assembly.GetType(ns.Value + "." + name.Value);
				}
			}

			return knownTypeResolver.ResolveName(typeName, typeNamespace, declaredType, null);
		}

		/// <summary>
		/// When both the name and the namespace are in the dictionary, it returns those stored
		/// strings, so the names written match what ResolveName looks up; any other type goes to
		/// the serializer's resolver.
		/// </summary>
		public override bool TryResolveType(Type type, Type declaredType, DataContractResolver knownTypeResolver,
		                                    out XmlDictionaryString typeName, out XmlDictionaryString typeNamespace)
		{
			if (dictionary.TryLookup(type.Name, out typeName) && dictionary.TryLookup(type.Namespace, out typeNamespace))
				return true;
			return knownTypeResolver.TryResolveType(type, declaredType, null, out typeName, out typeNamespace);
		}


		/// <summary>
		/// Sets this resolver on each operation's existing serializer behavior, which must already
		/// be present. SetDataContractSerializerBehavior removes and replaces that behavior, so it
		/// has to run before this method or the resolver is lost.
		/// </summary>
		public void AddToContract(ContractDescription contractDescription)
		{
			foreach (var o in contractDescription.Operations)
			{
				CreateMyDataContractSerializerOperationBehavior(o);
			}
		}

		internal void CreateMyDataContractSerializerOperationBehavior(OperationDescription operation)
		{
			// Find also matches subclasses, so the resolver reaches
			// ReferencePreservingDataContractSerializerOperationBehavior, which passes it to the
			// serializers it creates.
			var dcsBehavior = operation.Behaviors.Find<DataContractSerializerOperationBehavior>();
			dcsBehavior.DataContractResolver = this;
		}
		#endregion

		#region Private Members

		/// <summary>
		/// Maps each namespace to the first assembly that introduced it; keys compare
		/// case-insensitively.
		/// </summary>
		private readonly Dictionary<string, Assembly> assemblies;
		private readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		/// <summary>
		/// One dictionary is shared by all LoadTypes calls and both resolve methods, and its
		/// entries are never removed.
		/// </summary>
		private readonly XmlDictionary dictionary = new XmlDictionary();

		#endregion
	}
}
