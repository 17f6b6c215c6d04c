using System;
using System.ServiceModel;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Notification;

namespace RenroTia.adTempus.Transport {

   /// <summary>
   /// Defines a set of services that are available to integrations.
   /// </summary>
   [ServiceContract(Namespace = "http://schemas.example/adTempus/4.0", SessionMode = SessionMode.Allowed)]
   public interface IApplicationIntegrationServices {
      /// <summary>
      /// Sets a checkpoint to be captured for potential rewind.
      /// </summary>
      /// <param name="token">The session token</param>
      /// <param name="checkpoint">Checkpoint value</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SetCheckpoint(ApplicationIntegrationSessionToken token, string checkpoint);

      /// <summary>
      /// Determines if the session is still active
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <returns>True if the the session is active, false otherwise.</returns>
      [OperationContract]
      [FaultContract(typeof(Message))]
      bool IsActive(ApplicationIntegrationSessionToken token);

      /// <summary>
      /// Sets the value of one of the integration-modifiable variables.
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <param name="name">The name of the variable</param>
      /// <param name="value">The value of the variable</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SetJobVariable(ApplicationIntegrationSessionToken token, string name, string value);

      /// <summary>
      /// Logs a message.
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <param name="messageType">The kind of message</param>
      /// <param name="messageCode">The message code</param>
      /// <param name="message">The message being sent.</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void LogMessage(ApplicationIntegrationSessionToken token, MessageType messageType, int messageCode, string message);

      /// <summary>
      /// Captures a file as an object file during a Run Program step.
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <param name="fileToCapture">The file to capture.</param>
      /// <param name="displayName">The display name to capture it under</param>
      /// <param name="originalPath">The original path name for cataloguing purposes.</param>
      /// <param name="fileDate">The date of the file, or null.</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void CaptureFile(ApplicationIntegrationSessionToken token, string fileToCapture, string displayName, string originalPath, DateTime? fileDate);

      /// <summary>
      /// Replaces variables in the source string
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <param name="sourceString">The source string to look for variable tokens</param>
      /// <returns>The replaced string</returns>
      [OperationContract]
      [FaultContract(typeof(Message))]
      string ReplaceVariableTokens(ApplicationIntegrationSessionToken token, string sourceString);

      /// <summary>
      /// Sends a notification message to the notification engine
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <param name="message">The message to send.</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SendNotificationMessage(ApplicationIntegrationSessionToken token, NotificationMessage message);

      /// <summary>
      /// Sets an additional key/value pair to the capture of job session properties.
      /// </summary>
      /// <param name="token">The session token</param>
      /// <param name="key">The name of the key</param>
      /// <param name="value">The value associated with the key</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SetAdditionalResult(ApplicationIntegrationSessionToken token, string key, string value);

      /// <summary>
      /// Gets the session properties
      /// </summary>
      /// <param name="token">The token identifying the session.</param>
      /// <returns>The properties associated with the session</returns>
      [OperationContract]
      [FaultContract(typeof(Message))]
      ApplicationIntegrationSessionProperties GetSessionProperties(ApplicationIntegrationSessionToken token);

      /// <summary>
      /// Overrides the outcome of a script step.
      /// </summary>
      /// <param name="token">The token</param>
      /// <param name="outcome">The desired outcome.</param>
      /// <param name="message">A message to be recorded, and subject to alerts.</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SetStepOutcome(ApplicationIntegrationSessionToken token, ExecutionOutcome outcome, string message = null);

      /// <summary>
      /// Overrides the outcome of the job.
      /// </summary>
      /// <param name="token">The token</param>
      /// <param name="outcome">The desired outcome.</param>
      /// <param name="message">A message to be recorded, and subject to alerts.</param>
      [OperationContract]
      [FaultContract(typeof(Message))]
      void SetJobOutcome(ApplicationIntegrationSessionToken token, ExecutionOutcome outcome, string message = null);
   }
}
