/*
 * Base result for context calls, holding an error message and exception.
 */
using System;

namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public abstract class EdxContextAccessResult
    {
        public string ErrorMessage { get; set; }
        public Exception Exception { get; set; }
    }
}
