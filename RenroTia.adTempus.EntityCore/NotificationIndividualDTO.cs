/*
 * Represents an individual notification recipient whose delivery addresses are a list of
 * NotificationAddressDTO objects, and adds that list to the shared recipient values read and
 * written by the base class.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{	
	public class NotificationIndividualDTO : NotificationRecipientDTO, IXmlSerializable
	{
		public NotificationIndividualDTO() : base()
		{
		}
		
		
		public override string ClassKeyName { get { return "NotificationIndividual"; } }

		[System.Xml.Serialization.XmlIgnore()]
		[System.Runtime.Serialization.IgnoreDataMember()]
		public override ClassID CID { get { return ClassID.NotificationIndividual; } }

		/// <summary>
		/// Reading Addresses on a fresh object creates an empty list and raises AddressesSet, so
		/// the next write includes an empty Addresses element.
		/// </summary>
		public DTOCollection<NotificationAddressDTO> Addresses
		{
			get { 
				if (m_Addresses == null)
				{
					m_Addresses = new DTOCollection<NotificationAddressDTO>();
					AddressesSet = true;
				}
				return m_Addresses; 
			}
			set 
			{ 
				m_Addresses = value;
				AddressesSet = true;
			}
		}
		DTOCollection<NotificationAddressDTO> m_Addresses;
		public bool AddressesSet = false;

		/// <summary>
		/// The base class reads Name, Enabled and the severity settings first, and only other
		/// elements reach this switch.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "Addresses":
					this.ReadRelatedCollection(context, reader, "Addresses", out this.m_Addresses, out this.AddressesSet);
					return true;
				default:
					return CustomReadXml(context, reader);
			}
		}

		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this))
				writer.WriteAttributeString("ref", UniqueID.ToString());
			else
			{
				base.WriteXml(context, writer);
				
				if (IsReference)
					return;

				// Addresses follow the base recipient values. CustomWriteXml is called here
				// because the base WriteXml leaves it out.
				if(this.AddressesSet)
					this.WriteRelatedCollection(context, writer, "Addresses", this.Addresses);
			
				CustomWriteXml(context, writer);
			}
		}
	}
}
