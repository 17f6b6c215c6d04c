/*
 * Produces AWS Signature Version 4 signatures, either as an Authorization header value or as
 * presigned query parameters, and loads credentials and a region from shared config and
 * credentials files. Sign uses the credentials from SetCredentials and the options from the
 * setters. It splits the URL, stamps the time and adds signing entries to the caller's lists, then
 * builds the canonical request, the string to sign and the chained HMAC key, in that order. The
 * work builder is scratch space shared by Sign, AppendSignedHeaders and LoadProfile, so its
 * contents last only until the next helper writes to it.
 */
using System;
using App.Uploads;
namespace App.Uploads
{
	sealed class SignatureBuilder: TransferOptions
	{
		// private members
		private long fixedTime = 0;
		/// <summary>
		/// Lifetime in seconds of a presigned request; Sign requires 1 to 604800 only in presigned
		/// mode.
		/// </summary>
		private int expires = 0;
		private bool strictEncoding = true;
		private bool keepPathSlashes = false;
		private TextBuilder accessKey = new TextBuilder();
		/// <summary>
		/// canonicalRequest and stringToSign keep the last Sign call's intermediate text so callers
		/// can read it through the getters.
		/// </summary>
		private TextBuilder canonicalRequest = new TextBuilder();
		private TextBuilder secretKey = new TextBuilder();
		private TextBuilder service = new TextBuilder();
		private TextBuilder stringToSign = new TextBuilder();
		private TextBuilder profileAccessKey = new TextBuilder();
		private TextBuilder profileRegion = new TextBuilder();
		private TextBuilder profileSecretKey = new TextBuilder();
		private TextBuilder profileSessionToken = new TextBuilder();
		private TextBuilder work = new TextBuilder();

		// private static members
		private static readonly bool[] unreservedChars = new bool[]
			{ false, false, false, false, false, false, false, false, false, false, false, false, false, true, true,
		  false, true, true, true, true, true, true, true, true, true, true, false, false, false, false, false,
		  false, false, true, true, true, true, true, true, true, true, true, true, true, true, true, true, true,
		  true, true, true, true, true, true, true, true, true, true, true, false, false, false, false, true,
		  false, true, true, true, true, true, true, true, true, true, true, true, true, true, true, true, true,
		  true, true, true, true, true, true, true, true, true, true, false, false, false, true, false }; // A-Z, a-z, 0-9, -, ., _, ~

		// c'tor
		public SignatureBuilder(object owner): base(owner)
		{
			// Both resets run, so a new instance starts with strict encoding on, encoded slashes
			// decoded, and no credentials or profile data.
			this.ResetState();
			this.ClearProfileValues();
		}
		/// <summary>
		/// Returns the signing options and credentials to their defaults but leaves the profile
		/// values from LoadProfile untouched.
		/// </summary>
		public void ResetState()
		{
			fixedTime = 0;
			expires = 0;
			strictEncoding = true;
			keepPathSlashes = false;
			accessKey.Clear();
			canonicalRequest.Clear();
			secretKey.Clear();
			service.Clear();
			stringToSign.Clear();
			work.Clear();
		}

		/// <summary>
		/// Each value is trimmed, so a key with a trailing newline still passes the length checks
		/// in Sign.
		/// </summary>
		public void SetCredentials(string key, string secret, string serviceName)
		{
		  accessKey.Assign(key);
		  accessKey.Trim();
		  secretKey.Assign(secret);
		  secretKey.Trim();
		  service.Assign(serviceName);
		  service.Trim();
		}

		public void ClearProfileValues()
		{
		  profileAccessKey.Clear();
		  profileRegion.Clear();
		  profileSecretKey.Clear();
		  profileSessionToken.Clear();
		}
		public string GetCanonicalRequest()
		{
			return canonicalRequest.GetString();
		}
		public string GetStringToSign()
		{
			return stringToSign.GetString();
		}
		public void SetFixedTime(long value)
		{
		  fixedTime = value;
		}
		public void SetExpires(int value)
		{
		  expires = value;
		}
		public void SetStrictEncoding(bool value)
		{
		  strictEncoding = value;
		}
		public void SetKeepPathSlashes(bool value)
		{
		  keepPathSlashes = value;
		}
    // profile getters
    public string GetProfileAccessKey()
    {
      return profileAccessKey.GetString();
    }
    public string GetRegion()
    {
      return profileRegion.GetString();
    }
    public string GetProfileSecretKey()
    {
      return profileSecretKey.GetString();
    }
    public string GetSessionToken()
    {
      return profileSessionToken.GetString();
    }

