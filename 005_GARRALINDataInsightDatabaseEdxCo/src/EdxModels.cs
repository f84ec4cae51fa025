using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    /// <summary>
    /// Members have no explicit values, so reordering or inserting one changes the numbers stored
    /// or sent for the existing ones.
    /// </summary>
    public enum MnemonicPreference
    {
        /// <summary>
        /// Refers to MACROECONOMIC OUTLOOKS
        /// </summary>
        DriMnemonic,
        /// <summary>
        /// Refers to Global Macroeconomic Outlooks
        /// </summary>
        WefaMnemonic,
    }

    /// <summary>
    /// Lists the series properties a caller can ask about; order sets the underlying integer, so
    /// append new members rather than insert.
    /// </summary>
    public enum TimeSeriesAttribute
    {
        Name,
        Banks,
        Concept,
        /// <summary>
        /// The listed numbers 0 to 5 are not the enum's own values; this member is itself 3.
        /// </summary>
        Conversion, //(0 - ActPrice, 1 - ActVars, 2 - FixedPrice, 3 - SAAR, 4 - SAWMar, 5 - Nominals)
        Distribution,
        EndDate,
        ExplorerLabel,
        Frequency,
        GeoLocation,
        Industry,
        KeyIndicator,
        LastUpdate,
        LongLabel,
        RealNominal,
        Scale,
        SeasonalAdjustment,
        SeriesType,
        ShortLabel,
        Source,
        StartDate,
        Unit,
        Symbol,
        FrequencyShort,
        Description,
        StartValue,
        LastValue,
        LastUpDated,
        UnitsShort,
    }

    /// <summary>
    /// Marked both Serializable and DataContract; under WCF only members with DataMember cross the
    /// wire.
    /// </summary>
    [Serializable]
    [DataContract]
    public class EViewsTimeSeriesDTO
    {
        /// <summary>
        /// Gets or sets EViews ID of this time series. This is attribute Display_Name.
        /// </summary>
        [DataMember]
        public string EViewsId { get; set; }

        /// <summary>
        /// Gets or sets the Series ID. This is the from the GARRALIN Economics and Country Risk
        /// database that identifies the series.  The SeriesId attribute is stored in the database.  
        /// The range of IDs from 10000 to 99999 is ENERGY, and the range from 100000 to 199999 is
        /// CAD.  The SeriesId is not available from the user interface.
        /// </summary>
        [DataMember]
        public ulong SeriesId { get; set; }

        /// <summary>
        /// Gets or sets series mnemonic. This is a code generated and assigned by EDX.
        /// </summary>
        [DataMember]
        public string SeriesMnemonic { get; set; }

        /// <summary>
        /// Gets or sets the series type, for example “F” (Forecast) or “A” (Actual).
        /// </summary>
        [DataMember]
        public string SeriesType { get; set; }

        /// <summary>
        /// Gets or sets the list of banks associated with this series.
        /// For most series there is only one Bank assigned.
        /// ENERGY has two validated series groups, namely OGJ and ES.
        /// </summary>
        [DataMember]
        public string[] SeriesBanks { get; set; }

        /// <summary>
        /// Gets or sets value of frequency attribute of this time series. This is attribute freq.
        /// </summary>
        [DataMember]
        public string FrequencyCode { get; set; }

        /// <summary>
        /// Gets or sets value of convert_hilo attribute of this time series.
        /// </summary>
        [DataMember]
        public int ConversionId { get; set; }

        /// <summary>
        /// Gets or sets value of convert_lohi attribute of this time series.
        /// </summary>
        [DataMember]
        public int DistributionId { get; set; }

        /// <summary>
        /// Gets or sets value of source attribute of this time series.
        /// </summary>
        [DataMember]
        public string[] Sources { get; set; }

        /// <summary>
        /// Gets or sets the attributes
        /// </summary>
        [DataMember]
        public Dictionary<string, object> Attributes { get; set; }

        /// <summary>
        /// Observation values in series order; the count and positions must match the dates the
        /// series declares.
        /// </summary>
        [DataMember]
        public List<double> Values { get; set; }

        /// <summary>
        /// Attributes and Values start empty rather than null, so callers can add to them at once.
        /// A deserializer that skips constructors can still leave them null.
        /// </summary>
        public EViewsTimeSeriesDTO()
        {
            Attributes = new Dictionary<string, object>();
            Values = new List<double>();
        }
    }
}
