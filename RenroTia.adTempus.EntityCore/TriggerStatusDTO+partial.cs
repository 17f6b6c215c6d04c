/*
 * Supplies the trigger status DTO's class key and a Trigger reference whose setter marks
 * TriggerSet.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public partial class TriggerStatusDTO : ADTObjectDTO
    {
        public override string ClassKeyName => "TriggerStatus";

        public TriggerDTO Trigger { get => m_Trigger; set { m_Trigger = value; TriggerSet = true; } }
    }
}