    /// <summary>
    /// Throws ProviderException when the credentials or service are empty, or when a presigned call
    /// has expires outside 1 to 604800 (seven days of 86400 seconds). The query and header lists
    /// are changed in place: signing entries are appended, and for header signing the host entry is
    /// removed again. payloadHash goes as given at the end of the canonical request.
    /// </summary>
    public void Sign(bool presigned, string method, string region, string url, EntryList queryParams, EntryList headers, string payloadHash, TextBuilder result)
    {
	    if (!(accessKey.Length() != 0)) throw new ProviderException(603, "AccessKey must be specified.");
	    if (!(secretKey.Length() != 0)) throw new ProviderException(603, "SecretKey must be specified.");
	    if (!(service.Length() != 0)) throw new ProviderException(508, "Service name must be populated.");
	    if (!(!presigned || expires >= 1 && expires <= 604800)) throw new ProviderException(202, "Expires must be a value between 1 and 604800 (inclusive).");

	    TextBuilder credential = new TextBuilder();
	    TextBuilder host = new TextBuilder();
	    TextBuilder path = new TextBuilder();
	    TextBuilder date = new TextBuilder();
	    TextBuilder amzDate = new TextBuilder();

	    this.SplitUrl(url, host, path);
	    this.GetTimestamps(date, amzDate);
	    // With key AK, region r1 and service svc the credential reads
	    // AK/yyyyMMdd/r1/svc/aws4_request, where the date is the first 8 characters of amzDate.
	    credential.Assign(accessKey.GetString());
	    credential.AppendChar('/');
	    credential.AppendPart(amzDate.GetString(), 8);
	    credential.AppendChar('/');
	    credential.Append(region);
	    credential.AppendChar('/');
	    credential.Append(service.GetString());
	    credential.Append("/aws4_request");

	    if (presigned)
	    {
		    // expires is written into work here and read at the X-Amz-Expires entry below, before
		    // any helper overwrites work.
		    work.Clear();
		    work.AppendInt(expires);
		    AddEntry(queryParams, "X-Amz-Algorithm", "AWS4-HMAC-SHA256");
		    AddEntry(queryParams, "X-Amz-Credential", credential.GetString());
		    AddEntry(queryParams, "X-Amz-Date", amzDate.GetString());
		    AddEntry(queryParams, "X-Amz-Expires", work.GetString());
		    // Only host is signed in presigned mode, matching the fixed host line added to the
		    // canonical request below.
		    AddEntry(queryParams, "X-Amz-SignedHeaders", "host");
	    }
	    else
	    {
		    AddEntry(headers, "Date", date.GetString());
		    AddEntry(headers, "x-amz-date", amzDate.GetString());
		    AddEntry(headers, "host", host.GetString());

		    // The canonical header block and the SignedHeaders list follow this sorted order, so
		    // headers must be sorted before they are written.
		    SortEntries(headers, true);
	    }

	    // Query sorting runs after the X-Amz-* entries are added so they take their sorted place;
	    // X-Amz-Signature is added later and stays out of the signed query.
	    SortEntries(queryParams, false);

	    canonicalRequest.Clear();

	    stringToSign.Clear();

	    TextBuilder signedHeaders = new TextBuilder();

	    canonicalRequest.Assign(method);
	    // The path from SplitUrl has no leading slash, so an empty path yields the root "/".
	    canonicalRequest.Append("\n/");
	    canonicalRequest.Append(path.GetString());
	    canonicalRequest.AppendChar('\n');
	    AppendCanonicalQuery(queryParams, canonicalRequest);
	    canonicalRequest.AppendChar('\n');
	    if (presigned)
	    {
		    canonicalRequest.Append("host:");
		    canonicalRequest.Append(host.GetString());
		    canonicalRequest.Append("\n\nhost");

		    signedHeaders.Append("host");
	    }
	    else
	    {
		    // Writes each header as a lower-cased "name:value" line, then a blank line and the
		    // semicolon-joined names, and fills signedHeaders for the Authorization value.
		    AppendSignedHeaders(headers, signedHeaders, canonicalRequest);

		    // Only the first entry whose name matches host under CompareIgnoreCase is dropped from
		    // the caller's list, after the signing text is built.
		    for (int index = 0; index < headers.Size(); index++)
		    {
			    if (0 == CompareIgnoreCase("host", ((HeaderEntry)headers.ItemAt(index)).GetName()))
			    {
				    headers.RemoveAt(index);
				    break;
			    }
		    }
	    }
	    canonicalRequest.AppendChar('\n');
	    canonicalRequest.Append(payloadHash);

	    stringToSign.Assign("AWS4-HMAC-SHA256\n");
	    stringToSign.Append(amzDate.GetString());
	    stringToSign.AppendChar('\n');
	    // Skipping the access key and its slash leaves the credential scope:
	    // AK/yyyyMMdd/r1/svc/aws4_request becomes yyyyMMdd/r1/svc/aws4_request.
	    stringToSign.Append(credential.SubstringFrom(accessKey.Length() + 1));
	    stringToSign.AppendChar('\n');
	    // Hashes and hex-encodes the canonical request into work, replacing the last header name
	    // that AppendSignedHeaders left there.
	    HashSha256Hex(canonicalRequest, work);
	    stringToSign.Append(work.GetString());

	    TextBuilder digest = new TextBuilder();

	    // Each HMAC result becomes the key for the next step. The chain starts from "AWS4" plus
	    // the secret and feeds the date, region, service, the literal aws4_request and finally the
	    // string to sign.
	    work.Assign("AWS4");
	    work.Append(secretKey.GetString());
	    // Cutting amzDate to its first 8 characters gives the yyyyMMdd date for the first HMAC
	    // step.
	    amzDate.KeepRange(0, 8);
	    HmacSha256(work, amzDate.GetString(), digest);
	    // digest holds raw MAC bytes, so they are copied into work as bytes to serve as the next
	    // key.
	    work.SetBytes(digest.ToBytes(), digest.Length());
	    HmacSha256(work, region, digest);
	    work.SetBytes(digest.ToBytes(), digest.Length());
	    HmacSha256(work, service.GetString(), digest);
	    work.SetBytes(digest.ToBytes(), digest.Length());
	    HmacSha256(work, "aws4_request", digest);
	    work.SetBytes(digest.ToBytes(), digest.Length());
	    HmacSha256(work, stringToSign.GetString(), digest);

	    // Only hex-encodes the final MAC bytes; no further hashing happens here.
	    Sha256HexString(digest, work);

	    // Presigned callers get the bare hex signature plus an X-Amz-Signature query entry; header
	    // callers get the full Authorization value.
	    if (presigned)
	    {
		    AddEntry(queryParams, "X-Amz-Signature", work.GetString());
		    result.Assign(work.GetString());
	    }
	    else
	    {
		    result.Assign("AWS4-HMAC-SHA256 Credential=");
		    result.Append(credential.GetString());
		    result.Append(",SignedHeaders=");
		    result.Append(signedHeaders.GetString());
		    result.Append(",Signature=");
		    result.Append(work.GetString());
	    }
  }

