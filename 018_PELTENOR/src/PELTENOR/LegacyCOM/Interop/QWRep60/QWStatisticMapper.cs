/*
 * Copies the four statistic properties of a QwRep60.QWStatProp into a new QWStatisticWrapper,
 * turning StatType into an int with Convert.ToInt32; a null source throws NullReferenceException.
 */
using System;

namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public class QWStatisticMapper
    {
        public QWStatisticWrapper MapFromStatistic(QwRep60.QWStatProp source)
        {
            return new QWStatisticWrapper
            {
                Abbreviation = source.Abbreviation,
                Description = source.Description,
                Enabled = source.Enabled,
                StatType = Convert.ToInt32(source.StatType)
            };
        }
    }


}
