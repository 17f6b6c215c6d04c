using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Transport {
   /// <summary>
   /// Represents a single object that contained matches
   /// </summary>
   [DataContract]
   public sealed class TokenFindResult {
      /// <summary>
      /// The OID of the object
      /// </summary>
      [DataMember]
      public OID ObjectOID { get; internal set; }

      /// <summary>
      /// The description of the object
      /// </summary>
      [DataMember]
      public string ObjectDescription { get; internal set; }

      /// <summary>
      /// The list of matches
      /// </summary>
      /// <value>The list of matches</value>
      [DataMember]
      public readonly List<TokenFindMatch> Matches = new List<TokenFindMatch>();

   }

   /// <summary>
   /// Represents a single match in searching for tokens
   /// </summary>
   [DataContract]
   public sealed class TokenFindMatch {
      /// <summary>
      /// The type of token
      /// </summary>
      [DataMember]
      public TextTokenType TokenType;

      /// <summary>
      /// The token including its delimiters.
      /// </summary>
      [DataMember]
      public string Token;

      /// <summary>
      /// The object in which the match occurred
      /// </summary>
      /// <value>The object oid</value>
      [DataMember]
      public OID ObjectOID;

      /// <summary>
      /// The parent (if any) of the object. For procedures, the parent job; for conditions, the procedure.
      /// </summary>
      /// <value>The parent in which the string occurred.</value>
      [DataMember]
      public OID ParentOID;

      /// <summary>
      /// The location in which the match was first found
      /// </summary>
      /// <value>The location of the match</value>
      [DataMember]
      public string Location;

      /// <summary>
      /// The field name containing the match.
      /// </summary>
      /// <value>The name of the field.</value>
      [DataMember]
      public string FieldName;

      /// <summary>
      /// The surrounding text of the match
      /// </summary>
      [DataMember]
      public string Context;

      /// <summary>
      /// The variable value if the token was a variable
      /// </summary>
      [DataMember]
      public string VariableValue;

      /// <summary>
      /// The serializer does not need this constructor. Keeping it public lets callers build a
      /// match and set its fields directly.
      /// </summary>
      public TokenFindMatch() {}
   }

   /// <summary>
   /// Holds a log message for per-session logging.
   /// </summary>
   [DataContract]
   public class TransportLogMessage {

      /// <summary>
      /// The major code
      /// </summary>
      [DataMember]
      public readonly int MessageClass;

      /// <summary>
      /// The message identifier
      /// </summary>
      [DataMember]
      public readonly int MessageID;

      /// <summary>
      /// The message
      /// </summary>
      [DataMember]
      public readonly Message Message;

      /// <summary>
      /// Creates a new object
      /// </summary>
      /// <param name="messageClass">The class</param>
      /// <param name="messageID">The message id.</param>
      /// <param name="message">The message</param>
      public TransportLogMessage(int messageClass, int messageID, Message message) {
         // All three fields are readonly, so they are set only here. Serialization writes them
         // directly, so a received instance carries the sender's values without this constructor
         // running. Message is stored as given and may be null.
         MessageClass = messageClass;
         MessageID = messageID;
         Message = message;
      }
   }
}