    /// <summary>
    /// Only the names are lower-cased; values are written exactly as stored, without trimming.
    /// </summary>
    private void AppendSignedHeaders(EntryList list, TextBuilder names, TextBuilder target)
    {
	    HeaderEntry entry = null;

	    for (int index = 0; index < list.Size(); index++)
	    {
		    entry = (HeaderEntry)list.ItemAt(index);
		    if (index > 0)
		    {
			    names.AppendChar(';');
		    }
		    work.Assign(entry.GetName());
		    work.ToLower();
		    names.Append(work.GetString());
		    target.Append(work.GetString());
		    target.AppendChar(':');
		    target.Append(entry.GetValue());
		    target.AppendChar('\n');
	    }

	    target.AppendChar('\n');
	    target.Append(names.GetString());
    }
    /// <summary>
    /// Writes URI-encoded name=value pairs joined by '&amp;'; an empty list writes nothing, which
    /// leaves an empty query line.
    /// </summary>
    private void AppendCanonicalQuery(EntryList list, TextBuilder target)
    {
	    HeaderEntry entry = null;

	    for (int index = 0; index < list.Size(); index++)
	    {
		    entry = (HeaderEntry)list.ItemAt(index);
		    if (index > 0)
		    {
			    target.AppendChar('&');
		    }
		    UriEncodeInto(entry.GetName(), target);
		    target.AppendChar('=');
		    UriEncodeInto(entry.GetValue(), target);
	    }
    }
    private void GetTimestamps(TextBuilder date, TextBuilder amzDate)
    {
	    System.DateTime now;
	    if (fixedTime > 0)
	    {
		    System.DateTime epoch = new System.DateTime(1970, 1, 1, 0, 0, 0, 0, System.DateTimeKind.Utc);
		    epoch = epoch.AddSeconds((double)fixedTime);
		    now = epoch.ToUniversalTime();
	    }
	    else
	    {
		    now = System.DateTime.UtcNow;
	    }
	    // amzDate is the compact UTC form with a literal T and Z; the Date header uses the "R"
	    // pattern, the RFC 1123 form.
	    amzDate.Assign(now.ToString("yyyyMMddTHHmmssZ", System.Globalization.CultureInfo.InvariantCulture));
	    date.Assign(now.ToString("R"));
    }
    private void SplitUrl(string url, TextBuilder host, TextBuilder path)
    {
	    host.Assign(url);
	    path.Clear();
	    int pos = host.IndexOf('?');
	    if (pos >= 0)
	    {
		    host.KeepRange(0, pos);
	    }
	    pos = host.IndexOf("://");
	    if (pos >= 0)
	    {
		    host.RemoveStart(pos + 3);
	    }
	    pos = host.IndexOf('/');
	    if (pos > 0)
	    {

		    if (pos < host.Length() - 1)
		    {
			    path.Assign(host.SubstringFrom(pos + 1));
			    // Unless keepPathSlashes is set, encoded slashes are turned back into real ones
			    // before signing.
			    if (!keepPathSlashes)
			    {
				    path.Replace("%2F", "/");
			    }
			    // Under strict encoding, a literal '*' in the path is percent-encoded.
			    if (strictEncoding)
			    {
				    path.Replace("*", "%2A");
			    }
		    }

		    host.KeepRange(0, pos);
	    }
    }

