/*
 * Holds a glucose unit and a time expression, with no logic.
 */
namespace TeldaLor.PcLink.Meter.Record
{
    public struct BGSystemFlag
    {
        public BGUnitEnum BGUnit;
        public TimeExpEnum TimeExpression;
    }
}
