/*
 * Contract for a clearable, copyable login and password pair with a blankness test.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public interface ICredentials
    {
        string Login { get; set; }

        string Password { get; set; }

        bool AreEmpty { get; }

        void Clear();

        ICredentials Copy();
    }
}