	/// <summary>
	/// An empty profile name only clears the profile values; no files are read and nothing is
	/// thrown.
	/// </summary>
	public void LoadProfile(string profile, string directory)
	{
		this.ClearProfileValues();

		if (0 != this.TextLength(profile))
		{
			TextBuilder folder = new TextBuilder();
			if (this.TextLength(directory) > 0)
			{
				folder.Assign(directory);
				folder.Replace("\\", "/");
				if (!folder.EndsWith("/"))
				{
					folder.AppendChar('/');
				}
			}
			else
			{
				// With no directory given, the folder is .aws under USERPROFILE, with backslashes
				// turned into forward slashes.
				folder.Assign(System.Environment.GetEnvironmentVariable("USERPROFILE"));
				folder.Replace("\\", "/");
				if (!folder.EndsWith("/"))
				{
					folder.AppendChar('/');
				}
				folder.Append(".aws/");
			}

			// config is read before credentials, and each file assigns only non-empty values, so a
			// key present in both ends up with the credentials value. The call sits before the ||
			// so both files are always read.
			bool found = this.ReadProfileFile(folder.GetString(), "config", profile);
			found = this.ReadProfileFile(folder.GetString(), "credentials", profile) || found;
			if (!found)
			{
				work.SetFormat("Could not find information about the profile '%s' in the directory \"%s\".",
						profile, folder.GetString());
				throw new ProviderException(202, work.GetString());
			}

			found = false;
			found = profileAccessKey.Length() > 0 || profileRegion.Length() > 0 || profileSecretKey.Length() > 0 || profileSessionToken.Length() > 0;
			if (!found)
				throw new ProviderException(202, "The specified profile does not contain any supported elements.");

			// A region-only profile is accepted. A secret key or session token requires an access
			// key, and an access key requires a secret key.
			if (0 == profileAccessKey.Length())
			{
				if (profileSecretKey.Length() > 0)
					throw new ProviderException(603, "The specified profile contains a secret key, but is missing an access key.");

				if (profileSessionToken.Length() > 0)
					throw new ProviderException(603, "The specified profile contains a session token, but is missing an access key and secret key.");
			}
			else if (profileSecretKey.Length() == 0 && profileAccessKey.Length() > 0)
			{
				throw new ProviderException(603, "The specified profile contains an access key, but is missing a secret key.");
			}
		}
	}

