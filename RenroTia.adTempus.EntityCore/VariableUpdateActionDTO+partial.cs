/*
 * Supplies the variable update action DTO's class key and a TargetObject reference whose setter
 * marks TargetObjectSet.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public partial class VariableUpdateActionDTO : ResponseActionDTO
    {
        public override string ClassKeyName => "VariableUpdateAction";

        public ADTObjectDTO TargetObject { get => m_TargetObject; set { m_TargetObject = value; TargetObjectSet = true; } }
    }
}
