/*
 * Returned by LoadSeries, carrying only an exception property.
 */
using System;

namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public class ImportToEViewsResult
    {
        public Exception Exception { get; set; }
    }
}
