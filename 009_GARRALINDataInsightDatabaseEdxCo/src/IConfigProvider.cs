/*
 * Exposes the shared, environment and profile sections that Load fills; the only save operation
 * offered is SaveProfile.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IConfigProvider
    {
        CommonConfigSection CommonConfig { get; }
        EnvironmentConfigSection EnvironmentConfig { get; }
        ProfileConfigSection ProfileConfig { get; }
        void Load();
        void SaveProfile();
    }
}
