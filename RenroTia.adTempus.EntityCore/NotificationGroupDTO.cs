/*
 * Represents a notification group as a recipient with a list of member entries, and reads and
 * writes that list as XML on top of the shared recipient values its base class handles.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{	
	public class NotificationGroupDTO : NotificationRecipientDTO, IXmlSerializable
	{
		public NotificationGroupDTO() : base()
		{
		}
		
		
		public override string ClassKeyName { get { return "NotificationGroup"; } }

		[System.Xml.Serialization.XmlIgnore()]
		[System.Runtime.Serialization.IgnoreDataMember()]
		public override ClassID CID { get { return ClassID.NotificationGroup; } }

		/// <summary>
		/// Reading Members on a fresh object creates an empty list and raises MembersSet, so the
		/// next WriteXml emits an empty Members element.
		/// </summary>
		public DTOCollection<NotificationGroupMemberDTO> Members
		{
			get { 
				if (m_Members == null)
				{
					m_Members = new DTOCollection<NotificationGroupMemberDTO>();
					MembersSet = true;
				}
				return m_Members; 
			}
			set 
			{ 
				m_Members = value;
				MembersSet = true;
			}
		}
		DTOCollection<NotificationGroupMemberDTO> m_Members;
		public bool MembersSet = false;

		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;

			switch (reader.LocalName)
			{
				case "Members":
					this.ReadRelatedCollection(context, reader, "Members", out this.m_Members, out this.MembersSet);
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

				// Members is written after the base recipient values. CustomWriteXml is called
				// here because NotificationRecipientDTO.WriteXml does not call it.
				if(this.MembersSet)
					this.WriteRelatedCollection(context, writer, "Members", this.Members);
			
				CustomWriteXml(context, writer);
			}
		}
	}
}
