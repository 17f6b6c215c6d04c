/*
 * Supplies the time criterion DTO's class key, a Schedule reference and a Times collection; their
 * setters mark the Set flags that WriteXml checks.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public partial class TimeCriterionDTO : ADTObjectDTO
    {
        public override string ClassKeyName => "TimeCriterion";

        public DTOCollection<SpecifyTimeCriterionTimeValueDTO> Times
        {
            get
            {
                // The first read of a null Times creates an empty collection and flags it as set.
                if (m_Times == null)
                {
                    m_Times = new DTOCollection<SpecifyTimeCriterionTimeValueDTO>();
                    TimesSet = true;
                }
                return m_Times;
            }
            set
            {
                m_Times = value;
                TimesSet = true;
            }
        }
        public ScheduleDTO Schedule { get => m_Schedule; set { m_Schedule = value; ScheduleSet = true; } }
    }
}