	/// <summary>
	/// Returns true when the section header is found with at least one line after it, even if none
	/// of those lines holds a supported key. A missing or unreadable file, or any other exception,
	/// returns false.
	/// </summary>
	private bool ReadProfileFile(string directory, string fileName, string profile)
	{
		bool isConfig = (0 == CompareStrings("config", fileName));
		TextBuilder filePath = new TextBuilder();
		TextBuilder line = new TextBuilder();
		StringList lines = new StringList();

		try
		{
			filePath.Assign(directory);
			filePath.Append(fileName);

			ReadFile(filePath.GetString(), line);

			// Splits on CRLF when the file contains one and on LF otherwise; lines are trimmed and
			// empty ones dropped.
			this.SplitLines(line.GetString(), (line.Contains("\r\n") ? "\r\n" : "\n"), lines, true, false, true);

			// In config every section except default is written "[profile name]"; the credentials
			// file uses "[name]".
			line.SetFormat("[%s%s]", (isConfig && 0 != CompareStrings("default", profile) ? "profile " : ""), profile);

			int start = lines.IndexOf(line.GetString());
			if (start < 0 || start == lines.Size() - 1)
				return false;
			start++;
			// Keys are matched by prefix, and a later matching line overrides an earlier one.
			// Scanning stops at the next line starting with '['. region is read only from config.
			for (int index = start; index < lines.Size(); index++)
			{
				line.Assign(lines.ItemAt(index));
				if (line.StartsWith("aws_access_key_id"))
				{
					TrimToValue(line);
					if (line.Length() > 0)
					{
						profileAccessKey.Assign(line.GetString());
					}
				}
				else if (line.StartsWith("aws_secret_access_key"))
				{
					TrimToValue(line);
					if (line.Length() > 0)
					{
						profileSecretKey.Assign(line.GetString());
					}
				}
				else if (line.StartsWith("aws_session_token"))
				{
					TrimToValue(line);
					if (line.Length() > 0)
					{
						profileSessionToken.Assign(line.GetString());
					}
				}
				else if (isConfig && line.StartsWith("region"))
				{
					TrimToValue(line);
					if (line.Length() > 0)
					{
						profileRegion.Assign(line.GetString());
					}
				}
				else if (line.StartsWith("["))
				{
					break;
				}

			}
			return true;
		}
		catch (System.Exception)
		{
			return false;
		}
	}

	/// <summary>
	/// The unreservedChars table decides which characters are passed through or percent-encoded.
	/// </summary>
	protected internal static void UriEncodeInto(string value, TextBuilder target)
    {
      target.AppendEncoded(value, unreservedChars, "");
    }

	private static void AddEntry(EntryList list, string name, string value)
	{
		HeaderEntry entry = new HeaderEntry();
		entry.SetName(name);
		entry.SetValue(value);
		list.Add(entry);
	}

	/// <summary>
	/// Hex-decodes the text and reads the bytes back as ISO-8859-1, one character per byte.
	/// </summary>
	public static void Sha256Latin1(TextBuilder text, TextBuilder result)
	{
		byte[] data = Codec.ToBytes(text.GetString());
		byte[] decoded = ResponseDecoder.HexDecode(data);
		result.Assign(Codec.Decode(decoded, "ISO-8859-1"));
	}

	/// <summary>
	/// Hex-encodes the bytes that Codec.ToBytes gives for the builder; no hashing happens here.
	/// </summary>
	public static void Sha256HexString(TextBuilder text, TextBuilder result)
	{
		byte[] data = Codec.ToBytes(text.GetString());
		byte[] encoded = ResponseDecoder.HexEncode(data, false);
		result.Assign(Codec.Decode(encoded, "US-ASCII"));
	}

	/// <summary>
	/// For example, hashing the canonical request gives 32 digest bytes, which become 64 hex
	/// characters.
	/// </summary>
	public static void HashSha256Hex(TextBuilder text, TextBuilder result)
	{
		TextBuilder hash = new TextBuilder();
		HashSha256(text, hash);
		Sha256HexString(hash, result);
	}

	/// <summary>
	/// On empty text it returns before clearing, so lines keeps whatever it held; otherwise lines
	/// is emptied first. With trim set, lines that become empty are skipped unless keepEmpty is
	/// set, and duplicates are skipped unless allowDuplicates is set.
	/// </summary>
	private void SplitLines(string text, string separator, StringList lines, bool trim, bool keepEmpty, bool allowDuplicates)
	{
		if (0 == this.TextLength(text))
		{
			return;
		}

		LineReader reader = new LineReader(text, separator, false);
		reader.SetSkipEmpty(!keepEmpty);

		lines.RemoveAll();
		TextBuilder line = new TextBuilder();
		while (reader.MoveNext())
		{
			line.Assign(reader.Current());
			if (trim)
			{
				line.Trim();
				if (!(keepEmpty || line.Length() != 0))
				{
					continue;
				}
			}
			if (allowDuplicates || lines.IndexOf(line.GetString()) < 0)
			{
				lines.Append(line.GetString());
			}
		}
	}

