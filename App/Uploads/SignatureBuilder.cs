using System;
using App.Uploads;
namespace App.Uploads
{
	sealed class SignatureBuilder: TransferOptions
	{
		// private members
		private long fixedTime = 0;
		private int expires = 0;
		private bool strictEncoding = true;
		private bool keepPathSlashes = false;
		private TextBuilder accessKey = new TextBuilder();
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
			this.ResetState();
			this.ClearProfileValues();
		}
		/// <summary>
		/// Profile values are not touched here; ClearProfileValues resets them separately.
		/// </summary>
		public void ResetState()
		{
			fixedTime = 0;
			expires = 0;
			strictEncoding = true;
			keepPathSlashes = false;
			accessKey.x();
			canonicalRequest.x();
			secretKey.x();
			service.x();
			stringToSign.x();
			work.x();
		}

		public void SetCredentials(string key, string secret, string serviceName)
		{
		  accessKey.M(key);
		  accessKey.C();
		  secretKey.M(secret);
		  secretKey.C();
		  service.M(serviceName);
		  service.C();
		}

		public void ClearProfileValues()
		{
		  profileAccessKey.x();
		  profileRegion.x();
		  profileSecretKey.x();
		  profileSessionToken.x();
		}
		public string GetCanonicalRequest()
		{
			return canonicalRequest.a();
		}
		public string GetStringToSign()
		{
			return stringToSign.a();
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
      return profileAccessKey.a();
    }
    public string GetRegion()
    {
      return profileRegion.a();
    }
    public string GetProfileSecretKey()
    {
      return profileSecretKey.a();
    }
    public string GetSessionToken()
    {
      return profileSessionToken.a();
    }

