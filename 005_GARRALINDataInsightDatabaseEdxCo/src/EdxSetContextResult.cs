/*
 * Context write result; it adds nothing to the inherited error message and exception.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public class EdxSetContextResult : EdxContextAccessResult
    {
    }
}
