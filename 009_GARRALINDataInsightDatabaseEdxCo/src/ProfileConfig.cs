/*
 * Column layout preferences kept as attribute name strings: display order and the visible set.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class ProfileConfig
    {
        public string[] ColumnsOrder { get; set; }
        public string[] VisibleColumns { get; set; }
    }
}
