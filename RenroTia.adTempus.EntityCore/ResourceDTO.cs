/*
 * An abstract base for resource DTOs that adds one related Job to the ADTObjectDTO serialization.
 * It uses the same field-plus-flag scheme: the Job setter and TryReadXml raise JobSet, and
 * WriteXml writes the Job element only when JobSet is raised.
 */
using RenroTia.adTempus.Shared;
using System.Xml;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
public abstract partial class ResourceDTO : ADTObjectDTO, IXmlSerializable
{
    #region Constructors
    #region Default Constructor
    public ResourceDTO()
        : base()
    {
    }
    #endregion
    #endregion
    #region Public Methods
    public override string ClassKeyName
	{
		get { return "Resource"; }
    }                     
	#endregion
	#region Related Collections
	/// <summary>
	/// JobSet is raised even when null is assigned, so a null Job is still passed to
	/// WriteRelatedDTO.
	/// </summary>
	private JobDTO m_Job;
	public System.Boolean JobSet;
	
	#region Public Properties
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

		#region Related Collections
        // After the base class, only the Job element is handled here, through ReadRelatedDTO's out
        // parameters; every other element goes to CustomReadXml.
        if (reader.LocalName == "Job")
        {
            ReadRelatedDTO(context, reader, "Job", out m_Job, out JobSet);
            return true;
        }
		#endregion

        return CustomReadXml(context, reader);
    }
	#endregion
	#region WriteXml
	public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
        // An already-written DTO becomes just a ref attribute with its UniqueID, and a reference
        // DTO stops after base.WriteXml.
        if (context.WrittenObjects.Contains(this))
        {
            writer.WriteAttributeString("ref", UniqueID.ToString());
            return;
        }

        base.WriteXml(context, writer);

		if (IsReference)
		{
			return;
		}

		#region Related Collections
        if (JobSet)
            WriteRelatedDTO(context, writer, "Job", Job);
        #endregion

    }
    #endregion
    #endregion
}
}
