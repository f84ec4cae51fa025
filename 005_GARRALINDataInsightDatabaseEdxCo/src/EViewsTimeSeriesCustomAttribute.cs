/*
 * Names three custom series attributes: banks, scale and explorer label.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public enum EViewsTimeSeriesCustomAttribute
    {
        Banks,
        Scale,
        ExplorerLabel,
    }
}
