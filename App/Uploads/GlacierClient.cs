/*
 * Builds, signs and sends HTTP requests to the Glacier REST service for vault, archive, job,
 * notification and multipart upload operations, then parses the JSON or XML replies into result
 * fields and entry lists and forwards listed items to an optional listener. Each public operation
 * stores its arguments in fields, sets the operation code and calls SendRequest. SendRequest
 * clears old results, builds the URL, headers and body from that shared state, signs, executes and
 * parses the reply according to the same code. Archive and part bodies carry tree hashes, computed
 * by hashing 1 MiB chunks and folding the digests pairwise. For a multipart upload,
 * InitiateMultipartUpload resets the running size and hash list, each UploadMultipartPart appends
 * to them, and CompleteMultipartUpload sends their combined tree hash and total size.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Windows.Forms;
using System.Runtime.InteropServices;


namespace App.Uploads
{
	/// <summary>
	/// The owner passed to the constructor doubles as the event listener when it implements
	/// GlacierEventListener; otherwise the Raise methods at the end do nothing.
	/// </summary>
	internal sealed class GlacierClient : PathParser
	{
		//Properties
		private EntryList jobs = new EntryList();
		/// <summary>
		/// Returns the live list itself, so a later request clears or extends the same instance the
		/// caller holds.
		/// </summary>
		public EntryList GetJobs()
		{
			return jobs;
		}

		/// <summary>
		/// 1 sends completed=true, 2 sends completed=false, and any other value sends no completed
		/// query parameter.
		/// </summary>
		private int completionFilter;
		/// <summary>
		/// 1, 2 and 3 map to the InProgress, Succeeded and Failed status codes in the ListJobs
		/// query; other values add no filter.
		/// </summary>
		private int statusFilter;
		/// <summary>
		/// Set by each public operation just before SendRequest; BuildUrl, GetHttpMethod,
		/// BuildHeaders, BuildBody, ClearResults and the parsing switch all select their case by
		/// it.
		/// </summary>
		private int operation;
		/// <summary>
		/// 0 builds an archive-retrieval job body and 1 an inventory-retrieval body; any other
		/// value leaves the InitiateJob body empty.
		/// </summary>
		private int jobType;
		/// <summary>
		/// Used as a zero-based multiplier of the part size to get the Content-Range start of an
		/// uploaded part.
		/// </summary>
		private int partNumber;
		/// <summary>
		/// A limit is put in the query only when the value is between 1 and 999, so the default of
		/// 1000 sends none.
		/// </summary>
		private int maxVaultResults;
		private int maxJobResults;
		private int maxPartResults;
		private int maxUploadResults;
		/// <summary>
		/// 0 gives JSON and 1 gives CSV as the inventory job Format; other values write an empty
		/// format.
		/// </summary>
		private int inventoryFormat;
		/// <summary>
		/// Part size in megabytes; BuildHeaders and BuildBody multiply it by 1024 * 1024, so the
		/// default 1 means 1048576 bytes.
		/// </summary>
		private int partSizeMb;
		private EntryList uploads = new EntryList();
		public EntryList GetUploads()
		{
			return uploads;
		}

		/// <summary>
		/// Filled by ParsePartList; CollectPartHashes rebuilds the completion hash and size from it
		/// when it is not empty.
		/// </summary>
		private EntryList parts = new EntryList();
		public EntryList GetParts()
		{
			return parts;
		}

		/// <summary>
		/// Running byte total of a multipart upload: zeroed by InitiateMultipartUpload, increased
		/// by each part body, or recomputed from listed parts, and sent as x-amz-archive-size on
		/// completion.
		/// </summary>
		private long archiveSize;
		/// <summary>
		/// Chooses https or http when UpdateBaseUrl rebuilds the endpoint.
		/// </summary>
		private bool useSsl;
		private SignatureBuilder signer;
		/// <summary>
		/// Execute parses each response into whichever reader matches its Content-Type, and isJson
		/// tells ReadValue and CountItems which one to query.
		/// </summary>
		private XmlPathReader xmlReader;
		private JsonPathReader jsonReader;
		private bool isJson;
		private EntryList vaults = new EntryList();
		private NotificationConfig notificationConfig = new NotificationConfig();
		private TextBuilder requestId = new TextBuilder();
		/// <summary>
		/// Supplies request data when no file or stream is set, and receives binary job output.
		/// </summary>
		private ByteBuffer payload = new ByteBuffer();
		/// <summary>
		/// Receives job output whose Content-Type is not application/octet-stream.
		/// </summary>
		private TextBuilder responseText = new TextBuilder();
		/// <summary>
		/// The marker fields hold the Marker value returned by the last list call and are sent back
		/// as the marker query parameter; a non-empty one makes the matching Has method return
		/// true.
		/// </summary>
		private TextBuilder vaultMarker = new TextBuilder();
		private TextBuilder jobMarker = new TextBuilder();
		private TextBuilder partMarker = new TextBuilder();
		private TextBuilder uploadMarker = new TextBuilder();
		private TextBuilder archiveId = new TextBuilder();
		private TextBuilder snsTopic = new TextBuilder();
		private TextBuilder vaultName = new TextBuilder();
		private TextBuilder archiveDescription = new TextBuilder();
		/// <summary>
		/// Filled from the x-amz-sha256-tree-hash response header after job output and part
		/// uploads.
		/// </summary>
		private TextBuilder treeHash = new TextBuilder();
		private TextBuilder uploadId = new TextBuilder();
		private TextBuilder jobId = new TextBuilder();
		private TextBuilder retrievalByteRange = new TextBuilder();
		private TextBuilder outputByteRange = new TextBuilder();
		private TextBuilder jobDescription = new TextBuilder();
		/// <summary>
		/// Hex SHA-256 of the request body, written by BuildBody and read by SignRequest, so the
		/// body must be built before signing.
		/// </summary>
		private TextBuilder contentHash = new TextBuilder();
		private TextBuilder location = new TextBuilder();
		/// <summary>
		/// Raw tree hashes of multipart parts, appended in the order they were uploaded or listed,
		/// not sorted by part number.
		/// </summary>
		private StringList partHashes = new StringList();
		private TextBuilder baseUrl = new TextBuilder();
		/// <summary>
		/// Extra header lines that BuildHeaders parses and adds to every request.
		/// </summary>
		private TextBuilder rawHeaders = new TextBuilder();
		private TextBuilder region = new TextBuilder();
		private TextBuilder accountId = new TextBuilder();
		private TextBuilder accessKey = new TextBuilder();

		public NotificationConfig GetNotificationConfig()
		{
			return notificationConfig;
		}

		public void SetNotificationConfig(NotificationConfig value)
		{
			notificationConfig = value;
		}

		public string AccountId()
		{
			return accountId.GetString();
		}

		/// <summary>
		/// The trimmed value reaches the signer only when ResetSigner runs, which SignRequest does
		/// before every request.
		/// </summary>
		public void SetAccountId(string value)
		{
			accountId.Assign(value);
			accountId.Trim();
		}

		public string GetRawResponseHeaders()
		{
			return rawHeaders.GetString();
		}

		public void SetRawResponseHeaders(string value)
		{
			rawHeaders.Assign(value);
		}

		public byte[] ReadPayload()
		{
			return payload.ToArray();
		}

		public void SetPayload(byte[] value)
		{
			payload.Set(value);
		}

		public string GetBaseUrl()
		{
			return baseUrl.GetString();
		}

		public void SetBaseUrl(string value)
		{
			baseUrl.Assign(value);
			baseUrl.Trim();
			if (baseUrl.EndsWith("/"))
			{
				baseUrl.KeepRange(0, baseUrl.Length() - 1);
			}
		}

		/// <summary>
		/// Converts the stored text job output back to bytes with Codec.ToBytes.
		/// </summary>
		public byte[] GetResponseBytes()
		{
			return Codec.ToBytes(responseText.GetString());
		}

		public string GetJobMarker()
		{
			return jobMarker.GetString();
		}

		public void SetJobMarker(string value)
		{
			jobMarker.Assign(value);
		}

		public string GetUploadMarker()
		{
			return uploadMarker.GetString();
		}

		public void SetUploadMarker(string value)
		{
			uploadMarker.Assign(value);
		}

		public string GetPartMarker()
		{
			return partMarker.GetString();
		}

		public void SetPartMarker(string value)
		{
			partMarker.Assign(value);
		}

		public string GetRegion()
		{
			return region.GetString();
		}

		/// <summary>
		/// Normalizes to lower case, maps empty to us-east-1 and the short form "eu" to eu-west-1,
		/// then rebuilds the base URL, which replaces any URL set earlier through SetBaseUrl.
		/// </summary>
		public void SetRegion(string value)
		{
			region.Assign(value);
			region.ToLower();
			bool matches = region.Length() == 0;
			if (matches)
			{
				region.Assign("us-east-1");
			}
			matches = region.EqualsText("eu");
			if (matches)
			{
				region.Assign("eu-west-1");
			}
			UpdateBaseUrl();
		}

		public string GetAccessKey()
		{
			return accessKey.GetString();
		}

		public void SetAccessKey(string value)
		{
			accessKey.Assign(value);
			accessKey.Trim();
		}

		public bool GetUseSsl()
		{
			return useSsl;
		}

		/// <summary>
		/// Also rebuilds the base URL, so a custom URL set before this call is overwritten.
		/// </summary>
		public void SetUseSsl(bool value)
		{
			useSsl = value;
			UpdateBaseUrl();
		}

		public EntryList GetVaults()
		{
			return vaults;
		}

		public string GetVaultMarker()
		{
			return vaultMarker.GetString();
		}

		public void SetVaultMarker(string value)
		{
			vaultMarker.Assign(value);
		}

		//Constructors/Finalizers
		public GlacierClient(object owner, object context) : base(owner, context)
		{
			// Without this cast the listener stays null and no list events are forwarded.
			if(owner is GlacierEventListener) listener = (GlacierEventListener)owner;
			signer = new SignatureBuilder(context);
			xmlReader = new XmlPathReader(null, this);
			jsonReader = new JsonPathReader(null, this);
			Reset();
		}
		//Methods
		private GlacierEventListener listener = null;

		/// <summary>
		/// The base transfer state is reset first, then this class restores its own defaults.
		/// </summary>
		public override void ResetTransfer()
		{
			base.ResetTransfer();
			Reset();
		}

		private void Reset()
		{
			statusFilter = 0;
			completionFilter = 0;
			operation = 0;
			jobType = 0;
			partNumber = 0;
			// These defaults of 1000 mean no limit query parameter, because BuildUrl sends a limit
			// only below 1000.
			maxVaultResults = 1000;
			maxJobResults = 1000;
			maxPartResults = 1000;
			maxUploadResults = 1000;
			inventoryFormat = 0;
			partSizeMb = 1;
			archiveSize = 0;
			// useSsl must be true before SetRegion below, since SetRegion builds the https base
			// URL from it.
			useSsl = true;
			isJson = false;
			jobs.Clear();
			uploads.Clear();
			parts.Clear();
			vaults.Clear();
			notificationConfig.Clear();
			requestId.Clear();
			payload.Clear();
			responseText.Clear();
			vaultMarker.Clear();
			jobMarker.Clear();
			partMarker.Clear();
			uploadMarker.Clear();
			archiveId.Clear();
			snsTopic.Clear();
			vaultName.Clear();
			archiveDescription.Clear();
			treeHash.Clear();
			uploadId.Clear();
			jobId.Clear();
			retrievalByteRange.Clear();
			outputByteRange.Clear();
			jobDescription.Clear();
			location.Clear();
			rawHeaders.Clear();
			// Credentials are cleared before ResetSigner so the signer is reset with empty ones.
			accountId.Clear();
			accessKey.Clear();
			// Rebuilds the base URL from the region and useSsl set above.
			SetRegion("us-east-1");
			SetBufferSize(64000);
			SetFollowRedirects(1);
			// ResetSigner reads AccountId and GetAccessKey, so it must follow the clears of those
			// fields.
			ResetSigner();
		}

		/// <summary>
		/// The read-only entries answer only reads. A write to them falls through to base.GetAttributeValue.
		/// Settable entries return an empty string after a write.
		/// </summary>
		protected internal override string GetAttributeValue(ConfigProperty property)
		{
			// The paged flags below report whether the last list reply left a non-empty marker for
			// the next page.
			if(property.IsNamed("RequestId") && property.IsQuery())
			{
				return requestId.GetString();
			}
			if(property.IsNamed("LocationURI") && property.IsQuery())
			{
				return location.GetString();
			}
			if(property.IsNamed("IsVaultPaged") && property.IsQuery())
			{
				return (HasVaults() ? "True" : "False");
			}
			if(property.IsNamed("IsJobPaged") && property.IsQuery())
			{
				return (HasJobs() ? "True" : "False");
			}
			if(property.IsNamed("IsPartPaged") && property.IsQuery())
			{
				return (HasParts() ? "True" : "False");
			}
			if(property.IsNamed("IsMultipartUploadPaged") && property.IsQuery())
			{
				return (HasMultipartUploads() ? "True" : "False");
			}
			// A written limit is stored without a range check; BuildUrl ignores values that are 0
			// or less or 1000 and above.
			if(property.IsNamed("MaxListVaultResults"))
			{
				if(property.IsQuery()) return "" + maxVaultResults;
				maxVaultResults = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("MaxListJobResults"))
			{
				if(property.IsQuery()) return "" + maxJobResults;
				maxJobResults = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("MaxListPartResults"))
			{
				if(property.IsQuery()) return "" + maxPartResults;
				maxPartResults = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("MaxListMultipartUploadResults"))
			{
				if(property.IsQuery()) return "" + maxUploadResults;
				maxUploadResults = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("JobRetrievalByteRange"))
			{
				if(property.IsQuery()) return retrievalByteRange.GetString();
				retrievalByteRange.Assign(property.GetValue());
				return "";
			}
			if(property.IsNamed("JobOutputByteRange"))
			{
				if(property.IsQuery()) return outputByteRange.GetString();
				outputByteRange.Assign(property.GetValue());
				return "";
			}
			if(property.IsNamed("JobDescription"))
			{
				if(property.IsQuery()) return jobDescription.GetString();
				jobDescription.Assign(property.GetValue());
				return "";
			}
			if(property.IsNamed("JobInventoryFormat"))
			{
				if(property.IsQuery()) return "" + inventoryFormat;
				inventoryFormat = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("PartSize"))
			{
				if(property.IsQuery()) return "" + partSizeMb;
				partSizeMb = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("JobCompletionFilter"))
			{
				if(property.IsQuery()) return "" + completionFilter;
				completionFilter = property.GetIntValue();
				return "";
			}
			if(property.IsNamed("JobStatusFilter"))
			{
				if(property.IsQuery()) return "" + statusFilter;
				statusFilter = property.GetIntValue();
				return "";
			}
			// Writes pass through SetBaseUrl, so the value is trimmed and loses one trailing
			// slash.
			if(property.IsNamed("URL"))
			{
				if(property.IsQuery()) return GetBaseUrl();
				SetBaseUrl(property.GetValue());
				return "";
			}
			if(property.IsNamed("RawRequest") || property.IsNamed("FullRequest"))
			{
				// Reading or writing either request name throws 602 unless request capture is on.
				if (!IsCapturing()) throw new ProviderException(602, "You must set TransferredRequest to On first.");
				// The captured headers and body are decoded as Latin-1 and joined with nothing
				// between them.
				if(property.IsQuery()) return Codec.FromLatin1(capturedRequestHeaders) + Codec.FromLatin1(capturedRequestBody.ToArray());
				return "";
			}
			if(property.IsNamed("RawResponse") || property.IsNamed("FullResponse"))
			{
				// Rebuilds the response as status line, CRLF, headers, CRLF, then the body decoded
				// as UTF-8.
				if(property.IsQuery()) return GetStatusLine() + "\r\n" + GetRawHeaders() + "\r\n" + Codec.FromUtf8(GetResponseBody());
				return "";
			}
			// Both signing values come from the signer, which SignRequest refills on each request.
			if(property.IsNamed("LastCanonicalRequest") && property.IsQuery())
			{
				return signer.GetCanonicalRequest();
			}
			if(property.IsNamed("LastStringToSign") && property.IsQuery())
			{
				return signer.GetStringToSign();
			}

			// Unmatched names, and writes to the read-only names above, are handled by the base
			// class.
			return base.GetAttributeValue(property);
		}

		/// <summary>
		/// The fields are assigned before validation, so an invalid vault name throws 202 with the
		/// fields already changed but no request sent.
		/// </summary>
		public void AbortMultipartUpload(string vault, string multipartUploadId)
		{
			operation = 16;
			vaultName.Assign(vault);
			uploadId.Assign(multipartUploadId);
			ValidateVaultName(vault);
			SendRequest();
		}

		/// <summary>
		/// Sends the total size and combined tree hash of the parts, and returns the archive id
		/// taken from the x-amz-archive-id response header.
		/// </summary>
		public string CompleteMultipartUpload(string vault, string multipartUploadId)
		{
			string result = "";
			operation = 15;
			vaultName.Assign(vault);
			uploadId.Assign(multipartUploadId);
			ValidateVaultName(vault);
			// With a non-empty parts list from ListParts, the size and hashes are rebuilt from it;
			// with an empty list, the totals gathered by UploadMultipartPart calls are kept.
			CollectPartHashes();
			SendRequest();
			result = archiveId.GetString();
			return result;
		}

		/// <summary>
		/// The type picks the job body in BuildBody; the description, byte range and inventory
		/// format come from attribute settings, and the job id comes from the x-amz-job-id header.
		/// </summary>
		public string InitiateJob(string vault, int type, string archive, string topic)
		{
			string result = "";
			operation = 10;
			jobType = type;
			vaultName.Assign(vault);
			archiveId.Assign(archive);
			snsTopic.Assign(topic);
			ValidateVaultName(vault);
			SendRequest();
			result = jobId.GetString();
			return result;
		}

		public void CreateVault(string vault)
		{
			operation = 1;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void DeleteArchive(string vault, string archive)
		{
			operation = 9;
			vaultName.Assign(vault);
			archiveId.Assign(archive);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void DeleteVaultNotifications(string vault)
		{
			operation = 7;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void DeleteVault(string vault)
		{
			operation = 2;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void DescribeJob(string vault, string job)
		{
			operation = 11;
			vaultName.Assign(vault);
			jobId.Assign(job);
			ValidateVaultName(vault);
			SendRequest();
		}

		/// <summary>
		/// The payload is emptied before the request and ResetForNewTransfer() runs even if the request throws.
		/// After the request, a binary output keeps the payload and drops the text, and any other
		/// output does the reverse.
		/// </summary>
		public void GetJobOutput(string vault, string job)
		{
			operation = 12;
			vaultName.Assign(vault);
			jobId.Assign(job);
			ValidateVaultName(vault);
			// The download is started before the request so the response is written to the chosen
			// target.
			StartDownload(true);
			payload.Clear();
			try
			{
				SendRequest();
			}
			finally
			{
				ResetForNewTransfer();
			}
			TextBuilder contentType = new TextBuilder();
			// The Content-Type is read again after the request to decide which of payload and
			// responseText to keep.
			contentType.Assign(FindHeaderValue("Content-Type"));
			bool isBinary = contentType.Contains("application/octet-stream");
			if(isBinary)
			{
				treeHash.Assign(FindHeaderValue("x-amz-sha256-tree-hash"));
			}
			// When neither a temp file nor a download stream received the data but a local file is
			// set, the local file is made to exist and the unused buffer is emptied.
			if(false == (DownloadTempFile.Length() > 0 || DownloadStream != null))
			{
				if(base.LocalFile.GetLength() > 0)
				{
					EnsureLocalFileExists();
					if(isBinary)
					{
						responseText.Clear();
					}
					else
					{
						payload.Clear();
					}
				}
			}
			// Output that landed in a temp file is passed through ProcessEncryption into payload,
			// then the file is deleted and its name cleared so the next download starts without
			// it.
			if(DownloadTempFile.Length() > 0)
			{
				payload.Clear();
				responseText.Clear();
				ProcessEncryption(DownloadTempFile.GetString(), false, payload, null);
				DeleteLocalFile(DownloadTempFile.GetString());
				DownloadTempFile.Clear();
			}
		}

		public void GetVaultNotifications(string vault)
		{
			operation = 6;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		/// <summary>
		/// No ValidateVaultName call here, so the name reaches the URL only through UrlEncode in
		/// BuildUrl.
		/// </summary>
		public void DescribeVault(string vault)
		{
			operation = 3;
			vaultName.Assign(vault);
			SendRequest();
		}

		/// <summary>
		/// Filters, marker and limit set earlier are sent as query parameters by BuildUrl.
		/// </summary>
		public void ListJobs(string vault)
		{
			operation = 13;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void ListMultipartUploads(string vault)
		{
			operation = 18;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			SendRequest();
		}

		public void ListParts(string vault, string multipartUploadId)
		{
			operation = 17;
			vaultName.Assign(vault);
			uploadId.Assign(multipartUploadId);
			ValidateVaultName(vault);
			SendRequest();
		}

		/// <summary>
		/// No vault is involved; the vault marker and limit make the query for the next page.
		/// </summary>
		public void ListVaults()
		{
			operation = 4;
			SendRequest();
		}

		/// <summary>
		/// The topic and events come from notificationConfig, and ValidateSnsTopic throws 202
		/// before any request when the topic lacks the arn:aws:sns prefix.
		/// </summary>
		public void SetVaultNotifications(string vault)
		{
			operation = 5;
			vaultName.Assign(vault);
			ValidateVaultName(vault);
			ValidateSnsTopic();
			SendRequest();
		}

		public string InitiateMultipartUpload(string vault, string description)
		{
			string result = "";
			operation = 14;
			// Starts a new running size and hash list for the UploadMultipartPart calls that
			// follow.
			archiveSize = 0;
			partHashes.RemoveAll();
			vaultName.Assign(vault);
			archiveDescription.Assign(description);
			ValidateVaultName(vault);
			SendRequest();
			result = uploadId.GetString();
			return result;
		}

		/// <summary>
		/// The archive data comes from ReadRequestData during BuildBody, and the result is the
		/// x-amz-archive-id response header.
		/// </summary>
		public string UploadArchive(string vault, string description)
		{
			string result = "";
			operation = 8;
			vaultName.Assign(vault);
			archiveDescription.Assign(description);
			ValidateVaultName(vault);
			SendRequest();
			result = archiveId.GetString();
			return result;
		}

		/// <summary>
		/// As its message states, this is refused with code 601 when HasEncryptionInput() holds, before any request
		/// state is changed.
		/// </summary>
		public void UploadMultipartPart(string vault, string multipartUploadId, int part)
		{
			if(HasEncryptionInput())
			{
				throw new ProviderException(601, "Encryption is not supported for multipart " + "uploads.");
			}
			operation = 19;
			partNumber = part;
			vaultName.Assign(vault);
			uploadId.Assign(multipartUploadId);
			ValidateVaultName(vault);
			SendRequest();
		}

		/// <summary>
		/// Encodes into the shared ScratchBuffer and copies the result out before the buffer is
		/// reused.
		/// </summary>
		private string UrlEncode(string value)
		{
			ScratchBuffer.Clear();
			SignatureBuilder.UriEncodeInto(value, ScratchBuffer);
			return ScratchBuffer.GetString();
		}

		/// <summary>
		/// Concatenates the raw part hashes in list order and folds them into one hex tree hash;
		/// three parts give 96 bytes, then 64, then 32.
		/// </summary>
		private void ComputeTreeHashFromParts(TextBuilder output)
		{
			TextBuilder hashes = new TextBuilder();
			for(int i = 0; i < partHashes.Size(); i++)
			{
				hashes.AppendPart(partHashes.ItemAt(i), partHashes.LengthAt(i));
			}
			this.CombineHashes(hashes, output, true);
		}

		/// <summary>
		/// Hashes the data in 1 MiB chunks and folds the digests; 2.5 MiB gives three chunk hashes
		/// (96 bytes), then 64, then 32 bytes. Data of 1 MiB or less yields its single SHA-256
		/// unchanged.
		/// </summary>
		private void ComputeTreeHash(TextBuilder data, TextBuilder output, bool encode)
		{
			TextBuilder remaining = new TextBuilder();
			TextBuilder chunkHashes = new TextBuilder();
			TextBuilder chunk = new TextBuilder();

			int chunkSize = 1048576;
			remaining.AssignPart(data.GetString(), data.Length());
			while(remaining.Length() > 0)
			{
				int length = remaining.Length() > chunkSize ? chunkSize : remaining.Length();
				chunk.AssignPart(remaining.GetString(), length);
				// output serves as scratch for each chunk digest; CombineHashes clears it before
				// writing the final value.
				SignatureBuilder.HashSha256(chunk, output);
				chunkHashes.AppendPart(output.GetString(), output.Length());
				// The last chunk clears the buffer instead of removing a prefix equal to its whole
				// length.
				if(length == remaining.Length())
				{
					remaining.Clear();
				}
				else
				{
					remaining.RemoveStart(length);
				}
			}
			this.CombineHashes(chunkHashes, output, encode);
		}

		/// <summary>
		/// This folds one tree level per pass of the outer loop. Each pair of 64 bytes, that is two
		/// 32-byte digests, is hashed into one. An odd digest left at the end is carried up to the
		/// next level unchanged. For example, 96 bytes becomes a 32-byte pair hash plus the 32-byte
		/// leftover, 64 bytes in all, and the next pass gives 32 bytes. The loop stops once 32
		/// bytes or fewer remain. So it assumes every digest from SignatureBuilder.HashSha256 is 32 bytes
		/// long.
		/// </summary>
		private void CombineHashes(TextBuilder hashes, TextBuilder output, bool encode)
		{
			TextBuilder level = new TextBuilder();
			TextBuilder current = new TextBuilder();
			TextBuilder pair = new TextBuilder();

			// The output is cleared first because callers pass a buffer that already holds a chunk
			// digest.
			output.Clear();
			current.AssignPart(hashes.GetString(), hashes.Length());
			while(current.Length() > 32)
			{
				level.AssignPart(current.GetString(), current.Length());
				current.Clear();
				while(level.Length() >= 64)
				{
					pair.AssignPart(level.GetString(), 64);
					SignatureBuilder.HashSha256(pair, output);
					current.AppendPart(output.GetString(), output.Length());
					if(64 == level.Length())
					{
						level.Clear();
					}
					else
					{
						level.RemoveStart(64);
					}
				}
				// Any digest left without a partner, or nothing, is carried up to the next level
				// as is.
				current.AppendPart(level.GetString(), level.Length());
			}
			// encode true yields hex text for headers; false keeps the 32 raw bytes for later
			// combining.
			if(encode)
			{
				SignatureBuilder.Sha256HexString(current, output);
			}
			else
			{
				output.AssignPart(current.GetString(), current.Length());
			}
		}

		private void CollectPartHashes()
		{
			// An empty parts list leaves partHashes and archiveSize as the part uploads left them.
			if(parts.Size() == 0)
			{
				return;
			}
			archiveSize = 0;
			partHashes.RemoveAll();

			for(int i = 0; i < parts.Size(); i++)
			{
				PartInfo part = (PartInfo)parts.ItemAt(i);
				TextBuilder hash = new TextBuilder();
				TextBuilder hexHash = new TextBuilder();
				// Each listed part adds its length, so the size sent on completion is the sum over
				// all listed parts.
				archiveSize += part.GetLength();
				hexHash.Assign(part.GetTreeHash());
				// The part's hex tree hash is run through Sha256Latin1 before being added to the
				// hash list.
				SignatureBuilder.Sha256Latin1(hexHash, hash);
				partHashes.AppendPart(hash.GetString(), hash.Length());
			}
		}

		/// <summary>
		/// The topic is lower-cased first, so the arn:aws:sns prefix check ignores case.
		/// </summary>
		private void ValidateSnsTopic()
		{
            TextBuilder topic = new TextBuilder();
            topic.Assign(notificationConfig.GetSnsTopic());
            topic.ToLower();
            if (!topic.StartsWith("arn:aws:sns"))
            {
                throw new ProviderException(202, "A valid SNS Topic must be set before attempting this operation.");
            }
        }

		/// <summary>
		/// Accepts only names of 1 to 255 characters made of ASCII letters, digits, '.', '-' and
		/// '_'; "my vault" throws 202 naming the space character.
		/// </summary>
		private void ValidateVaultName(string vault)
		{
			if((vault == null) || (TextLength(vault) == 0))
				throw new ProviderException(202, "Vault name cannot be empty.");
			if(TextLength(vault) > 255)
				throw new ProviderException(202, "Vault name is too long (must be <= 255).");

			TextBuilder name = new TextBuilder();
			name.Assign(vault);
			for(int index = 0; index < name.Length(); index++)
			{
				char c = name.CharAt(index);
				bool isNum = '0' <= c && c <= '9';
				bool isAlpha = ('a' <= c && c <= 'z') || ('A' <= c && c <= 'Z');
				if(!(c == '.' || c == '-' || c == '_' || isNum || isAlpha))
				{
					TextBuilder message = new TextBuilder();
					message.Append("Invalid character '");
					message.AppendChar(c);
					message.Append("' present in vault name.");
					throw new ProviderException(202, message.GetString());
				}
			}
		}

		private void UpdateBaseUrl()
		{
			TextBuilder url = new TextBuilder();
			url.Assign("http");
			if (useSsl) url.AppendChar('s');
			url.Append("://glacier.");
			if (region.Length() == 0) region.Assign("us-east-1");
			url.Append(region.GetString());
			url.Append(".amazonaws.com");
			SetBaseUrl(url.GetString());
		}

		private string GetCompletionFilterValue()
		{
			if(completionFilter == 1) return "true";
			if(completionFilter == 2) return "false";
			return "";
		}

		private string GetInventoryFormatName()
		{
			if(inventoryFormat == 0) return "JSON";
			if(inventoryFormat == 1) return "CSV";
			return "";
		}

		private int ParseStatusCode(string status)
		{
			if(CompareStrings(status, "InProgress") == 0) return 1;
			if(CompareStrings(status, "Succeeded") == 0) return 2;
			if(CompareStrings(status, "Failed") == 0) return 3;
			return 0;
		}

		private string GetStatusFilterValue()
		{
			if(statusFilter == 1) return "InProgress";
			if(statusFilter == 2) return "Succeeded";
			if(statusFilter == 3) return "Failed";
			return "";
		}

		/// <summary>
		/// Any unknown action maps to 0, the same as ArchiveRetrieval.
		/// </summary>
		private int ParseJobAction(string action)
		{
			if(CompareStrings(action, "ArchiveRetrieval") == 0) return 0;
			if(CompareStrings(action, "InventoryRetrieval") == 0) return 1;
			return 0;
		}

		/// <summary>
		/// The search ignores case; only ArchiveRetrievalCompleted gives 1, only
		/// InventoryRetrievalCompleted gives 2, and both or neither give 0.
		/// </summary>
		private int ParseEvents(string events)
		{
			TextBuilder text = new TextBuilder();
			text.Assign(events);
			text.ToLower();

			bool hasArc = text.Contains("archiveretrievalcompleted");
			bool hasInv = text.Contains("inventoryretrievalcompleted");

			if(hasArc && !hasInv) return 1;
			if(!hasArc && hasInv) return 2;
			if(hasArc && hasInv) return 0;
			return 0;
		}

		/// <summary>
		/// Turns the event code into the JSON array for the request body; 0 and any unknown value
		/// list both events.
		/// </summary>
		private string FormatEvents(int events)
		{
			switch(events)
			{
				case 1: return "[\"ArchiveRetrievalCompleted\"]";
				case 2: return "[\"InventoryRetrievalCompleted\"]";
				case 0:
				default: return "[\"ArchiveRetrievalCompleted\", \"InventoryRetrievalCompleted\"]";
			}
		}

		/// <summary>
		/// "0-1048575" gives end 1048575 and start 0, so length 1048576; a value without a dash
		/// parses as both end and start, giving length 1.
		/// </summary>
		private long GetRangeLength(string range)
		{
			TextBuilder text = new TextBuilder();
			text.Assign(range);
			int dash = text.IndexOf("-");
			if(dash > 0) text.RemoveStart(dash + 1);
			long end = text.ParseLong();
			long start = GetRangeStart(range);

			return end - start + 1;
		}

		/// <summary>
		/// Keeps the text before the dash; without one, the whole value is parsed.
		/// </summary>
		private long GetRangeStart(string range)
		{
			TextBuilder text = new TextBuilder();
			text.Assign(range);
			int dash = text.IndexOf("-");
			if(dash > 0) text.KeepRange(0, dash);
			return text.ParseLong();
		}

		/// <summary>
		/// The signer gets the current account id and access key under the service name "glacier".
		/// </summary>
		private void ResetSigner()
		{
			signer.ResetState();
			signer.SetCredentials(AccountId(), GetAccessKey(), "glacier");
		}

		public bool HasJobs()
		{
			return jobMarker.Length() > 0;
		}
		public bool HasMultipartUploads()
		{
			return uploadMarker.Length() > 0;
		}
		public bool HasParts()
		{
			return partMarker.Length() > 0;
		}
		public bool HasVaults()
		{
			return vaultMarker.Length() > 0;
		}

		/// <summary>
		/// The marker is read before the items so the next ListJobs can continue; item paths are
		/// 1-based, as in "/json/JobList/[1]/".
		/// </summary>
		private void ParseJobList()
		{
			TextBuilder path = new TextBuilder();
			ReadValue("/json/Marker", jobMarker);

			int count = CountItems("/json/JobList");
			for(int i = 0; i < count; i++)
			{
				path.Assign("/json/JobList/");
				path.Append("[");
				path.AppendInt(i + 1);
				path.Append("]/");
				// clear is false so this page is added to whatever ClearResults left in the list.
				ParseJob(path.GetString(), false, true);
			}
		}

		private void ParseJob(string path, bool clear, bool raiseEvent)
		{
			// DescribeJob passes clear true and raiseEvent false, so it leaves exactly one job and
			// fires no event.
			if(clear) jobs.Clear();

			JobInfo job = new JobInfo();
			TextBuilder action = new TextBuilder();
			TextBuilder archive = new TextBuilder();
			TextBuilder archiveSizeText = new TextBuilder();
			TextBuilder archiveTreeHash = new TextBuilder();
			TextBuilder completed = new TextBuilder();
			TextBuilder completionDate = new TextBuilder();
			TextBuilder creationDate = new TextBuilder();
			TextBuilder inventorySize = new TextBuilder();
			TextBuilder description = new TextBuilder();
			TextBuilder id = new TextBuilder();
			TextBuilder byteRange = new TextBuilder();
			TextBuilder sha256TreeHash = new TextBuilder();
			TextBuilder topic = new TextBuilder();
			TextBuilder statusCode = new TextBuilder();
			TextBuilder statusMessage = new TextBuilder();
			TextBuilder vaultArn = new TextBuilder();

			// ReadField empties each target first, so a field absent from the reply becomes empty
			// text.
			ReadField(path, "Action", action);
			ReadField(path, "ArchiveId", archive);
			ReadField(path, "ArchiveSizeInBytes", archiveSizeText);
			ReadField(path, "ArchiveSHA256TreeHash", archiveTreeHash);
			ReadField(path, "Completed", completed);
			ReadField(path, "CompletionDate", completionDate);
			ReadField(path, "CreationDate", creationDate);
			ReadField(path, "InventorySizeInBytes", inventorySize);
			ReadField(path, "JobDescription", description);
			ReadField(path, "JobId", id);
			ReadField(path, "RetrievalByteRange", byteRange);
			ReadField(path, "SHA256TreeHash", sha256TreeHash);
			ReadField(path, "SNSTopic", topic);
			ReadField(path, "StatusCode", statusCode);
			ReadField(path, "StatusMessage", statusMessage);
			ReadField(path, "VaultARN", vaultArn);

			job.SetAction(ParseJobAction(action.GetString()));
			job.SetArchiveId(archive.GetString());
			job.SetArchiveSize(archiveSizeText.ParseLong());
			job.SetArchiveTreeHash(archiveTreeHash.GetString());
			// Completed is true only when the text equals "true" ignoring case.
			job.SetCompleted(completed.EqualsIgnoreCase("true"));
			job.SetCompletionDate(completionDate.GetString());
			job.SetCreationDate(creationDate.GetString());
			job.SetInventorySize(inventorySize.ParseLong());
			job.SetDescription(description.GetString());
			job.SetJobId(id.GetString());
			job.SetTreeHash(sha256TreeHash.GetString());
			job.SetSnsTopic(topic.GetString());
			job.SetStatusCode(ParseStatusCode(statusCode.GetString()));
			job.SetStatusMessage(statusMessage.GetString());
			job.SetVaultArn(vaultArn.GetString());
			jobs.Add(job);

			if(raiseEvent)
			{
				RaiseJobListed(
				  job.GetAction(),
				  job.GetArchiveId(),
				  job.GetArchiveSize(),
				  job.GetArchiveTreeHash(),
				  job.IsCompleted(),
				  job.GetCompletionDate(),
				  job.GetCreationDate(),
				  job.GetDescription(),
				  job.GetJobId(),
				  job.GetRetrievalByteRange(),
				  job.GetTreeHash(),
				  job.GetStatusCode(),
				  job.GetStatusMessage(),
				  job.GetVaultArn(),
				  job.GetInventorySize()
				);
			}
		}

		/// <summary>
		/// Reads each element and joins them as "[a,b]"; ReadValue has trimmed the quotes, so
		/// ["X","Y"] becomes "[X,Y]".
		/// </summary>
		private void ReadArray(string path, TextBuilder output)
		{
			StringList items = new StringList();
			TextBuilder itemPath = new TextBuilder();

			int count = CountItems(path);
			for(int i = 1; i <= count; i++)
			{
				itemPath.Assign(path);
				itemPath.AppendChar('[');
				itemPath.AppendInt(i);
				itemPath.AppendChar(']');
				itemPath.AppendChar('/');
				// output is reused as scratch for each element and is overwritten with the joined
				// text at the end.
				ReadValue(itemPath.GetString(), output);
				items.Append(output.GetString());
			}
			TextBuilder joined = new TextBuilder();
			JoinList(items, ",", joined);
			output.Assign("[");
			output.Append(joined.GetString());
			output.Append("]");
		}

		private void ParseUploadList()
		{
			TextBuilder description = new TextBuilder();
			TextBuilder creationDate = new TextBuilder();
			TextBuilder id = new TextBuilder();
			TextBuilder partSize = new TextBuilder();
			TextBuilder vaultArn = new TextBuilder();
			TextBuilder path = new TextBuilder();

			// The marker is read first so HasMultipartUploads reflects this reply.
			ReadValue("/json/Marker", uploadMarker);

			int count = CountItems("/json/UploadsList");
			for(int i = 0; i < count; i++)
			{
				UploadInfo upload = new UploadInfo();
				path.Assign("/json/UploadsList/");
				path.Append("[");
				path.AppendInt(i + 1);
				path.Append("]/");
				ReadField(path.GetString(), "ArchiveDescription", description);
				ReadField(path.GetString(), "CreationDate", creationDate);
				ReadField(path.GetString(), "MultipartUploadId", id);
				ReadField(path.GetString(), "PartSizeInBytes", partSize);
				ReadField(path.GetString(), "VaultARN", vaultArn);
				upload.SetDescription(description.GetString());
				upload.SetCreationDate(creationDate.GetString());
				upload.SetUploadId(id.GetString());
				upload.SetVaultArn(vaultArn.GetString());
				// Bytes are turned into whole megabytes by integer division; 4194304 gives 4 and
				// anything under 1048576 gives 0.
				upload.SetPartSizeMb((int)(partSize.ParseLong() / 1024 / 1024));
				uploads.Add(upload);

				RaiseMultipartUploadListed(upload.GetDescription(), upload.GetUploadId(), upload.GetVaultArn(), upload.GetCreationDate(), upload.GetPartSizeMb());
			}
		}

		private void ParseNotificationConfig()
		{
			TextBuilder events = new TextBuilder();
			TextBuilder topic = new TextBuilder();

			ReadValue("/json/SNSTopic", topic);
			// The events array is flattened to text so ParseEvents can search it for event names.
			ReadArray("/json/Events", events);
			notificationConfig.SetSnsTopic(topic.GetString());
			notificationConfig.SetEvents(ParseEvents(events.GetString()));
		}

		private void ParsePartList()
		{
			TextBuilder description = new TextBuilder();
			TextBuilder creationDate = new TextBuilder();
			TextBuilder id = new TextBuilder();
			TextBuilder partSize = new TextBuilder();
			TextBuilder vaultArn = new TextBuilder();
			TextBuilder range = new TextBuilder();
			TextBuilder hash = new TextBuilder();
			TextBuilder path = new TextBuilder();

			// Upload-level values are read once from the reply root and copied into every PartInfo
			// below.
			ReadValue("/json/ArchiveDescription", description);
			ReadValue("/json/CreationDate", creationDate);
			ReadValue("/json/MultipartUploadId", id);
			ReadValue("/json/Marker", partMarker);
			ReadValue("/json/PartSizeInBytes", partSize);
			ReadValue("/json/VaultARN", vaultArn);
			// Overwrites the configured part size with the listed one, in whole megabytes, which
			// later part uploads then use.
			partSizeMb = partSize.ParseInt() / 1024 / 1024;

			int count = CountItems("/json/Parts");
			for(int i = 0; i < count; i++)
			{
				PartInfo part = new PartInfo();
				path.Assign("/json/Parts/");
				path.Append("[");
				path.AppendInt(i + 1);
				path.Append("]/");
				ReadField(path.GetString(), "RangeInBytes", range);
				ReadField(path.GetString(), "SHA256TreeHash", hash);
				part.SetDescription(description.GetString());
				part.SetCreationDate(creationDate.GetString());
				part.SetUploadId(id.GetString());
				// A part range of "1048576-2097151" gives start 1048576 and length 1048576.
				part.SetLength(GetRangeLength(range.GetString()));
				part.SetStart(GetRangeStart(range.GetString()));
				part.SetVaultArn(vaultArn.GetString());
				part.SetTreeHash(hash.GetString());
				parts.Add(part);

				RaisePartListed(
				  part.GetCreationDate(),
				  part.GetUploadId(),
				  part.GetTreeHash(),
				  part.GetLength(),
				  part.GetLength(),
				  part.GetTreeHash(),
				  part.GetDescription()
				);
			}
		}

		private void ParseVaultList()
		{
			TextBuilder path = new TextBuilder();

			// The marker is read before the items so HasVaults and the next ListVaults see this
			// reply's value.
			ReadValue("/json/Marker", vaultMarker);
			int count = CountItems("/json/VaultList");
			for(int i = 0; i < count; i++)
			{
				path.Assign("/json/VaultList/");
				path.Append("[");
				path.AppendInt(i + 1);
				path.Append("]/");
				ParseVault(path.GetString(), false, true);
			}
		}

		private void ParseVault(string path, bool clear, bool raiseEvent)
		{
			// DescribeVault passes clear true, leaving one vault and firing no event.
			if(clear) vaults.Clear();
			VaultInfo vault = new VaultInfo();
			TextBuilder creationDate = new TextBuilder();
			TextBuilder lastInventoryDate = new TextBuilder();
			TextBuilder archiveCount = new TextBuilder();
			TextBuilder size = new TextBuilder();
			TextBuilder vaultArn = new TextBuilder();
			TextBuilder name = new TextBuilder();

			ReadField(path, "CreationDate", creationDate);
			ReadField(path, "LastInventoryDate", lastInventoryDate);
			ReadField(path, "NumberOfArchives", archiveCount);
			ReadField(path, "SizeInBytes", size);
			ReadField(path, "VaultARN", vaultArn);
			ReadField(path, "VaultName", name);

			vault.SetCreationDate(creationDate.GetString());
			vault.SetLastInventoryDate(lastInventoryDate.GetString());
			vault.SetArchiveCount(archiveCount.ParseInt());
			vault.SetSize(size.ParseLong());
			vault.SetVaultArn(vaultArn.GetString());
			vault.SetVaultName(name.GetString());
			vaults.Add(vault);

			if(raiseEvent)
			{
				RaiseVaultListed(
				  vault.GetVaultArn(),
				  vault.GetVaultName(),
				  vault.GetCreationDate(),
				  vault.GetLastInventoryDate(),
				  vault.GetArchiveCount(),
				  vault.GetSize()
				);
			}
		}

		/// <summary>
		/// Reads from the named file if given, else the upload stream, else the local file, in
		/// 65536-byte blocks; any failure becomes error 2801, and only streams opened here are
		/// closed.
		/// </summary>
		private int ReadEncryptedData(TextBuilder output, string fileName)
		{
			TransferStream stream = UploadStream;
			bool ownsStream = false;
			try
			{
				if(TextLength(fileName) > 0)
				{
					stream = new EncryptStream(fileName);
					ownsStream = true;
				}
				else if(null == stream && base.LocalFile.GetLength() > 0)
				{
					stream = new EncryptStream(GetLocalFilePath());
					ownsStream = true;
				}

				byte[] buffer = new byte[65536];
				int count;
				while((count = stream.ReadFully(buffer)) > 0)
				{
					output.AppendBytes(buffer, count);
				}
			}
			catch(Exception)
			{
				throw new ProviderException(2801, "Error encrypting object.");
			}
			finally
			{
				// The caller's UploadStream is left open; only a stream this method created is
				// closed, and a failure while closing is ignored.
				if(ownsStream && null != stream)
				{
					try
					{
						stream.Close();
					}
					catch(Exception)
					{
					}
				}
			}
			return 0;
		}

		private void BuildHeaders()
		{
			TextBuilder value = new TextBuilder();
			// Headers are rebuilt from scratch for each request; BuildBody adds hash headers to
			// the same list afterwards.
			FormFields.Clear();

			AddFormField("x-amz-glacier-version", "2012-06-01");

			if(operation == 8)
			{
				AddFormField("x-amz-archive-description", archiveDescription.GetString());
			}
			else if(operation == 12)
			{
				if(outputByteRange.Length() > 0)
				{
					value.Assign("bytes=");
					value.Append(outputByteRange.GetString());
					AddFormField("Range", value.GetString());
				}
			}
			else if(operation == 14)
			{
				// With the default part size of 1 this sends x-amz-part-size 1048576.
				value.AppendInt(partSizeMb * 1024 * 1024);
				AddFormField("x-amz-archive-description", archiveDescription.GetString());
				AddFormField("x-amz-part-size", value.GetString());
			}
			else if(operation == 19)
			{
				AddFormField("Content-Type", "application/octet-stream");
			}
			else if(operation == 15)
			{
				// Completion sends the summed size and the tree hash folded from partHashes.
				TextBuilder hash = new TextBuilder();
				value.AppendLong(archiveSize);
				ComputeTreeHashFromParts(hash);
				AddFormField("x-amz-sha256-tree-hash", hash.GetString());
				AddFormField("x-amz-archive-size", value.GetString());
			}

			LineReader lines = new LineReader();
			HeaderEntry header = null;
			// Each CRLF line with a colon starts a header; a line without one is trimmed and
			// appended with a space to the previous header, so "X-A: 1" then "  more" gives "1
			// more". Such lines before any header are dropped.
			lines.Load(rawHeaders.GetString(), "\r\n");
			lines.SetSkipEmpty(true);
			while(lines.MoveNext())
			{
				value.Assign(lines.Current());
				int colon = value.IndexOf(':');
				if(colon >= 0)
				{
					header = new HeaderEntry();
					header.SetNameFromPrefix(value.GetString(), colon);
					value.RemoveStart(colon + 1);
					value.Trim();
					header.SetValue(value.GetString());
					FormFields.Add(header);
				}
				else if(header != null)
				{
					value.Trim();
					header.AppendValue(" ");
					header.AppendValue(value.GetString());
				}
			}
		}

		/// <summary>
		/// Any operation code not listed falls back to GET.
		/// </summary>
		private void GetHttpMethod(TextBuilder method)
		{
			switch(operation)
			{
				case 1:
					method.Assign("PUT");
					break;
				case 2:
					method.Assign("DELETE");
					break;
				case 3:
					method.Assign("GET");
					break;
				case 4:
					method.Assign("GET");
					break;
				case 5:
					method.Assign("PUT");
					break;
				case 6:
					method.Assign("GET");
					break;
				case 7:
					method.Assign("DELETE");
					break;
				case 8:
					method.Assign("POST");
					break;
				case 9:
					method.Assign("DELETE");
					break;
				case 10:
					method.Assign("POST");
					break;
				case 11:
					method.Assign("GET");
					break;
				case 12:
					method.Assign("GET");
					break;
				case 13:
					method.Assign("GET");
					break;
				case 14:
					method.Assign("POST");
					break;
				case 15:
					method.Assign("POST");
					break;
				case 16:
					method.Assign("DELETE");
					break;
				case 17:
					method.Assign("GET");
					break;
				case 18:
					method.Assign("GET");
					break;
				case 19:
					method.Assign("PUT");
					break;
				default:
					method.Assign("GET");
					break;
			}
		}

		/// <summary>
		/// Serializes every header in FormFields, including those BuildBody added, as "Name: value"
		/// lines ended by CRLF.
		/// </summary>
		private void WriteHeaders()
		{
			TextBuilder headers = new TextBuilder();
			HeaderEntry header = null;

			for(int i = 0; i < FormFields.Size(); i++)
			{
				header = (HeaderEntry)FormFields.ItemAt(i);
				headers.Append(header.GetName());
				headers.Append(": ");
				headers.Append(header.GetValue());
				headers.Append("\r\n");
			}
			SetOtherHeaders(headers.GetString());
		}

		/// <summary>
		/// Only codes 5, 8, 10 and 19 produce a body; the others send an empty one whose hash is
		/// still used for signing.
		/// </summary>
		private void BuildBody()
		{
			TextBuilder body = new TextBuilder();
			TextBuilder hash = new TextBuilder();
			TextBuilder partHash = new TextBuilder();

			switch(operation)
			{
				case 5:
					body.Append("{\r\n");
					body.Append("\"SNSTopic\":\"");
					body.Append(notificationConfig.GetSnsTopic());
					body.Append("\",\r\n\"Events\":");
					body.Append(FormatEvents(notificationConfig.GetEvents()));
					body.Append("\r\n}");
					break;
				case 8:
					ReadRequestData(body);
					ComputeTreeHash(body, hash, true);
					// The tree hash header is added here because it depends on the data, which
					// only exists once read.
					AddFormField("x-amz-sha256-tree-hash", hash.GetString());
					break;
				case 10:
					if(jobType == 0)
					{
						body.Append("{\r\n");
						body.Append("\"Type\":\"archive-retrieval\",\r\n");
						body.Append("\"ArchiveId\":\"");
						body.Append(archiveId.GetString());
						body.Append("\",\r\n\"Description\":\"");
						body.Append(jobDescription.GetString());
						body.Append("\",\r\n");
						if(retrievalByteRange.Length() > 0)
						{
							body.Append("\"RetrievalByteRange\":\"");
							body.Append(retrievalByteRange.GetString());
							body.Append("\",\r\n");
						}
						body.Append("\"SNSTopic\":\"");
						body.Append(snsTopic.GetString());
						body.Append("\"\r\n}");
					}
					else if(jobType == 1)
					{
						body.Append("{\r\n");
						body.Append("\"Type\":\"inventory-retrieval\",\r\n");
						body.Append("\"Description\":\"");
						body.Append(jobDescription.GetString());
						body.Append("\",\r\n\"Format\":\"");
						body.Append(GetInventoryFormatName());
						body.Append("\",\r\n\"SNSTopic\":\"");
						body.Append(snsTopic.GetString());
						body.Append("\"\r\n}");
					}
					break;
				case 19:
					// Upload Multipart Part
					ReadRequestData(body);

					// With partSizeMb 1 and partNumber 2, the start is 2097152; a body of 1048576
					// bytes ends at 3145727.
					long partSize = partSizeMb * 1024 * 1024;
					long rangeStart = partNumber * partSize;
					long rangeEnd = body.Length() + rangeStart - 1;

					archiveSize += body.Length();
					// The raw tree hash is stored for CompleteMultipartUpload, while the hex form
					// goes into this request's header.
					ComputeTreeHash(body, partHash, false);
					partHashes.AppendPart(partHash.GetString(), partHash.Length());
					SignatureBuilder.Sha256HexString(partHash, hash);
					AddFormField("x-amz-sha256-tree-hash", hash.GetString());

					partHash.Assign("bytes ");
					partHash.AppendLong(rangeStart);
					partHash.Append("-");
					partHash.AppendLong(rangeEnd);
					partHash.Append("/*");
					AddFormField("Content-Range", partHash.GetString());
					break;
				case 9:
				default:
					break;
			}
			SetBody(Codec.ToBytes(body.GetString()));
			// The hash covers the final body text and is read by SignRequest, so signing must come
			// after this step.
			SignatureBuilder.HashSha256Hex(body, contentHash);
			// Only archive and part uploads send the content hash as a header.
			if(operation == 8 || operation == 19)
			{
				AddFormField("x-amz-content-sha256", contentHash.GetString());
			}
		}

		private void BuildUrl(TextBuilder url)
		{
			// Query pairs already present in the base URL are moved into ExtraFields so they are
			// re-encoded and signed with the operation's own parameters.
			base.ExtraFields.Clear();
			url.Assign(GetBaseUrl());

			int queryStart = url.IndexOf('?');
			if(queryStart > -1)
			{
				StringList pairs = new StringList();
				SplitList(url.SubstringFrom(queryStart + 1), "&", pairs);
				url.KeepRange(0, queryStart);

				TextBuilder name = new TextBuilder();
				TextBuilder value = new TextBuilder();

				for(int index = 0; index < pairs.Size(); index++)
				{
					name.Assign(pairs.ItemAt(index));
					int equals = name.IndexOf('=');
					// A value is taken only when '=' exists and is not the last character;
					// otherwise the value is empty.
					if(equals > 0 && equals < name.Length() - 1)
					{
						value.Assign(name.SubstringFrom(equals + 1));
					}
					else
					{
						value.Clear();
					}
					name.KeepRange(0, equals);
					SetExtraField(name.GetString(), value.GetString());
				}
			}

			switch(operation)
			{
				case 1:
				case 2:
				case 3:
					// Bracketed placeholders are replaced with URL-encoded field values after the
					// switch.
					url.Append("/-/vaults/[VAULTNAME]");
					break;
				case 4:
					url.Append("/-/vaults");
					SetExtraFieldIfSet("marker", vaultMarker.GetString());
					if(maxVaultResults > 0 && maxVaultResults < 1000)
					{
						SetExtraField("limit", maxVaultResults);
					}
					break;
				case 5:
				case 6:
				case 7:
					url.Append("/-/vaults/[VAULTNAME]/notification-configuration");
					break;
				case 8:
					url.Append("/-/vaults/[VAULTNAME]/archives");
					break;
				case 9:
					url.Append("/-/vaults/[VAULTNAME]/archives/[ARCHIVEID]");
					break;
				case 10:
					url.Append("/-/vaults/[VAULTNAME]/jobs");
					break;
				case 13:
					url.Append("/-/vaults/[VAULTNAME]/jobs");
					SetExtraFieldIfSet("completed", GetCompletionFilterValue());
					SetExtraFieldIfSet("marker", jobMarker.GetString());
					SetExtraFieldIfSet("statuscode", GetStatusFilterValue());
					if(maxJobResults > 0 && maxJobResults < 1000)
					{
						SetExtraField("limit", maxJobResults);
					}
					break;
				case 11:
					url.Append("/-/vaults/[VAULTNAME]/jobs/[JOBID]");
					break;
				case 12:
					url.Append("/-/vaults/[VAULTNAME]/jobs/[JOBID]/output");
					break;
				case 14:
					url.Append("/-/vaults/[VAULTNAME]/multipart-uploads");
					break;
				case 18:
					url.Append("/-/vaults/[VAULTNAME]/multipart-uploads");
					SetExtraFieldIfSet("marker", uploadMarker.GetString());
					if(maxUploadResults > 0 && maxUploadResults < 1000)
					{
						SetExtraField("limit", maxUploadResults);
					}
					break;
				case 15:
				case 16:
				case 19:
					url.Append("/-/vaults/[VAULTNAME]/multipart-uploads/[MULUPLOADID]");
					break;
				case 17:
					url.Append("/-/vaults/[VAULTNAME]/multipart-uploads/[MULUPLOADID]");
					SetExtraFieldIfSet("marker", partMarker.GetString());
					if(maxPartResults > 0 && maxPartResults < 1000)
					{
						SetExtraField("limit", maxPartResults);
					}
					break;
			}
			// An empty field leaves an empty path segment, since the placeholder is replaced with
			// empty text.
			url.Replace("[VAULTNAME]", UrlEncode(vaultName.GetString()));
			url.Replace("[ARCHIVEID]", UrlEncode(archiveId.GetString()));
			url.Replace("[JOBID]", UrlEncode(jobId.GetString()));
			url.Replace("[MULUPLOADID]", UrlEncode(uploadId.GetString()));

			// Parameters are appended in ExtraFields order, the first after '?' and the rest after
			// '&', as in "?marker=abc&limit=10".
			for(int i = 0; i < base.ExtraFields.Size(); i++)
			{
				HeaderEntry parameter = (HeaderEntry)base.ExtraFields.ItemAt(i);
				url.AppendChar(i > 0 ? '&' : '?');
				url.AppendEncoded(parameter.GetName());
				url.AppendChar('=');
				url.AppendEncoded(parameter.GetValue());
			}
		}

		/// <summary>
		/// Source order is encrypted input first, then UploadStream, then the local file, and
		/// finally the in-memory payload.
		/// </summary>
		private void ReadRequestData(TextBuilder data)
		{
			TextBuilder tempFile = new TextBuilder();
			if(HasEncryptionInput())
			{
				LoadTempFileText(tempFile);
				ProcessEncryption(tempFile.GetString(), true, payload, UploadStream);
				ReadEncryptedData(data, tempFile.GetString());
				DeleteLocalFile(tempFile.GetString());
			}
			else if(UploadStream != null)
			{
				ReadEncryptedData(data, "");
			}
			else if(base.LocalFile.GetLength() > 0)
			{
				// A missing local file throws 611 before any read is attempted.
				if(false == new FileReader(GetLocalFilePath()).Exists())
				{
					throw new ProviderException(611, "Cannot open file \"" + GetLocalFilePath() + "\" for reading.");
				}
				ReadEncryptedData(data, "");
			}
			else data.SetBytes(payload.ToArray());

			// The progress scope opened here is closed by EndProgressScope in SendRequest's
			// finally block.
			BeginProgress(data.Length());
		}

		private void ClearResults()
		{
			switch(operation)
			{
				case 1: // Create vault
					location.Clear();
					break;
				case 4: // List vaults
					// When page accumulation is on and a marker is set, the list is kept so the
					// next page appends to it; otherwise it is emptied.
					if(!base.AccumulatePages || vaultMarker.Length() == 0)
					{
						vaults.Clear();
					}
					break;
				case 3: // Get vault description
					vaults.Clear();
					break;
				case 6: // Get notification configuration
				case 7: // Delete notification configuration
					notificationConfig.Clear();
					break;
				case 8: // Upload archive
					location.Clear();
					archiveId.Clear();
					break;
				case 10: // Initiate job
					location.Clear();
					jobId.Clear();
					break;
				case 11: // Describe job
					jobs.Clear();
					break;
				case 13: // List jobs
					if(!base.AccumulatePages || jobMarker.Length() == 0)
					{
						jobs.Clear();
					}
					break;
				case 14: // Initiate multipart upload
					location.Clear();
					uploadId.Clear();
					parts.Clear();
					break;
				case 17: // List parts
					if(!base.AccumulatePages || partMarker.Length() == 0)
					{
						parts.Clear();
					}
					break;
				case 18: // List multipart uploads
					if(!base.AccumulatePages || uploadMarker.Length() == 0)
					{
						uploads.Clear();
					}
					break;
				case 15: // Complete multipart upload
					location.Clear();
					archiveId.Clear();
					break;
			}
			// The request id is cleared for every operation so a failed request never shows the
			// previous id.
			requestId.Clear();
		}

		private void ReadResponseText(TextBuilder output)
		{
			// The raw response body bytes are loaded into the text buffer unchanged.
			output.SetBytes(GetResponseBody());
		}

		private void GetRegionFromUrl(string url, TextBuilder output)
		{
			try
			{
				output.Assign(url);
				output.ToLower();
				output.KeepRange(output.IndexOf("glacier.") + 8, output.IndexOf(".amazonaws.com"));
			}
			catch(Exception)
			{
				// If the extraction throws, the configured region, or us-east-1 when it is empty,
				// is used instead.
				output.Assign(region.Length() > 0 ? region.GetString() : "us-east-1");
			}
		}

		private void SignRequest(string method, string url)
		{
			TextBuilder urlRegion = new TextBuilder();
			TextBuilder authorization = new TextBuilder();
			// The region comes from the URL actually called, so a URL set by hand is signed for
			// the region it names.
			GetRegionFromUrl(url, urlRegion);
			ResetSigner();
			signer.Sign(false, method, urlRegion.GetString(), url, base.ExtraFields, FormFields, contentHash.GetString(), authorization);
			SetAuthorization(authorization.GetString());
		}

		/// <summary>
		/// Order matters: results are cleared while the markers are still unchanged, BuildHeaders
		/// clears the header list before BuildBody adds to it, and signing needs both the body hash
		/// and the headers.
		/// </summary>
		private void SendRequest()
		{
			TextBuilder contentType = new TextBuilder();
			TextBuilder url = new TextBuilder();
			TextBuilder method = new TextBuilder();

			// ClearResults reads the markers to decide whether a list page should be kept, so it
			// runs before parsing replaces them.
			ClearResults();

			BuildUrl(url);
			BuildHeaders();
			BuildBody();
			try
			{
				GetHttpMethod(method);
				SignRequest(method.GetString(), url.GetString());
				WriteHeaders();
				Execute(method, url.GetString());
			}
			finally
			{
				// The progress scope is closed even when signing or sending throws.
				EndProgressScope();
			}

			// Read from the response headers after every successful request.
			requestId.Assign(FindHeaderValue("x-amzn-RequestId"));

			switch(operation)
			{
				case 1:
					location.Assign(FindHeaderValue("Location"));
					break;
				case 2:
					break;
				case 3:
					// A single vault sits at the reply root, hence the "/json/" path.
					ParseVault("/json/", true, false);
					break;
				case 4:
					ParseVaultList();
					break;
				case 5:
					break;
				case 6:
					ParseNotificationConfig();
					break;
				case 7:
					break;
				case 8:
					location.Assign(FindHeaderValue("Location"));
					archiveId.Assign(FindHeaderValue("x-amz-archive-id"));
					break;
				case 9:
					break;
				case 10:
					location.Assign(FindHeaderValue("Location"));
					jobId.Assign(FindHeaderValue("x-amz-job-id"));
					break;
				case 11:
					ParseJob("/json/", true, false);
					break;
				case 12:
					contentType.Assign(FindHeaderValue("Content-Type"));
					// When HasEncryptionInput() holds, neither the payload nor the tree hash is stored here.
					if(contentType.Contains("application/octet-stream"))
					{
						if(false == HasEncryptionInput())
						{
							// Binary output is written out through WriteTransferData and the text
							// buffer is emptied.
							WriteTransferData(payload);
							responseText.Clear();
							treeHash.Assign(FindHeaderValue("x-amz-sha256-tree-hash"));
						}
					}
					else
					{
						ReadResponseText(responseText);
						payload.Clear();
					}
					break;
				case 13:
					ParseJobList();
					break;
				case 14:
					location.Assign(FindHeaderValue("Location"));
					uploadId.Assign(FindHeaderValue("x-amz-multipart-upload-id"));
					break;
				case 15:
					location.Assign(FindHeaderValue("Location"));
					archiveId.Assign(FindHeaderValue("x-amz-archive-id"));
					break;
				case 16:
					break;
				case 17:
					ParsePartList();
					break;
				case 18:
					ParseUploadList();
					break;
				case 19:
					// Uploading multipart part
					treeHash.Assign(FindHeaderValue("x-amz-sha256-tree-hash"));
					break;
			}
		}

		/// <summary>
		/// Both readers are reset and isJson cleared first, so a reply of another type never leaves
		/// stale parsed data.
		/// </summary>
		private void Execute(TextBuilder method, string url)
		{
			isJson = false;
			jsonReader.Reset();
			jsonReader.SetOption(true);
			xmlReader.Reset();
			xmlReader.SetOption(true);

			try
			{
				if(method.EqualsText("GET")) this.Get(url);
				else if(method.EqualsText("POST")) this.Post(url);
				else if(method.EqualsText("PUT")) Put(url);
				else if(method.EqualsText("DELETE")) this.Delete(url);
				else if(method.EqualsText("HEAD")) Head(url);
			}
			catch(ProviderException error)
			{
				// On failure the error body is read for a code and message; JSON and XML give
				// "Code:Message", and a message alone is used without the colon.
				TextBuilder response = new TextBuilder();
				TextBuilder message = new TextBuilder();
				response.SetBytes(GetResponseBody());
				if(response.Length() > 0)
				{
					isJson = IsJsonResponse();
					if(isJson)
					{
						jsonReader.Parse(response.GetString());
						TextBuilder field = new TextBuilder();
						ReadValue("/json/code", field);
						if(field.Length() > 0)
						{
							message.Assign(field.GetString());
							message.AppendChar(':');
						}
						field.Clear();
						ReadValue("/json/message", field);
						message.Append(field.GetString());
					}
					else if(IsXmlResponse())
					{
						xmlReader.Parse(response.GetString());
						if(xmlReader.Exists("/Code"))
						{
							xmlReader.SetXPath("/Code");
							message.Assign(xmlReader.GetText());
							message.AppendChar(':');
						}
						if(xmlReader.Exists("/Message"))
						{
							xmlReader.SetXPath("/Message");
							message.Append(xmlReader.GetText());
						}
					}
				}
				// With no message extracted, the original exception is rethrown; otherwise a 600
				// exception carries the extracted text.
				if(message.Length() == 0)
				{
					throw error;
				}
				throw new ProviderException(600, message.GetString());
			}

			// A successful body is parsed as UTF-8 into the matching reader; other content types
			// leave both readers empty.
			isJson = IsJsonResponse();
			if(isJson)
			{
				jsonReader.Parse(Codec.FromUtf8(GetResponseBody()));
			}
			else if(IsXmlResponse())
			{
				xmlReader.Parse(Codec.FromUtf8(GetResponseBody()));
			}
		}

		/// <summary>
		/// Matches any Content-Type containing "/json", such as "application/json".
		/// </summary>
		private bool IsJsonResponse()
		{
			TextBuilder contentType = new TextBuilder();
			contentType.Assign(FindHeaderValue("Content-Type"));
			return contentType.Contains("/json");
		}

		private bool IsXmlResponse()
		{
			TextBuilder contentType = new TextBuilder();
			contentType.Assign(FindHeaderValue("Content-Type"));
			return contentType.Contains("/xml");
		}

		private void ReadField(string path, string name, TextBuilder output)
		{
			TextBuilder fullPath = new TextBuilder();
			fullPath.Append(path);
			fullPath.Append(name);
			ReadValue(fullPath.GetString(), output);
		}

		/// <summary>
		/// Clears output first, so a missing path yields empty text; a JSON null becomes empty, and
		/// quote characters are trimmed from JSON values.
		/// </summary>
		private void ReadValue(string path, TextBuilder output)
		{
			output.Clear();
			if(isJson)
			{
				if(jsonReader.Exists(path))
				{
					jsonReader.SetXPath(path);
					output.Assign(jsonReader.GetValue());
					if(output.EqualsText("null"))
					{
						output.Clear();
					}
					output.TrimChar('"');
				}
			}
			else
			{
				if(xmlReader.Exists(path))
				{
					xmlReader.SetXPath(path);
					output.Assign(xmlReader.GetText());
				}
			}
		}
		
		/// <summary>
		/// Moves the active reader to the path and counts its children.
		/// </summary>
		private int CountItems(string path)
		{
			if(isJson)
			{
				jsonReader.SetXPath(path);
				return jsonReader.GetChildCount();
			}
			else
			{
				xmlReader.SetXPath(path);
				return xmlReader.GetChildCount();
			}
		}

		/// <summary>
		/// No-op override, so base calls to send data do nothing for this client.
		/// </summary>
		protected internal override void SendData(string name, int index, byte[] data, int length, bool last)
		{
		}

		/// <summary>
		/// No-op overrides: request and response log writes are ignored here.
		/// </summary>
		protected internal override void WriteRequestLog(TextBuilder value)
		{
		}

		protected internal override void WriteResponseLog(TextBuilder value)
		{
		}
		/// <summary>
		/// Forwarded only when the constructor found a GlacierEventListener owner.
		/// </summary>
		public void RaiseJobListed(int action, string archiveId, long archiveSize, string archiveTreeHash, bool completed, string completionDate, string creationDate, string description, string jobId, string retrievalByteRange, string treeHash, int statusCode, string statusMessage, string vaultArn, long inventorySize)
		{
			if(listener != null) listener.FireJobList(action, archiveId, archiveSize, archiveTreeHash, completed, completionDate, creationDate, description, jobId, retrievalByteRange, treeHash, statusCode, statusMessage, vaultArn, inventorySize);
		}
		/// <summary>
		/// Passes its arguments straight through when a listener is set.
		/// </summary>
		public void RaisePartListed(string creationDate, string uploadId, string treeHash, long length, long start, string vaultArn, string description)
		{
			if(listener != null) listener.FirePartList(creationDate, uploadId, treeHash, length, start, vaultArn, description);
		}
		/// <summary>
		/// Called for each vault on a list page, never for DescribeVault.
		/// </summary>
		public void RaiseVaultListed(string vaultArn, string vaultName, string creationDate, string lastInventoryDate, int archiveCount, long size)
		{
			if(listener != null) listener.FireVaultList(vaultArn, vaultName, creationDate, lastInventoryDate, archiveCount, size);
		}
		/// <summary>
		/// The part size arrives in whole megabytes, already converted by ParseUploadList.
		/// </summary>
		public void RaiseMultipartUploadListed(string description, string uploadId, string vaultArn, string creationDate, int partSizeMb)
		{
			if(listener != null) listener.FireMultipartUploadList(description, uploadId, vaultArn, creationDate, partSizeMb);
		}
	}
}
