/*
 * Server environments that configuration can target; EnvironmentHelper treats PROD as the default.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public enum ServerEnvironment
    {
        DEV,
        QA,
        PROD
    }
}
