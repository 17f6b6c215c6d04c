/*
 * Holds the values shared by the notification recipient classes (a name, an enabled switch and a
 * severity filter) and reads and writes them as XML. Each setter raises a public Set flag;
 * TryReadXml raises the same flag, and WriteXml checks it before emitting an element. This class
 * is abstract and supplies no CID. NotificationGroupDTO and NotificationIndividualDTO call its
 * TryReadXml and WriteXml before handling their own elements.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Resources;

namespace RenroTia.adTempus.EntityCore
{	
	public abstract class NotificationRecipientDTO : ADTObjectDTO, IXmlSerializable
	{
		string m_Name;
		/// <summary>
		/// A unique name for the notification recipient (person or group)
		/// </summary>
		public string Name
		{
			get { return m_Name; }
			set 
			{
				m_Name = value;
				NameSet = true;
			}
		}
		public bool NameSet = false;
		bool m_Enabled;
		/// <summary>
		/// Enabled
		/// </summary>
		public bool Enabled
		{
			get { return m_Enabled; }
			set
			{
				m_Enabled = value;
				EnabledSet = true;
			}
		}
		public bool EnabledSet = false;
		/// <summary>
		/// The threshold works together with UseForSeverityComparison, yet each has its own flag
		/// and is written on its own. Setting one therefore does not bring the other into the
		/// output.
		/// </summary>
		int m_UseForSeverity;
		/// <summary>
		/// Notifications are sent if their severity matches this threshold, based on the UseForSeverityComparison
		/// </summary>
		public int UseForSeverity
		{
			get { return m_UseForSeverity; }
			set
			{
				m_UseForSeverity = value;
				UseForSeveritySet = true;
			}
		}
		public bool UseForSeveritySet = false;
		ComparisonOperator m_UseForSeverityComparison;
		/// <summary>
		/// The operator used to compare notification severity against the UseForSeverity threshold
		/// </summary>
		public ComparisonOperator UseForSeverityComparison
		{
			get { return m_UseForSeverityComparison; }
			set
			{
				m_UseForSeverityComparison = value;
				UseForSeverityComparisonSet = true;
			}
		}
		public bool UseForSeverityComparisonSet = false;


		public NotificationRecipientDTO() : base()
		{
		}
		
		
		public override string ClassKeyName { get { return "NotificationRecipient"; } }

		/// <summary>
		/// Names not matched here go to CustomReadXml. So in a derived class, an element this
		/// switch does not handle is offered to CustomReadXml before the derived switch sees it.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			if (base.TryReadXml(context, reader))
				return true;
		
			switch (reader.LocalName)
			{
				case "Name":
					m_Name = XmlUtil.ReadValue(reader, this.Name);
					NameSet = true;
					return true;
				case "Enabled":
					m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
					EnabledSet = true;
					return true;
				case "UseForSeverity":
					m_UseForSeverity = XmlUtil.ReadValue(reader, this.UseForSeverity);
					UseForSeveritySet = true;
					return true;
				case "UseForSeverityComparison":
					m_UseForSeverityComparison = XmlUtil.ReadValue<ComparisonOperator>(reader, this.UseForSeverityComparison);
					UseForSeverityComparisonSet = true;
					return true;
				default:
					return CustomReadXml(context, reader);
			}
		}

		/// <summary>
		/// Unlike the derived classes, this WriteXml does not call CustomWriteXml.
		/// NotificationGroupDTO and NotificationIndividualDTO call it after their own elements, so
		/// custom content still comes last.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			if (context.WrittenObjects.Contains(this))
				writer.WriteAttributeString("ref", UniqueID.ToString());
			else
			{
				base.WriteXml(context, writer);
				
				if (IsReference)
					return;

				if (this.NameSet) // Include the condition showing the field may be set so the value of "" can be set 
					XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", this.Name);
				if (this.EnabledSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", this.Enabled);
				if (this.UseForSeveritySet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverity", this.UseForSeverity);
				if (this.UseForSeverityComparisonSet)
					XmlUtil.WriteValue(writer, TargetDTOVersion, "UseForSeverityComparison", this.UseForSeverityComparison);
			
			}
		}
	}
}
