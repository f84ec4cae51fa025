/*
 * Defines a WCF service contract: a test call returning a long, loading series DTOs into EViews,
 * showing the database, and reading or setting the mnemonic preference.
 */
using System.Collections.Generic;
using System.ServiceModel;

namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    [ServiceContract]
    public interface IServiceGARRALINDatabaseEdx
    {
        [OperationContract]
        long Test();

        [OperationContract]
        ImportToEViewsResult LoadSeries(IList<EViewsTimeSeriesDTO> series);

        [OperationContract]
        void ShowDatabase();

        [OperationContract]
        EdxSetContextResult SetMnemonicPreference(MnemonicPreference mnemonicPreference);

        [OperationContract]
        EdxGetContextResult GetMnemonicPreference();
    }
}
