/*
 * Supplies the class key of the variable condition DTO.
 */
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public partial class VariableConditionDTO : ConditionDTO
    {
        public override string ClassKeyName => "VariableCondition";
    }
}