    public void Sign(bool presigned, string method, string region, string url, EntryList queryParams, EntryList headers, string payloadHash, TextBuilder result)
    {
	    // Access key and secret missing raise 603; a missing service name raises 508.
	    if (!(accessKey.h() != 0)) throw new ProviderException(603, "AccessKey must be specified.");
	    if (!(secretKey.h() != 0)) throw new ProviderException(603, "SecretKey must be specified.");
	    if (!(service.h() != 0)) throw new ProviderException(508, "Service name must be populated.");
	    // Expires applies only to presigned links and is bounded to 1..604800 seconds, which is
	    // seven days.
	    if (!(!presigned || expires >= 1 && expires <= 604800)) throw new ProviderException(202, "Expires must be a value between 1 and 604800 (inclusive).");

	    TextBuilder credential = new TextBuilder();
	    TextBuilder host = new TextBuilder();
	    TextBuilder path = new TextBuilder();
	    TextBuilder date = new TextBuilder();
	    TextBuilder amzDate = new TextBuilder();

	    this.SplitUrl(url, host, path);
	    this.GetTimestamps(date, amzDate);
	    credential.M(accessKey.a());
	    credential.N('/');
	    credential.v(amzDate.a(), 8);
	    credential.N('/');
	    credential.g(region);
	    credential.N('/');
	    credential.g(service.a());
	    // The credential reads key/date/region/service/aws4_request, where the date is the first 8
	    // characters (yyyyMMdd) of the 16-character amzDate.
	    credential.g("/aws4_request");

	    if (presigned)
	    {
		    // work is shared scratch space and is overwritten several times below; it holds the
		    // hex signature only after Sha256HexString.
		    work.x();
		    work.O(expires);
		    AddEntry(queryParams, "X-Amz-Algorithm", "AWS4-HMAC-SHA256");
		    AddEntry(queryParams, "X-Amz-Credential", credential.a());
		    AddEntry(queryParams, "X-Amz-Date", amzDate.a());
		    AddEntry(queryParams, "X-Amz-Expires", work.a());
		    AddEntry(queryParams, "X-Amz-SignedHeaders", "host");
	    }
	    else
	    {
		    AddEntry(headers, "Date", date.a());
		    AddEntry(headers, "x-amz-date", amzDate.a());
		    AddEntry(headers, "host", host.a());

		    // Headers and query parameters must be sorted before the canonical request is built,
		    // or the signature will not match the one the server computes.
		    SortEntries(headers, true);
	    }

	    SortEntries(queryParams, false);

	    canonicalRequest.x();

	    stringToSign.x();

	    TextBuilder signedHeaders = new TextBuilder();

	    canonicalRequest.M(method);
	    // SplitUrl strips the leading '/', so it is put back here.
	    canonicalRequest.g("\n/");
	    canonicalRequest.g(path.a());
	    canonicalRequest.N('\n');
	    AppendCanonicalQuery(queryParams, canonicalRequest);
	    canonicalRequest.N('\n');
	    if (presigned)
	    {
		    canonicalRequest.g("host:");
		    canonicalRequest.g(host.a());
		    // A presigned request signs only the host header: one header line, a blank line, then
		    // the signed-header list.
		    canonicalRequest.g("\n\nhost");

		    signedHeaders.g("host");
	    }
	    else
	    {
		    AppendSignedHeaders(headers, signedHeaders, canonicalRequest);

		    for (int index = 0; index < headers.Size(); index++)
		    {
			    // The host entry added above is needed only for the canonical form; the first
			    // entry named host is taken back out of the caller's header list.
			    if (0 == CompareIgnoreCase("host", ((HeaderEntry)headers.ItemAt(index)).GetName()))
			    {
				    headers.RemoveAt(index);
				    break;
			    }
		    }
	    }
	    canonicalRequest.N('\n');
	    canonicalRequest.g(payloadHash);

	    stringToSign.M("AWS4-HMAC-SHA256\n");
	    stringToSign.g(amzDate.a());
	    stringToSign.N('\n');
	    // Only the credential scope after the access key and its '/' belongs in the string to
	    // sign, not the access key itself.
	    stringToSign.g(credential.JE(accessKey.h() + 1));
	    stringToSign.N('\n');
	    HashSha256Hex(canonicalRequest, work);
	    stringToSign.g(work.a());

	    TextBuilder digest = new TextBuilder();

	    // Signature Version 4 key derivation: an HMAC keyed with "AWS4" plus the secret runs over
	    // the date, then region, service and "aws4_request", and the last HMAC runs over the
	    // string to sign.
	    work.M("AWS4");
	    work.g(secretKey.a());
	    amzDate.h(0, 8);
	    HmacSha256(work, amzDate.a(), digest);
	    work.X(digest.V(), digest.h());
	    HmacSha256(work, region, digest);
	    work.X(digest.V(), digest.h());
	    HmacSha256(work, service.a(), digest);
	    work.X(digest.V(), digest.h());
	    HmacSha256(work, "aws4_request", digest);
	    work.X(digest.V(), digest.h());
	    HmacSha256(work, stringToSign.a(), digest);

	    Sha256HexString(digest, work);

	    if (presigned)
	    {
		    AddEntry(queryParams, "X-Amz-Signature", work.a());
		    result.M(work.a());
	    }
	    else
	    {
		    result.M("AWS4-HMAC-SHA256 Credential=");
		    result.g(credential.a());
		    result.g(",SignedHeaders=");
		    result.g(signedHeaders.a());
		    result.g(",Signature=");
		    result.g(work.a());
	    }
  }

    private void AppendSignedHeaders(EntryList list, TextBuilder names, TextBuilder target)
    {
	    HeaderEntry entry = null;

	    for (int index = 0; index < list.Size(); index++)
	    {
		    entry = (HeaderEntry)list.ItemAt(index);
		    if (index > 0)
		    {
			    names.N(';');
		    }
		    work.M(entry.GetName());
		    work.F();
		    names.g(work.a());
		    target.g(work.a());
		    target.N(':');
		    target.g(entry.GetValue());
		    target.N('\n');
	    }

	    target.N('\n');
	    target.g(names.a());
    }
    private void AppendCanonicalQuery(EntryList list, TextBuilder target)
    {
	    HeaderEntry entry = null;

	    for (int index = 0; index < list.Size(); index++)
	    {
		    entry = (HeaderEntry)list.ItemAt(index);
		    if (index > 0)
		    {
			    target.N('&');
		    }
		    UriEncodeInto(entry.GetName(), target);
		    target.N('=');
		    UriEncodeInto(entry.GetValue(), target);
	    }
    }
    private void GetTimestamps(TextBuilder date, TextBuilder amzDate)
    {
	    System.DateTime now;
	    // fixedTime counts seconds since the Unix epoch; zero or less uses the current clock.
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
	    amzDate.M(now.ToString("yyyyMMddTHHmmssZ", System.Globalization.CultureInfo.InvariantCulture));
	    // "R" gives the RFC 1123 form used by the Date header.
	    date.M(now.ToString("R"));
    }
    private void SplitUrl(string url, TextBuilder host, TextBuilder path)
    {
	    host.M(url);
	    path.x();
	    int pos = host.JK('?');
	    // The query string is dropped before the host and path are split.
	    if (pos >= 0)
	    {
		    host.h(0, pos);
	    }
	    pos = host.JI("://");
	    if (pos >= 0)
	    {
		    host.H(pos + 3);
	    }
	    pos = host.JK('/');
	    // A '/' at position 0 or at the end leaves the path empty.
	    if (pos > 0)
	    {

		    if (pos < host.h() - 1)
		    {
			    path.M(host.JE(pos + 1));
			    if (!keepPathSlashes)
			    {
				    // Unless keepPathSlashes is set, encoded slashes are turned back into path
				    // separators.
				    path.j("%2F", "/");
			    }
			    if (strictEncoding)
			    {
				    // In strict mode '*' is percent-encoded as well.
				    path.j("*", "%2A");
			    }
		    }

		    host.h(0, pos);
	    }
    }

