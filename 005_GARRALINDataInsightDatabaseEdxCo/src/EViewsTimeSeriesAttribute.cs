/*
 * Names the standard EViews time series attributes, such as display name, frequency, start, end
 * and conversion settings.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public enum EViewsTimeSeriesAttribute
    {
        Display_Name,
        Type,
        Freq,
        Start,
        End,
        Last_Update,
        Obs,
        Convert_HiLo,
        Convert_LoHi,
        Description,
        Source,
        Units,
        Remarks,
        History,
        LinkId,
    }
}
