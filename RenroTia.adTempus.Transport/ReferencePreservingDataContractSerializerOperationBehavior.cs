/*
 * Replaces each operation's data contract serializer behavior with one whose serializers preserve
 * object references, so shared or cyclic objects are written once and referred to by ID. Both
 * CreateSerializer overloads build the same serializer and carry over the behavior's surrogate and
 * resolver.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel.Description;
using System.Xml;

namespace RenroTia.adTempus.Transport
{
	class ReferencePreservingDataContractSerializerOperationBehavior : DataContractSerializerOperationBehavior
	{
		/// <summary>
		/// Static and writable, so a change affects every serializer that any instance creates
		/// afterwards.
		/// </summary>
		public static int DefaultMaxItemsInObjectGraph = int.MaxValue;

		public ReferencePreservingDataContractSerializerOperationBehavior(OperationDescription operationDescription)
			: base(operationDescription)
		{
		}

		public override XmlObjectSerializer CreateSerializer(Type type, XmlDictionaryString name, XmlDictionaryString ns, IList<Type> knownTypes)
		{
			// preserveObjectReferences set to true sets this serializer apart from the default
			// one; extension data is kept.
			return new DataContractSerializer(type, name, ns, knownTypes, DefaultMaxItemsInObjectGraph, false/*ignoreExtensionDataObject*/, true /*preserveObjectReferences*/, DataContractSurrogate, DataContractResolver);
		}

		/// <summary>
		/// The overload Mono's runtime asks for; builds the same serializer as the one above.
		/// </summary>
		public override XmlObjectSerializer CreateSerializer(Type type, string name, string ns, IList<Type> knownTypes)
		{
			return new DataContractSerializer(type, name, ns, knownTypes, DefaultMaxItemsInObjectGraph, false, true, DataContractSurrogate, DataContractResolver);
		}

		public static void SetDataContractSerializerBehavior(ContractDescription contractDescription)
		{
			foreach (OperationDescription operation in contractDescription.Operations)
			{
				// Any existing behavior is removed first so that only one serializer behavior
				// remains; the new one is added even if none was present.
				DataContractSerializerOperationBehavior dcsOperationBehavior = operation.Behaviors.Find<DataContractSerializerOperationBehavior>();
				if (dcsOperationBehavior != null)
					operation.Behaviors.Remove(dcsOperationBehavior);
			operation.Behaviors.Add(new ReferencePreservingDataContractSerializerOperationBehavior(operation));
			}
		}
	}
}
