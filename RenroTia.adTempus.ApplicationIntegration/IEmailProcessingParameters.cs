/*
 * Read-only view an E-Mail Processing script gets: the mail message and its body as plain text.
 */
using System.Net.Mail;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.ApplicationIntegration
{
    public interface IEmailProcessingParameters : IScriptParameters
    {
        MailMessage Message { get; }
        string MessageBodyPlainText { get; }
    }
}
