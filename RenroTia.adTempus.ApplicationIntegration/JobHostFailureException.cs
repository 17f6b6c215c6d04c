using System;
namespace RenroTia.adTempus.ApplicationIntegration
{
    //$BeginIgnoreXML
    /// <summary>
    /// Exception class indicating a failure in the job host
    /// </summary>
    public class JobHostFailureException : Exception
    {
        /// <summary>
        /// Internal so that only this assembly raises the exception; scripts can catch it but not
        /// create it.
        /// </summary>
        internal JobHostFailureException(string message) : base(message) { }
    }
    //$EndIgnoreXML
}
