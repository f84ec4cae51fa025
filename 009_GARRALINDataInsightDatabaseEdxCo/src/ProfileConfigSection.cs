/*
 * Per-user grid layout: the order of the time series columns and which of them are visible.
 */
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ProfileConfigSection
	{
		public IList<TimeSeriesAttribute> ColumnsOrder { get; set; }
		public IList<TimeSeriesAttribute> VisibleColumns { get; set; }
	}
}