	public void LoadProfile(string profile, string directory)
	{
		this.ClearProfileValues();

		// An empty profile name only clears earlier profile values.
		if (0 != this.TextLength(profile))
		{
			TextBuilder folder = new TextBuilder();
			if (this.TextLength(directory) > 0)
			{
				folder.M(directory);
				folder.j("\\", "/");
				if (!folder.Jp("/"))
				{
					folder.N('/');
				}
			}
			else
			{
				// With no directory given, the files are looked for under USERPROFILE/.aws/.
				folder.M(System.Environment.GetEnvironmentVariable("USERPROFILE"));
				folder.j("\\", "/");
				if (!folder.Jp("/"))
				{
					folder.N('/');
				}
				folder.g(".aws/");
			}

			bool found = this.ReadProfileFile(folder.a(), "config", profile);
			// The credentials file is read after config so its values replace those from config,
			// and the || order ensures it is read even when config already matched.
			found = this.ReadProfileFile(folder.a(), "credentials", profile) || found;
			if (!found)
			{
				work.C("Could not find information about the profile '%s' in the directory \"%s\".",
						profile, folder.a());
				throw new ProviderException(202, work.a());
			}

			found = false;
			// A profile section that was found but holds none of the four keys is rejected.
			found = profileAccessKey.h() > 0 || profileRegion.h() > 0 || profileSecretKey.h() > 0 || profileSessionToken.h() > 0;
			if (!found)
				throw new ProviderException(202, "The specified profile does not contain any supported elements.");

			// Keys must come in pairs: a secret or session token needs an access key, and an
			// access key needs a secret.
			if (0 == profileAccessKey.h())
			{
				if (profileSecretKey.h() > 0)
					throw new ProviderException(603, "The specified profile contains a secret key, but is missing an access key.");

				if (profileSessionToken.h() > 0)
					throw new ProviderException(603, "The specified profile contains a session token, but is missing an access key and secret key.");
			}
			else if (profileSecretKey.h() == 0 && profileAccessKey.h() > 0)
			{
				throw new ProviderException(603, "The specified profile contains an access key, but is missing a secret key.");
			}
		}
	}

