/*
 * A DTO for a response: enabled, sequence and name, plus single related Job, JobGroup, JobQueue
 * and JobStep DTOs and collections of actions and events. It uses the same field-plus-flag scheme:
 * the setters, the lazy collection getters and TryReadXml raise the flags, and WriteXml writes
 * only flagged members. Reading lets the base class try each element first, then dispatches on the
 * local name. Writing emits the base content, then the properties, then the four single DTOs, then
 * the two collections, and finally CustomWriteXml.
 */
using RenroTia.adTempus.Shared;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.EntityCore
{
public partial class ResponseDTO : ADTObjectDTO, IXmlSerializable, ISequencedCollectionMember
{
	#region Private Variables
	private System.Boolean m_Enabled;
	public System.Boolean EnabledSet;
	
	/// <summary>
	/// Because the value is nullable, SetSequenceNumber treats a null Sequence as different from
	/// every number.
	/// </summary>
	private System.Nullable<System.Int32> m_Sequence;
	public System.Boolean SequenceSet;
	
	private System.String m_Name;
	public System.Boolean NameSet;
	
	#endregion
	#region Public Properties
	public System.Boolean Enabled
	{
		get
		{
			return m_Enabled;
		}
		set
		{
			m_Enabled = value;
			EnabledSet = true;
		}
	}
	
	public System.Nullable<System.Int32> Sequence
	{
		get
		{
			return m_Sequence;
		}
		set
		{
			m_Sequence = value;
			SequenceSet = true;
		}
	}
	
	public System.String Name
	{
		get
		{
			return m_Name;
		}
		set
		{
			m_Name = value;
			NameSet = true;
		}
	}
	
	#endregion
    #region Constructors
    #region Default Constructor
    public ResponseDTO()
        : base()
    {
    }
    #endregion
    #endregion
    #region Public Methods
    #region SetSequenceNumber
    /// <summary>
    /// If Sequence is null or differs from the new number, the setter assigns it and raises
    /// SequenceSet; an equal number changes nothing. For example, Sequence 4 with newSequenceNumber
    /// 4 leaves both the value and the flag as they were.
    /// </summary>
    public void SetSequenceNumber(string ParentNavigatorName, int newSequenceNumber)
    {
        if (newSequenceNumber != Sequence)
        {
            Sequence = newSequenceNumber;
        }
    }
    #endregion

    public override string ClassKeyName
	{
		get { return "Response"; }
    }                     

	/// <summary>
	/// These attributes keep CID out of DataContract and XmlSerializer output, and WriteXml does
	/// not write it either; it always returns ClassID.Response.
	/// </summary>
	[IgnoreDataMember()]
	[XmlIgnore()]
	public override ClassID CID
	{
		get { return ClassID.Response; }
	}
	#endregion
	#region Related Collections
	private DTOCollection<ResponseActionDTO> m_Actions;
	public System.Boolean ActionsSet;
	
	private DTOCollection<ResponseEventDTO> m_Events;
	public System.Boolean EventsSet;
	
	/// <summary>
	/// Each of the four single related DTOs has its own flag, so any combination of them can be
	/// set. Each flagged one is written, including one set to null through its setter.
	/// </summary>
	private JobDTO m_Job;
	public System.Boolean JobSet;
	
	private JobGroupDTO m_JobGroup;
	public System.Boolean JobGroupSet;
	
	private JobQueueDTO m_JobQueue;
	public System.Boolean JobQueueSet;
	
	private JobStepDTO m_JobStep;
	public System.Boolean JobStepSet;
	
	#region Public Properties
	public DTOCollection<ResponseActionDTO> Actions
	{
		get
		{
			// Reading this property on a null field creates an empty collection and raises
			// ActionsSet, so even a read-only access makes WriteXml emit an Actions element.
			if (m_Actions == null)
			{
				m_Actions =  new DTOCollection<ResponseActionDTO>();
				ActionsSet = true;
			}
			return m_Actions;
		}
		set
		{
			m_Actions = value;
			ActionsSet = true;
		}
	}
	
	public DTOCollection<ResponseEventDTO> Events
	{
		get
		{
			// Same lazy creation as Actions: reading a null field creates an empty collection and
			// raises EventsSet.
			if (m_Events == null)
			{
				m_Events =  new DTOCollection<ResponseEventDTO>();
				EventsSet = true;
			}
			return m_Events;
		}
		set
		{
			m_Events = value;
			EventsSet = true;
		}
	}
	
	public JobDTO Job
	{
		get
		{
			return m_Job;
		}
		set
		{
			m_Job = value;
			JobSet = true;
		}
	}
	
	public JobGroupDTO JobGroup
	{
		get
		{
			return m_JobGroup;
		}
		set
		{
			m_JobGroup = value;
			JobGroupSet = true;
		}
	}
	
	public JobQueueDTO JobQueue
	{
		get
		{
			return m_JobQueue;
		}
		set
		{
			m_JobQueue = value;
			JobQueueSet = true;
		}
	}
	
	public JobStepDTO JobStep
	{
		get
		{
			return m_JobStep;
		}
		set
		{
			m_JobStep = value;
			JobStepSet = true;
		}
	}
	
	#endregion
	#endregion
    #region Override Methods
    #region ReadXML
    protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
    {
        if (base.TryReadXml(context, reader))
        {
            return true;
        }

        // Dispatch is by local name, so it does not matter that this switch lists the elements in
        // a different order from WriteXml, or what order the XML uses.
        switch (reader.LocalName)
        {
            #region Properties
            case "Enabled":
                m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                EnabledSet = true;
                return true;
            case "Sequence":
                m_Sequence = XmlUtil.ReadValue(reader, Sequence);
                SequenceSet = true;
                return true;
            case "Name":
                m_Name = XmlUtil.ReadValue(reader, Name);
                NameSet = true;
                return true;
            #endregion
            #region Related Collections
            // The related DTOs and collections are filled, along with their flags, through out
            // parameters.
            case "Job":
                ReadRelatedDTO(context, reader, "Job", out m_Job, out JobSet);
                return true;
            case "JobGroup":
                ReadRelatedDTO(context, reader, "JobGroup", out m_JobGroup, out JobGroupSet);
                return true;
            case "JobQueue":
                ReadRelatedDTO(context, reader, "JobQueue", out m_JobQueue, out JobQueueSet);
                return true;
            case "JobStep":
                ReadRelatedDTO(context, reader, "JobStep", out m_JobStep, out JobStepSet);
                return true;
            case "Actions":
                ReadRelatedCollection(context, reader, "Actions", out m_Actions, out ActionsSet);
                return true;
            case "Events":
                ReadRelatedCollection(context, reader, "Events", out m_Events, out EventsSet);
                return true;
            #endregion
            default:
                return CustomReadXml(context, reader);
        }
	}
	#endregion
	#region WriteXml
	public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
        // An object already in context.WrittenObjects is written only as a ref attribute holding
        // its UniqueID.
        if (context.WrittenObjects.Contains(this))
        {
            writer.WriteAttributeString("ref", UniqueID.ToString());
            return;
        }

        base.WriteXml(context, writer);

		// A reference DTO carries only what base.WriteXml wrote.
		if (IsReference)
		{
			return;
		}

		#region Properties
        // Properties are written first, each one only when its flag is raised, using
        // TargetDTOVersion.
        if (EnabledSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);

        if (SequenceSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Sequence", Sequence);

        if (NameSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
        #endregion

		#region Related Collections
        // The four single related DTOs are written before the collections.
        if (JobSet)
            WriteRelatedDTO(context, writer, "Job", Job);

        if (JobGroupSet)
            WriteRelatedDTO(context, writer, "JobGroup", JobGroup);

        if (JobQueueSet)
            WriteRelatedDTO(context, writer, "JobQueue", JobQueue);

        if (JobStepSet)
            WriteRelatedDTO(context, writer, "JobStep", JobStep);

        // Collections go through their getters, so a collection that is flagged but set to null is
        // written as an empty one.
        if (ActionsSet)
            WriteRelatedCollection(context, writer, "Actions", Actions);

        if (EventsSet)
            WriteRelatedCollection(context, writer, "Events", Events);
        #endregion

        // Runs after every generated element, so anything it writes comes after Events.
        CustomWriteXml(context, writer);
    }
    #endregion
    #endregion
}
}
