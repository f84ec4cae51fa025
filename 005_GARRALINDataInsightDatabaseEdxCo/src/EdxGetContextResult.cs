/*
 * Context read result, adding a nullable mnemonic preference to the error fields.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public class EdxGetContextResult : EdxContextAccessResult
    {
        public MnemonicPreference? MnemonicPreference { get; set; }
    }
}