	/// <summary>
	/// Reduces "key = value" to the trimmed value, so "aws_access_key_id = AK " becomes "AK". A
	/// line with no '=' or ending in '=' becomes empty, which the callers ignore.
	/// </summary>
	private static void TrimToValue(TextBuilder line)
	{
		line.Trim();
		int pos = line.IndexOf('=');
		if (pos < 0 || pos == line.Length() - 1)
		{
			line.Clear();
		}
		else
		{
			pos++;
			line.RemoveStart(pos);
			line.Trim();
		}
	}

	private static void ReadFile(string fileName, TextBuilder content)
	{
		ReadStream stream = null;
		try
		{
			stream = new ReadStream(fileName);

			// Reads in 1 MiB chunks until ReadFully returns zero or less, appending the raw bytes.
			// An IOException becomes ProviderException 611, and errors while closing are ignored.
			byte[] buffer = new byte[1048576];
			int read = 0;
			while ((read = stream.ReadFully(buffer)) > 0)
			{
				content.AppendBytes(buffer, read);
			}
		}
		catch (System.IO.IOException ex)
		{
			throw new ProviderException(611, "Failed to read data from file '" + fileName + "': " + ProviderException.GetMessage(ex));
		}
		finally
		{
			if (!(stream == null))
			{
				try
				{
					stream.Close();
				}
				catch (System.Exception)
				{
				}
			}
		}
	}

	/// <summary>
	/// Computes the SHA-256 digest of the given text into the result builder.
	/// </summary>
	public static void HashSha256(TextBuilder text, TextBuilder result)
	{
		// Any failure of the hash provider becomes ProviderException 508; on success the raw
		// digest bytes are stored in result.
		byte[] data = Codec.ToBytes(text.GetString());
		byte[] hash = TransferOptions.EmptyBytes;

		try
		{
			hash = CryptoProviderFactory.Hash("sha-256", data);
		}
		catch (System.Exception)
		{
			throw new ProviderException(508, "Error when hashing data with hash method 'sha-256'.");
		}
		result.SetBytes(hash);
	}

	/// <summary>
	/// The key bytes come from the builder and the message from data. The MAC is stored through
	/// Codec.FromLatin1 and copied with its length into result, so Sign can read it back with
	/// ToBytes and Length. Any provider failure becomes ProviderException 508.
	/// </summary>
	private static void HmacSha256(TextBuilder key, string data, TextBuilder result)
	{
		TextBuilder message = new TextBuilder();
		message.Assign(data);

		TextBuilder mac = new TextBuilder();
		try
		{
			mac.Assign(Codec.FromLatin1(CryptoProviderFactory.Hmac("HMACSHA256", key.ToBytes(), message.ToBytes())));
		}
		catch (System.Exception)
		{
			throw new ProviderException(508, "Cryptographic packages not available, unable to compute HMAC");
		}

		result.AssignPart(mac.GetString(), mac.Length());
	}

	/// <summary>
	/// Bubble sort that carries smaller entries toward the front from the end. Entries swap only
	/// when CompareTo is positive, so equal entries keep their order, and a pass with no swaps ends
	/// the sort early. Lists with zero or one entry are left as they are.
	/// </summary>
	private static void SortEntries(EntryList list, bool headerMode)
	{
		int count = list.Size();
		if (!(count > 1))
		{
			return;
		}

		bool swapped = false;
		for (int i = 0; i < count - 1; i++)
		{
			swapped = false;
			for (int j = count - 1; j > i; j--)
			{
				if (((HeaderEntry)list.ItemAt(j - 1)).CompareTo((HeaderEntry)list.ItemAt(j), headerMode) > 0)
				{
					HeaderEntry entry = (HeaderEntry)list.ItemAt(j);
					list.RemoveAt(j);
					list.Insert(j - 1, entry);
					swapped = true;
				}
			}

			if (!swapped)
			{
				return;
			}
		}
	}

  }
}
