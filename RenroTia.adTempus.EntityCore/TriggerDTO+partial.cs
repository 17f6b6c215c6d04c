/*
 * Supplies the trigger DTO's class key and its Job, SelectionScript and JobVariables members, with
 * each setter also marking the member's Set flag.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public partial class TriggerDTO : ADTObjectDTO
    {
        public override string ClassKeyName => "Trigger";

        public JobDTO Job { get => m_Job; set { m_Job = value; JobSet = true; } }
        public ScriptDTO SelectionScript { get => m_SelectionScript; set { m_SelectionScript = value; SelectionScriptSet = true; } }
        public DTOCollection<JobVariableDTO> JobVariables
        {
            get
            {
                // A null collection becomes an empty one on first read and is flagged as set, so
                // merely reading it marks it too.
                if (m_JobVariables == null)
                {
                    m_JobVariables = new DTOCollection<JobVariableDTO>();
                    JobVariablesSet = true;
                }
                return m_JobVariables;
            }
            set
            {
                m_JobVariables = value;
                JobVariablesSet = true;
            }
        }
    }
}
