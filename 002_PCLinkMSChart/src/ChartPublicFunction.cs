using System;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PcLink.Tests")]

namespace PCLinkMSChart
{
    /// <summary>
    /// Rules shared by the chart controls: the Y-axis step of each parameter and unit, and the
    /// rounding of averages.
    /// </summary>
    public class ChartPublicFunction
    {
        /// <summary>
        /// Fills rank with the Y-axis step (grid interval and zoom rounding unit) of the parameter
        /// in the unit; returns false, rank unchanged, where the pair has no step. BP_HR takes the
        /// blood-pressure unit and has one step whatever it is.
        /// </summary>
        public bool decideRank(LTParaEnum mPara, MPUnitEnum mUnit, ref float rank)
        {
            float r = 0;
            switch (mPara)
            {
                case LTParaEnum.Glucose: r = mUnit == MPUnitEnum.mgdl ? 20 : (mUnit == MPUnitEnum.mmol ? 2 : 0); break;
                case LTParaEnum.Ketone: if (mUnit == MPUnitEnum.mmol) r = 1; break;
                case LTParaEnum.CHOL: r = mUnit == MPUnitEnum.mgdl ? 50 : (mUnit == MPUnitEnum.mmol ? 1 : 0); break;
                case LTParaEnum.UA: r = mUnit == MPUnitEnum.mgdl ? 2 : (mUnit == MPUnitEnum.uM ? 100 : 0); break;
                case LTParaEnum.LAC: if (mUnit == MPUnitEnum.mmol) r = 2; break;
                case LTParaEnum.Hb: if (mUnit == MPUnitEnum.gdl) r = 2; break;
                case LTParaEnum.HCT: if (mUnit == MPUnitEnum.Percent) r = 10; break;
                case LTParaEnum.Irt: r = mUnit == MPUnitEnum.C ? 1 : (mUnit == MPUnitEnum.F ? 2 : 0); break;
                case LTParaEnum.BP: r = mUnit == MPUnitEnum.mmHg ? 20 : (mUnit == MPUnitEnum.Kpa ? 2 : 0); break;
                case LTParaEnum.BP_HR: r = 10; break;
                case LTParaEnum.CRE: if (mUnit == MPUnitEnum.mmol) r = 0.2f; break;
                case LTParaEnum.INR: if (mUnit == MPUnitEnum.INR) r = 1; break;
                case LTParaEnum.ALB: if (mUnit == MPUnitEnum.gdl) r = 1; break;
            }
            if (r <= 0) { return false; }
            rank = r;
            return true;
        }

        /// <summary>
        /// Rounds to the given number of decimals, halves away from zero: 365 / 3 gives 121.7.
        /// </summary>
        public static float ProRound(float v, int digits)
        {
            return (float)Math.Round((double)v, digits, MidpointRounding.AwayFromZero);
        }
    }
}