	private bool ReadProfileFile(string directory, string fileName, string profile)
	{
		bool isConfig = (0 == CompareStrings("config", fileName));
		TextBuilder filePath = new TextBuilder();
		TextBuilder line = new TextBuilder();
		StringList lines = new StringList();

		try
		{
			filePath.M(directory);
			filePath.g(fileName);

			ReadFile(filePath.a(), line);

			this.SplitLines(line.a(), (line.Jq("\r\n") ? "\r\n" : "\n"), lines, true, false, true);

			// The config file names sections "[profile name]", except "[default]"; the credentials
			// file always uses "[name]".
			line.C("[%s%s]", (isConfig && 0 != CompareStrings("default", profile) ? "profile " : ""), profile);

			int start = lines.IndexOf(line.a());
			// A missing header, or a header on the last line with nothing under it, counts as not
			// found.
			if (start < 0 || start == lines.Size() - 1)
				return false;
			start++;
			for (int index = start; index < lines.Size(); index++)
			{
				line.M(lines.ItemAt(index));
				if (line.JJ("aws_access_key_id"))
				{
					TrimToValue(line);
					if (line.h() > 0)
					{
						profileAccessKey.M(line.a());
					}
				}
				else if (line.JJ("aws_secret_access_key"))
				{
					TrimToValue(line);
					if (line.h() > 0)
					{
						profileSecretKey.M(line.a());
					}
				}
				else if (line.JJ("aws_session_token"))
				{
					TrimToValue(line);
					if (line.h() > 0)
					{
						profileSessionToken.M(line.a());
					}
				}
				else if (isConfig && line.JJ("region"))
				{
					TrimToValue(line);
					if (line.h() > 0)
					{
						profileRegion.M(line.a());
					}
				}
				else if (line.JJ("["))
				{
					// Reading stops at the next section header.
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

	protected internal static void UriEncodeInto(string value, TextBuilder target)
    {
      target.v(value, unreservedChars, "");
    }

	private static void AddEntry(EntryList list, string name, string value)
	{
		HeaderEntry entry = new HeaderEntry();
		entry.SetName(name);
		entry.SetValue(value);
		list.Add(entry);
	}

	public static void Sha256Latin1(TextBuilder text, TextBuilder result)
	{
		byte[] data = Codec.cZ(text.a());
		byte[] decoded = ResponseDecoder.MR(data);
		result.M(Codec.l(decoded, "ISO-8859-1"));
	}

	public static void Sha256HexString(TextBuilder text, TextBuilder result)
	{
		byte[] data = Codec.cZ(text.a());
		byte[] encoded = ResponseDecoder.k(data, false);
		result.M(Codec.l(encoded, "US-ASCII"));
	}

	public static void HashSha256Hex(TextBuilder text, TextBuilder result)
	{
		TextBuilder hash = new TextBuilder();
		HashSha256(text, hash);
		Sha256HexString(hash, result);
	}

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
			line.M(reader.Current());
			if (trim)
			{
				line.I();
				if (!(keepEmpty || line.h() != 0))
				{
					continue;
				}
			}
			if (allowDuplicates || lines.IndexOf(line.a()) < 0)
			{
				lines.Append(line.a());
			}
		}
	}

	private static void TrimToValue(TextBuilder line)
	{
		line.C();
		int pos = line.JK('=');
		// A line with no '=' or nothing after it yields an empty value, and that key is then
		// ignored.
		if (pos < 0 || pos == line.h() - 1)
		{
			line.x();
		}
		else
		{
			pos++;
			line.H(pos);
			line.C();
		}
	}

	private static void ReadFile(string fileName, TextBuilder content)
	{
		ReadStream stream = null;
		try
		{
			stream = new ReadStream(fileName);

			// The file is read in chunks of 1 MiB (1048576 bytes).
			byte[] buffer = new byte[1048576];
			int read = 0;
			while ((read = stream.cJ(buffer)) > 0)
			{
				content.E(buffer, read);
			}
		}
		catch (System.IO.IOException ex)
		{
			// I/O errors are rethrown as ProviderException 611 with the file name.
			throw new ProviderException(611, "Failed to read data from file '" + fileName + "': " + ProviderException.t(ex));
		}
		finally
		{
			if (!(stream == null))
			{
				try
				{
					stream.s();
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
		byte[] data = Codec.cZ(text.a());
		byte[] hash = TransferOptions.G;

		try
		{
			hash = CryptoProviderFactory.g("sha-256", data);
		}
		catch (System.Exception)
		{
			throw new ProviderException(508, "Error when hashing data with hash method 'sha-256'.");
		}
		result.d(hash);
	}

	private static void HmacSha256(TextBuilder key, string data, TextBuilder result)
	{
		TextBuilder message = new TextBuilder();
		message.M(data);

		TextBuilder mac = new TextBuilder();
		try
		{
			mac.M(Codec.cF(CryptoProviderFactory.m("HMACSHA256", key.V(), message.V())));
		}
		catch (System.Exception)
		{
			throw new ProviderException(508, "Cryptographic packages not available, unable to compute HMAC");
		}

		result.y(mac.a(), mac.h());
	}

	private static void SortEntries(EntryList list, bool headerMode)
	{
		int count = list.Size();
		if (!(count > 1))
		{
			return;
		}

		// A bubble sort that only swaps neighbours when one compares strictly greater, so equal
		// entries keep their order; it stops early after a pass with no swap.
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
					list.I(entry, j - 1);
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
