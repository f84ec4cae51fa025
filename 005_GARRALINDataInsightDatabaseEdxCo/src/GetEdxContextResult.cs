namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
}
