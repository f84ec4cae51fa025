/*
 * Converts column-layout preferences between string arrays and lists of TimeSeriesAttribute
 * values. ToSection parses each name, ignoring case, and keeps only names that parse as the enum,
 * reporting each failure as a Warning. FromSection turns enum values back into their member names.
 * Create builds its defaults as a section and passes them through FromSection, so defaults and
 * stored values share one conversion.
 */
using System.Collections.Generic;
using System.Linq;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class ProfileConfigBuilder : IProfileConfigBuilder
    {
        /// <summary>
        /// The default leaves ColumnsOrder null, which FromSection keeps as null, and lists seven
        /// visible columns.
        /// </summary>
        public ProfileConfig Create()
        {
            var configSection = new ProfileConfigSection
            {
                ColumnsOrder = null,
                VisibleColumns = DefaultVisibleColumns()
            };

            return FromSection(configSection);
        }

        public ProfileConfigSection ToSection(ProfileConfig config, IList<IConfigIssue> configIssues)
        {
            // Both lists start empty, so a null input array becomes an empty list rather than
            // null; a later FromSection then gives empty arrays where the input was null.
            var configSection = new ProfileConfigSection
            {
                ColumnsOrder = new List<TimeSeriesAttribute>(),
                VisibleColumns = new List<TimeSeriesAttribute>()
            };

            TimeSeriesAttribute columnInOrder;
            if (config.ColumnsOrder != null)
            {
                foreach (var columnName in config.ColumnsOrder)
                {
                    // Case is ignored, so "symbol" parses as Symbol and FromSection later writes
                    // it back as "Symbol"; duplicates are kept. Enum.TryParse also accepts numeric
                    // strings.
                    if (System.Enum.TryParse(columnName, true, out columnInOrder))
                    {
                        configSection.ColumnsOrder.Add(columnInOrder);
                    }
                    else
                    {
                        configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, string.Format("Column name in order is invalid: {0}", columnName)));
                    }
                }
            }

            TimeSeriesAttribute visibleColumn;
            if (config.VisibleColumns != null)
            {
                foreach (var columnName in config.VisibleColumns)
                {
                    if (System.Enum.TryParse(columnName, true, out visibleColumn))
                    {
                        configSection.VisibleColumns.Add(visibleColumn);
                    }
                    else
                    {
                        configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, string.Format("Visible column name is invalid: {0}", columnName)));
                    }
                }
            }

            return configSection;
        }

        /// <summary>
        /// Null lists stay null; otherwise each value becomes its enum member name, keeping the
        /// original order.
        /// </summary>
        public ProfileConfig FromSection(ProfileConfigSection configSection)
        {
            var configColumnsOrder = configSection.ColumnsOrder != null
                ? configSection.ColumnsOrder.Select(i => i.ToString()).ToArray()
                : null;

            var configVisibleColumns = configSection.VisibleColumns != null
                ? configSection.VisibleColumns.Select(i => i.ToString()).ToArray()
                : null;

            return new ProfileConfig
            {
                ColumnsOrder = configColumnsOrder,
                VisibleColumns= configVisibleColumns
            };
        }

        /// <summary>
        /// Returns a new list on each call, so a caller may change it without affecting later
        /// defaults.
        /// </summary>
        private IList<TimeSeriesAttribute> DefaultVisibleColumns()
        {
            return new List<TimeSeriesAttribute>
            {
                TimeSeriesAttribute.Symbol,
                TimeSeriesAttribute.FrequencyShort,
                TimeSeriesAttribute.Description,
                TimeSeriesAttribute.StartValue,
                TimeSeriesAttribute.LastValue,
                TimeSeriesAttribute.LastUpDated,
                TimeSeriesAttribute.UnitsShort
            };
        }
    }
}
