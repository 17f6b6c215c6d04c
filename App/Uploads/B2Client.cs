/*
 * Wraps the B2 storage HTTP API as a client that signs in with an application key id and key,
 * keeps the account token, API URL and download URL it gets back, and builds the URL, query
 * fields, JSON body and headers for each b2_* operation before passing it to the base transport.
 * Most public operations call EnsureAuthorized first, so the first of them signs in through
 * Authorize2 and ParseAuthorization. Responses are read through JSON path lookups into lists of
 * files, buckets, keys, parts and metadata, and an event is raised for each item when the owner
 * takes events. Uploads use one request, or, above SimpleUploadLimit, the large-file path: start
 * the file, send parts through OnFragmentWritten, then finish it. ResumableUploadState lets a
 * failed large upload continue. Failed responses go to WriteRequestLog, which maps them to error
 * codes that the part retry and the token-clearing rules depend on.
 */
using System;
using System.Windows.Forms;

namespace App.Uploads {
/// <summary>
/// Holds the settings and cached results for one account session. The base supplies JSON path
/// reading (SetPath, GetText, IsDefined), the JSON body writer in resultWriter, the shared
/// ScratchBuffer and the send pipeline that SendData, FinishTransfer, OnFragmentWritten and
/// WriteRequestLog hook into. Many methods reuse ScratchBuffer, so its contents last only until the
/// next method that writes it.
/// </summary>
internal class B2Client : JsonXPathAdapter, IFileEventSink, IApiParameters, IFileTransferClient {
  /// <summary>
  /// When true, name, version and bucket listings also walk each item's fileInfo or bucketInfo
  /// object and raise metadata events. ListBucketById reads bucket info whatever this holds.
  /// </summary>
  private bool listWithMetadata;
  /// <summary>
  /// The three limits hold the page sizes for key, part and file listings; -1 leaves the count
  /// field out of the request. sendMetadataOnCopy decides whether CopyFile replaces or copies
  /// metadata.
  /// </summary>
  private int maxAppKeyResults; private int maxPartResults; private int maxResults; private bool sendMetadataOnCopy;
  /// <summary>
  /// Byte size above which UploadFile switches to the large-file path; -1 keeps every upload in one
  /// request. Sign-in fills it with twice the recommended part size when FragmentSize is still -1
  /// or the credentials changed.
  /// </summary>
  protected internal long simpleUploadLimit;
  
  /// <summary>
  /// Part number the next SendPart uses. 0 means no large upload is in progress, which also makes
  /// GetResumableUploadState return empty text.
  /// </summary>
  private int nextPartNumber;
  /// <summary>
  /// Separate context used only by ComputeSha1. It is reset and reconfigured before each hash.
  /// </summary>
  private RequestContext2 hashContext;
  /// <summary>
  /// Tells SendData and WriteRequestLog what the current request is: 0 an API call with the account
  /// token, -1 the sign-in, 1 a download with a configured token, 2 a single upload or a public
  /// UploadPart, 3 a part of UploadLargeFile. FinishTransfer sets it back to 0, so each kind is set
  /// just before the request it describes.
  /// </summary>
  private int requestKind;
  /// <summary>
  /// credentialsChanged lets the next sign-in overwrite FragmentSize and SimpleUploadLimit.
  /// retryingPart narrows FinishTransfer during a part retry. lastListType is the kind of the
  /// previous ListFiles call: -1 for none, 0 names, 1 unfinished large files, 2 versions.
  /// </summary>
  private bool credentialsChanged; private bool retryingPart; private int lastListType;

  /// <summary>
  /// Sign-in results: account id, the bucket id, bucket name and name prefix a restricted key is
  /// bound to, the token, capabilities and part sizes. ParseAuthorization stores each in a
  /// differently named slot of this record.
  /// </summary>
  private DocumentInfo accountInfo = new DocumentInfo();
  private EntryList appKeys = new EntryList();
  private EntryList buckets = new EntryList();
  private EntryList files = new EntryList();
  /// <summary>
  /// Used in both directions. AddFileMetadata fills it for uploads, copies and bucket info, while
  /// GetFileInfo and ListBucketById clear it and refill it from responses. Metadata meant for an
  /// upload must therefore be added after those calls.
  /// </summary>
  private EntryList fileMetadata = new EntryList();
  private EntryList parts = new EntryList();
  /// <summary>
  /// Name/value pairs that BuildRequestUrl adds to the query fields of every request; they are not
  /// sent as HTTP headers. FinishTransfer clears them during a part retry.
  /// </summary>
  private EntryList customHeaders = new EntryList();
  /// <summary>
  /// Base API URL from sign-in. BuildApiUrl puts it in front of every operation name.
  /// </summary>
  private TextBuilder apiUrl = new TextBuilder();
  /// <summary>
  /// Resume point for ListKeys: the nextApplicationKeyId of the last page read, empty once no
  /// further page remains.
  /// </summary>
  private TextBuilder appKeyCursor = new TextBuilder();
  private TextBuilder applicationKey = new TextBuilder();
  private TextBuilder applicationKeyId = new TextBuilder();
  /// <summary>
  /// Client modification time, set only through the ClientModifiedTime config. It is sent as
  /// src_last_modified_millis in upload headers and fileInfo objects.
  /// </summary>
  private TextBuilder clientModifiedTime = new TextBuilder();
  private TextBuilder contentType = new TextBuilder();
  private TextBuilder delimiter = new TextBuilder();
  /// <summary>
  /// Token and base URL for DownloadFileByName. Every sign-in overwrites DownloadURL; the token is
  /// set only by config.
  /// </summary>
  private TextBuilder downloadAuthToken = new TextBuilder();
  private TextBuilder downloadUrl = new TextBuilder();
  /// <summary>
  /// Sign-in endpoint from the AuthorizeURL config; while it is empty, Authorize2 uses the built-in
  /// one. ResetState does not clear it, so a configured endpoint survives ResetTransfer.
  /// </summary>
  private TextBuilder authorizeUrl = new TextBuilder();
  /// <summary>
  /// Upload source when no file or stream is set. Download and SendRequest also pass it to
  /// CompleteDownload.
  /// </summary>
  private ByteBuffer fileData = new ByteBuffer();
  /// <summary>
  /// Cursor shared by two listing kinds: the next file name for name listings and the next file id
  /// for unfinished large files. The lastListType check keeps one kind's cursor from being sent
  /// with the other.
  /// </summary>
  private TextBuilder startFileName = new TextBuilder();
  /// <summary>
  /// Bucket revision as text; UpdateBucket parses it into a number for ifRevisionIs.
  /// </summary>
  private TextBuilder ifRevision = new TextBuilder();
  /// <summary>
  /// Next part number for public ListParts paging, held as text.
  /// </summary>
  private TextBuilder partCursor = new TextBuilder();
  private TextBuilder namePrefix = new TextBuilder();
  /// <summary>
  /// Header text that ParseResponseHeaders splits into FormFields before each request is sent.
  /// </summary>
  private TextBuilder rawResponseHeaders = new TextBuilder();
  /// <summary>
  /// Versions cursor: the next file name, followed by the separator and the next file id when the
  /// server returns one.
  /// </summary>
  private TextBuilder fileVersionCursor = new TextBuilder();
  /// <summary>
  /// These three hold the large upload in progress: the part token, the file id from
  /// StartLargeFile, and the part upload URL. They survive a failed upload and are cleared after
  /// the file is finished; the URL and token are also cleared on a part token error.
  /// </summary>
  private TextBuilder uploadPartAuthToken = new TextBuilder();
  private TextBuilder largeFileId = new TextBuilder();
  private TextBuilder uploadPartUrl = new TextBuilder();
  /// <summary>
  /// Null when the owner does not take events. Each Fire method below checks it before forwarding.
  /// </summary>
  private IFileEventSink eventSink = null;
  

  /// <summary>
  /// Account token from the last sign-in. Empty means not signed in: EnsureAuthorized then signs
  /// in. WriteRequestLog empties it on a token error in an ordinary API call.
  /// </summary>
  private TextBuilder authToken = new TextBuilder();


  /// <summary>
  /// Both constructor arguments go to the base and to the hash context. ResetState runs last
  /// because it also resets hashContext, which must already exist.
  /// </summary>
  public B2Client(Object osp, Object crb) : base(osp, crb) {
    // Events reach the host only when the owner implements the event sink; otherwise they are
    // dropped.
    if (osp is IFileEventSink) eventSink = (IFileEventSink) osp;
    hashContext = new RequestContext2(osp, crb);
    ResetState();
  }

  /// <summary>
  /// Returns every setting, cursor, token and cached list to its starting value. -1 in
  /// FragmentSize, SimpleUploadLimit and the Max limits means not set; with FragmentSize at -1, the
  /// next sign-in fills it from the server.
  /// </summary>
  private void ResetState() {
    credentialsChanged = false;
    requestKind = 0;
    FragmentSize = -1;
    lastListType = -1;
    listWithMetadata = false;
    maxAppKeyResults = -1;
    maxPartResults = -1;
    maxResults = -1;
    nextPartNumber = 0;

    ProgressAbsolute = true;
    sendMetadataOnCopy = false;
    simpleUploadLimit = -1L;
    retryingPart = false;

    accountInfo.Reset();
    apiUrl.Clear();
    appKeyCursor.Clear();
    appKeys.Clear();
    applicationKey.Clear();
    applicationKeyId.Clear();
    authToken.Clear();
    uploadPartAuthToken.Clear();
    largeFileId.Clear();
    uploadPartUrl.Clear();
    buckets.Clear();
    clientModifiedTime.Clear();
    contentType.Clear();
    delimiter.Clear();
    downloadAuthToken.Clear();
    downloadUrl.Clear();
    fileData.Clear();
    startFileName.Clear();
    files.Clear();
    hashContext.Reset();
    ifRevision.Clear();

    fileMetadata.Clear();
    partCursor.Clear();
    parts.Clear();
    namePrefix.Clear();
    customHeaders.Clear();
    rawResponseHeaders.Clear();
    fileVersionCursor.Clear();
  }

  
  /// <summary>
  /// Returns the live sign-in record, not a copy, so later sign-ins show up in a reference taken
  /// earlier.
  /// </summary>
  public DocumentInfo GetName() {
    return accountInfo;
  }

  /// <summary>
  /// Returns the key-listing cursor left by the last ListKeys call; it is empty when no further
  /// page remains.
  /// </summary>
  public String SetupWriter() {
    return appKeyCursor.GetString();
  }

  /// <summary>
  /// A cursor set here makes the next ListKeys start from that key id. With the base's
  /// AccumulatePages on, that page is added to appKeys instead of replacing it.
  /// </summary>
  public void SetApplicationKeyCursor(String value) {
    appKeyCursor.Assign(value);
  }

  /// <summary>
  /// Live list that ListKeys refills; creating or deleting a key does not update it.
  /// </summary>
  public EntryList GetAppKeys() {
    return appKeys;
  }

  public String GetApplicationKey() {
    return applicationKey.GetString();
  }

  public void SetApplicationKey(String value) {
    // Flags a change only when an earlier non-empty value is being replaced by a different one.
    // The first assignment does not count.
    if (!(applicationKey.Length() <= 0 || applicationKey.EqualsText(value))) credentialsChanged = true;

    applicationKey.Assign(value);
  }

  public String GetApplicationKeyId() {
    return applicationKeyId.GetString();
  }

  /// <summary>
  /// Same change rule as SetApplicationKey. For example, id k1 replaced by k2 marks a change, so
  /// the next sign-in replaces the part sizes.
  /// </summary>
  public void SetApplicationKeyId(String value) {
    if (!(applicationKeyId.Length() <= 0 || applicationKeyId.EqualsText(value))) credentialsChanged = true;

    applicationKeyId.Assign(value);
  }

  /// <summary>
  /// Filled by ListBuckets and ListBucketById; each clears it first.
  /// </summary>
  public EntryList GetBuckets() {
    return buckets;
  }

  /// <summary>
  /// Returns the content type used by uploads, StartLargeFile and metadata-replacing copies. When
  /// it is empty those requests send b2/x-auto.
  /// </summary>
  public String GetText() {
    return contentType.GetString();
  }

  public void SetContentType(String value) {
    contentType.Assign(value);
  }

  /// <summary>
  /// Sent as the delimiter field by name and version listings only, not by unfinished-large-file
  /// listings.
  /// </summary>
  public String GetSubTree() {
    return delimiter.GetString();
  }

  public void SetDelimiter(String value) {
    delimiter.Assign(value);
  }

  /// <summary>
  /// Returns the current bytes of the buffer that uploads fall back on and that Download and
  /// SendRequest pass to CompleteDownload.
  /// </summary>
  public byte[] GetFileData() {
    return fileData.ToArray();
  }

  public void SetFileData(byte[] value) {
    fileData.Set(value);
  }

  public String GetStartFileName() {
    return startFileName.GetString();
  }

  /// <summary>
  /// Sets the shared listing cursor. It is sent only when the next listing is the same kind as the
  /// call before it. On the first listing lastListType is -1, so a cursor set here beforehand is
  /// not sent.
  /// </summary>
  public void IsDefined(String value) {
    startFileName.Assign(value);
  }

  /// <summary>
  /// Filled by the listings and by GetFileInfo. Listings clear it unless they continue a page with
  /// AccumulatePages on.
  /// </summary>
  public EntryList GetFiles() {
    return files;
  }

  /// <summary>
  /// Returns -1 until the caller, a config setting or the first sign-in sets it.
  /// </summary>
  public int GetFragmentSize() {
    return FragmentSize;
  }

  /// <summary>
  /// Throws code 202 for values out of range: 5242880 is accepted, 5242879 is not. A value set here
  /// before sign-in is not replaced by the server's recommended size unless the key or key id later
  /// changes.
  /// </summary>
  public void SetFragmentSize(int value) {
    // 5242880 bytes is 5 MiB, so fragments are at least that size.
    if (!(value >= 5242880 && value <= int.MaxValue)) throw new ProviderException(202, "Valid values for FragmentSize are 5242880 to 2147483647, inclusive.");

    FragmentSize = value;
  }

  private int GetMaxAppKeyResults() {
    return maxAppKeyResults;
  }

  /// <summary>
  /// Reached only through the MaxAppKeyResults config. -1 leaves maxKeyCount out of ListKeys; 0 or
  /// 10001 throw code 202.
  /// </summary>
  private void SetMaxAppKeyResults(int value) {
    if (!(value == -1 || value >= 1 && value <= 10000)) throw new ProviderException(202, "Valid values for MaxAppKeyResults are -1 or 1-10000 (inclusive).");

    maxAppKeyResults = value;
  }

  private int GetMaxPartResults() {
    return maxPartResults;
  }

  /// <summary>
  /// Reached only through the MaxPartResults config; -1 leaves maxPartCount out of public
  /// ListParts. FinishLargeFile does not use it and always asks for 1000 parts per page.
  /// </summary>
  private void SetMaxPartResults(int value) {
    if (!(value == -1 || value >= 1 && value <= 1000)) throw new ProviderException(202, "Valid values for MaxPartResults are -1 or 1-1000 (inclusive).");

    maxPartResults = value;
  }

  private int GetMaxResults() {
    return maxResults;
  }

  /// <summary>
  /// Used as maxFileCount by name and version listings; -1 leaves the field out.
  /// Unfinished-large-file listing ignores it.
  /// </summary>
  private void SetMaxResults(int value) {
    if (!(value == -1 || value >= 1 && value <= 10000)) throw new ProviderException(202, "Valid values for MaxResults are -1 or 1-10000 (inclusive).");

    maxResults = value;
  }

  /// <summary>
  /// Returns the same list that AddFileMetadata fills and that GetFileInfo and ListBucketById
  /// refill.
  /// </summary>
  public EntryList GetParent() {
    return fileMetadata;
  }

  /// <summary>
  /// Returns the text that ParseResponseHeaders turns into request header entries on every send.
  /// </summary>
  public String GetRawResponseHeaders() {
    return rawResponseHeaders.GetString();
  }

  public void SetRawResponseHeaders(String value) {
    rawResponseHeaders.Assign(value);
  }

  /// <summary>
  /// Next part number for public ListParts paging; empty before the first page and after the last.
  /// </summary>
  public String GetPartCursor() {
    return partCursor.GetString();
  }

  public void SetPartCursor(String value) {
    partCursor.Assign(value);
  }

  /// <summary>
  /// Parts from public ListParts. FinishLargeFile gathers parts into its own list and leaves this
  /// one alone.
  /// </summary>
  public EntryList GetParts() {
    return parts;
  }

  public String GetNamePrefix() {
    return namePrefix.GetString();
  }

  /// <summary>
  /// Prefix for all three listings. A restricted key's prefix copied in by ListFiles stays here
  /// until it is changed or reset.
  /// </summary>
  public void SetNamePrefix(String value) {
    namePrefix.Assign(value);
  }

  /// <summary>
  /// Entries added with AddCustomHeader; BuildRequestUrl adds each to the query fields of every
  /// request.
  /// </summary>
  public EntryList GetCustomHeaders() {
    return customHeaders;
  }

  /// <summary>
  /// Range text held by the base. CopyFile and CopyPart send it as the range field.
  /// </summary>
  public String GetRange() {
    return Range.GetString();
  }

  public void SetRange(String value) {
    Range.Assign(value);
  }

  /// <summary>
  /// Empty unless an upload is in progress. Format is fileId, separator, next part number, then
  /// optionally the part URL and its token. Example: "abc&lt;#[|]#&gt;3" or
  /// "abc&lt;#[|]#&gt;3&lt;#[|]#&gt;url&lt;#[|]#&gt;tok".
  /// </summary>
  public String GetResumableUploadState() {
    // A state exists only while a large upload has started and not finished, that is, with a file
    // id and a part number of at least 1.
    bool nfv = nextPartNumber > 0 && largeFileId.Length() != 0;
    if (!nfv) return "";

    // Built in ScratchBuffer; the returned string is copied out before other calls reuse the
    // buffer.
    ScratchBuffer.CopyFrom(largeFileId);
    ScratchBuffer.Append("<#[|]#>");
    ScratchBuffer.AppendInt(nextPartNumber);

    // The URL and token are added only as a pair. If either is empty, the 2-field form is returned
    // and a resumed upload asks for new ones.
    nfv = uploadPartUrl.Length() > 0 && uploadPartAuthToken.Length() > 0;
    if (nfv) {
      ScratchBuffer.Append("<#[|]#>");
      ScratchBuffer.Append(uploadPartUrl.GetString());
      ScratchBuffer.Append("<#[|]#>");
      ScratchBuffer.Append(uploadPartAuthToken.GetString());
    }

    return ScratchBuffer.GetString();
  }

  public void ApplyResumableUploadState(String value) {
    StringList stateParts = new StringList();
    // Example: "f1<#[|]#>4<#[|]#>u<#[|]#>t" splits into four fields, giving file id f1, next part
    // 4, part URL u and token t.
    SplitList(value, "<#[|]#>", stateParts);

    // Only the 2-field and 4-field forms from GetResumableUploadState are accepted. A 3-field
    // value is rejected.
    bool nfv = stateParts.Size() == 2 || stateParts.Size() == 4;
    if (!nfv) throw new ProviderException(202, "Invalid ResumableUploadState value.");

    largeFileId.Assign(stateParts.ItemAt(0));
    nextPartNumber = stateParts.IntAt(1);
    
    // Part numbers start at 1, so zero or negative would not name a part to resume from.
    nfv = nextPartNumber > 0;
    if (!nfv) throw new ProviderException(202, "Invalid ResumableUploadState value.");

    // In the 2-field form the stored part URL and token are left as they are. UploadLargeFile
    // fetches new ones only when either is empty.
    nfv = stateParts.Size() == 4;
    if (nfv) {
      uploadPartUrl.Assign(stateParts.ItemAt(2));
      uploadPartAuthToken.Assign(stateParts.ItemAt(3));
    }
  }

  public long GetSimpleUploadLimit() {
    return simpleUploadLimit;
  }

  public void SetSimpleUploadLimit(long value) {
    // 5368709120 bytes is 5 GiB. -1 turns off the large-file path.
    if (!(value >= -1 && value <= 5368709120L)) throw new ProviderException(202, "SimpleUploadLimit must be a value in the range -1 to 5368709120, inclusive.");

    // Example: with 104857600, a file of 104857600 bytes still goes in one request and one of
    // 104857601 bytes takes the large-file path, because UploadFile compares with greater-than.
    simpleUploadLimit = value;
  }

  public String GetFileVersionCursor() {
    return fileVersionCursor.GetString();
  }

  public void SetFileVersionCursor(String value) {
    fileVersionCursor.Assign(value);
  }

  /// <summary>
  /// Resets this client's settings and cached results after the base state is reset.
  /// </summary>
  public override void ResetTransfer() {
    base.ResetTransfer();
    ResetState();
  }

  /// <summary>
  /// Single entry point for named config settings. A query returns the current value as text; a set
  /// stores the value and returns empty text. Names are tried in a fixed order, and any name not
  /// matched goes to the base. Validated settings throw code 202 here just as their typed setters
  /// do.
  /// </summary>
  protected internal override String GetAttributeValue(ConfigProperty oew) {
    // The account authorization URL; empty for Backblaze's own (a local stand-in sets its URL).
    if (oew.IsNamed("AuthorizeURL")) {
      if (oew.IsQuery()) return authorizeUrl.GetString();
      authorizeUrl.Assign(oew.GetValue());
      return "";
    }

    // APIURL and APIVersion answer only queries. Setting either matches no branch here and goes to
    // the base.
    bool nfv = !oew.IsNamed("APIURL") || !oew.IsQuery();
    if (!nfv) {
      return apiUrl.GetString();
    }

    nfv = !oew.IsNamed("APIVersion") || !oew.IsQuery();
    if (!nfv) {
      // The version is fixed; BuildApiUrl writes the same v2 segment.
      return "v2";
    }

    nfv = !oew.IsNamed("ClientModifiedTime");
    if (!nfv) {
      nfv = !oew.IsQuery();
      if (!nfv) return clientModifiedTime.GetString();

      clientModifiedTime.Assign(oew.GetValue());

    }
    else {
      nfv = !oew.IsNamed("DownloadAuthToken");
      if (!nfv) {
        nfv = !oew.IsQuery();
        if (!nfv) return downloadAuthToken.GetString();

        downloadAuthToken.Assign(oew.GetValue());

      }
      else {
        nfv = !oew.IsNamed("DownloadURL");
        if (!nfv) {
          nfv = !oew.IsQuery();
          if (!nfv) return downloadUrl.GetString();

          downloadUrl.Assign(oew.GetValue());

        }
        else {
          nfv = !oew.IsNamed("FragmentSize");
          if (!nfv) {
            nfv = !oew.IsQuery();
            if (!nfv) return GetFragmentSize().ToString();

            // Routed through SetFragmentSize, so the config path applies the same 5242880 minimum.
            SetFragmentSize(oew.GetIntValue());

          }
          else {
            nfv = !oew.IsNamed("IfRevision");
            if (!nfv) {
              nfv = !oew.IsQuery();
              if (!nfv) return ifRevision.GetString();

              ifRevision.Assign(oew.GetValue());

            }
            else {
              nfv = !oew.IsNamed("ListWithMetadata");
              if (!nfv) {
                nfv = !oew.IsQuery();
                // Booleans are reported as the text True or False.
                if (!nfv) return listWithMetadata ? "True" : "False";

                listWithMetadata = oew.GetBoolValue();

              }
              else {
                nfv = !oew.IsNamed("MaxAppKeyResults");
                if (!nfv) {
                  nfv = !oew.IsQuery();
                  if (!nfv) return GetMaxAppKeyResults().ToString();

                  SetMaxAppKeyResults(oew.GetIntValue());

                }
                else {
                  nfv = !oew.IsNamed("MaxPartResults");
                  if (!nfv) {
                    nfv = !oew.IsQuery();
                    if (!nfv) return GetMaxPartResults().ToString();

                    SetMaxPartResults(oew.GetIntValue());

                  }
                  else {
                    nfv = !oew.IsNamed("MaxResults");
                    if (!nfv) {
                      nfv = !oew.IsQuery();
                      if (!nfv) return GetMaxResults().ToString();

                      SetMaxResults(oew.GetIntValue());

                    }
                    else {
                      nfv = !oew.IsNamed("ResumableUploadState");
                      if (!nfv) {
                        nfv = !oew.IsQuery();
                        if (!nfv) return GetResumableUploadState();

                        // Routed through the parser, so a malformed state throws 202 here too.
                        ApplyResumableUploadState(oew.GetValue());

                      }
                      else {
                        nfv = !oew.IsNamed("SendMetadataOnCopy");
                        if (!nfv) {
                          nfv = !oew.IsQuery();
                          if (!nfv) return sendMetadataOnCopy ? "True" : "False";

                          sendMetadataOnCopy = oew.GetBoolValue();

                        }
                        else {
                          nfv = !oew.IsNamed("SimpleUploadLimit");
                          if (!nfv) {
                            nfv = !oew.IsQuery();
                            if (!nfv) return GetSimpleUploadLimit().ToString();

                            // Parsed as a long, so values above int.MaxValue, up to 5368709120,
                            // are accepted.
                            SetSimpleUploadLimit(oew.GetLongValue());

                          }
                          else {
                            return base.GetAttributeValue(oew);
                          }
                        }
                      }
                    }
                  }
                }
              }
            }
          }
        }
      }
    }

    // Reached after any set that matched above; sets return empty text.
    return "";
  }

  /// <summary>
  /// Cancels an unfinished large file by id with a single query-field request. This client's own
  /// resumable state is left unchanged.
  /// </summary>
  public void CancelLargeFile(String multipartFileId) {
    EnsureAuthorized();

    RequireNonEmpty(multipartFileId, "MultipartFileId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_cancel_large_file", url);

    SetExtraField("fileId", multipartFileId);

    SendText(url.GetString(), 1, "");
  }

  /// <summary>
  /// An empty name is rejected before anything is added; the value is not checked.
  /// </summary>
  public void AddFileMetadata(String name, String value) {
    RequireNonEmpty(name, "Name must be specified when calling this method.");

    ValuePair entry = new ValuePair();
    entry.SetLabel(name);
    entry.SetText(value);

    fileMetadata.Add(entry);
  }

  /// <summary>
  /// Stored through the base's AddEntry; BuildRequestUrl later sends these as query fields.
  /// </summary>
  public void AddCustomHeader(String name, String value) {
    AddEntry(customHeaders, name, value, false);
  }

  /// <summary>
  /// Signs in with the key id and key as user and password under auth scheme 0, then reads the
  /// account details through ParseAuthorization. Both values must be non-empty. A successful
  /// sign-in replaces the API URL, DownloadURL and, when present, the account token.
  /// </summary>
  public void Authorize2() {
    RequireNonEmpty(applicationKeyId.GetString(), "The ApplicationKeyId property must be set before calling this method.");

    RequireNonEmpty(applicationKey.GetString(), "The ApplicationKey property must be set before calling this method.");

    SetAuthScheme(0);

    SetUser(applicationKeyId.GetString());

    SetPassword(applicationKey.GetString());

    // Set to -1, not 0, so SendUploadPart does not replace the key credentials with the account
    // token.
    requestKind = -1;

    // The AuthorizeURL config replaces the built-in endpoint when it is set; the request has no
    // body.
    SendText(authorizeUrl.Length() > 0 ? authorizeUrl.GetString() : "https://api.backblazeb2.com/b2api/v2/b2_authorize_account", 1, "");

    ParseAuthorization();
  }

  /// <summary>
  /// Reads every uploaded part of the file, then posts the file id and the parts' SHA-1 values in
  /// one JSON body. keepRequestState stays true across the listing and finish requests, so SendData
  /// does not reset shared transfer state between them.
  /// </summary>
  public void FinishLargeFile(String multipartFileId) {
    EnsureAuthorized();

    RequireNonEmpty(multipartFileId, "MultipartFileId must be specified when calling this method.", true);

    try {
      keepRequestState = true;

      // Reset once at the start; the flag then holds off further resets until the finally block.
      ResetForNewTransfer();

      EntryList vxb = new EntryList();

      // bev serves as the part cursor here and must start empty so listing begins at the first
      // part.
      ScratchBuffer.Clear();

      TextBuilder url;
      
      ElementState part;
      int index;
      bool nfv;

      do {
        // All parts are gathered, 1000 per page, without raising list events. The SHA-1 array
        // below is built in the order the server lists them.
        ListPartsPage(multipartFileId, 1000, false, vxb, ScratchBuffer);

        // Example: a page that ends with nextPartNumber 1001 makes the next pass send
        // startPartNumber 1001. A page without it empties the buffer and ends the loop. With
        // resultsToList false and a non-empty cursor, ListPartsPage keeps earlier pages, so vxb
        // holds every part when the loop ends.
        nfv = ScratchBuffer.Length() > 0;
      } while (nfv);

      url = new TextBuilder();
      BuildApiUrl("b2_finish_large_file", url);

      // base.SetupWriter starts the body in resultWriter. It is not this class's SetupWriter,
      // which only returns the key cursor.
      base.SetupWriter();
      resultWriter.BeginObject();
      WriteAttribute("fileId", multipartFileId);
      resultWriter.WritePropertyName("partSha1Array");

      resultWriter.BeginArray();

      part = null;

      for (index = 0; index < vxb.Size(); index++) {
        part = (ElementState) vxb.ItemAt(index);
          resultWriter.WriteValue(part.GetDescription(), 2);
      }

      resultWriter.EndArray();

      resultWriter.EndObject();

      SendText(url.GetString(), 2, resultWriter.GetJson());
    }
    finally {
      keepRequestState = false;
      ClearRequestState();
    }
  }

  /// <summary>
  /// Server-side copy of srcFileId to destFileName. It sends Range as the range field and returns
  /// the new file's id from the response. destBucketId is not required to be set.
  /// </summary>
  public String CopyFile(String srcFileId, String destBucketId, String destFileName) {
    EnsureAuthorized();

    RequireNonEmpty(srcFileId, "SrcFileId must be specified when calling this method.", true);

    RequireNonEmpty(destFileName, "DestFileName must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_copy_file", url);

    base.SetupWriter();
    resultWriter.BeginObject();
    WriteAttribute("sourceFileId", srcFileId);
    WriteValue("destinationBucketId", destBucketId, 2);
    WriteAttribute("fileName", destFileName);
    WriteValue("range", Range.GetString(), 2);

    // Metadata is replaced only when SendMetadataOnCopy is on and there is a content type, time or
    // metadata to send. Otherwise the source's metadata is copied.
    bool nfv = !sendMetadataOnCopy || !(contentType.Length() > 0 || clientModifiedTime.Length() > 0 || fileMetadata.Size() > 0);
    if (!nfv) {
      WriteAttribute("metadataDirective", "REPLACE");
      // Without a content type the service is asked to detect one.
      WriteAttribute("contentType", contentType.Length() > 0 ? contentType.GetString() : "b2/x-auto");

      WriteFileInfo("fileInfo", false);
    }
    else {
      WriteAttribute("metadataDirective", "COPY");
    }

    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());

    SetPath("/json/fileId");

    return base.GetText();
  }

  /// <summary>
  /// Copies bytes from an existing file into part partNumber of an unfinished large file.
  /// partNumber is sent as given, and nextPartNumber is not advanced.
  /// </summary>
  public void CopyPart(String srcFileId, String multipartFileId, int partNumber) {
    EnsureAuthorized();

    RequireNonEmpty(srcFileId, "SrcFileId must be specified when calling this method.", true);

    RequireNonEmpty(multipartFileId, "MultipartFileId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_copy_part", url);

    base.SetupWriter();
    resultWriter.BeginObject();
    WriteAttribute("sourceFileId", srcFileId);
    WriteAttribute("largeFileId", multipartFileId);

    WriteInt("partNumber", partNumber);

    WriteValue("range", Range.GetString(), 2);

    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());
  }

  /// <summary>
  /// Creates an application key for the signed-in account. validDuration is in seconds.
  /// </summary>
  public String CreateKey(String keyName, String capabilities, String allowedBucketId, String allowedPrefix, long validDuration) {
    EnsureAuthorized();

    RequireNonEmpty(keyName, "KeyName must be specified when calling this method.");

    RequireNonEmpty(capabilities, "Capabilities cannot be empty.");

    // A prefix is accepted only together with a bucket id; a bucket id alone is allowed.
    bool nfv = TextLength(allowedBucketId) != 0 || TextLength(allowedPrefix) <= 0;
    if (!nfv) throw new ProviderException(202, "A value must be specified for AllowedBucketId in order to specify a value for AllowedPrefix.");

    TextBuilder url = new TextBuilder();
    StringList capabilityList = new StringList();

    BuildApiUrl("b2_create_key", url);
    // Example: "listFiles,readFiles" becomes a capabilities array of two items.
    SplitList(capabilities, ",", capabilityList);

    base.SetupWriter();
    resultWriter.BeginObject();
    // The account id comes from the sign-in record that ParseAuthorization filled.
    WriteAttribute("accountId", accountInfo.GetHeader());
    WriteArrayItems("capabilities", capabilityList, 2);
    WriteAttribute("keyName", keyName);

    // Zero or negative durations leave the field out.
    nfv = validDuration > 0;
    if (nfv) {
      WriteLong("validDurationInSeconds", validDuration);
    }

    WriteValue("bucketId", allowedBucketId, 2);
    WriteValue("namePrefix", allowedPrefix, 2);

    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());

    SetPath("/json/applicationKeyId");
    // Returns id and secret on two lines, id first.
    ScratchBuffer.Assign(base.GetText());

    ScratchBuffer.AppendChar('\n');

    SetPath("/json/applicationKey");
    ScratchBuffer.Append(base.GetText());

    return ScratchBuffer.GetString();
  }

  /// <summary>
  /// Creates a bucket and returns its id. Bucket info comes only from fileMetadata, because
  /// WriteFileInfo adds the client time only for the field name fileInfo.
  /// </summary>
  public String CreateBucket(String bucketName, String bucketType) {
    EnsureAuthorized();

    RequireNonEmpty(bucketName, "BucketName must be specified when calling this method.", true);

    // An empty bucket type becomes a private bucket.
    if (TextLength(bucketType) == 0) bucketType = "allPrivate";

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_create_bucket", url);

    base.SetupWriter();
    resultWriter.BeginObject();
    WriteAttribute("accountId", accountInfo.GetHeader());
    WriteAttribute("bucketName", bucketName);
    WriteAttribute("bucketType", bucketType);
    
    WriteFileInfo("bucketInfo", false);
    
    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());

    SetPath("/json/bucketId");

    return base.GetText();
  }

  /// <summary>
  /// Deletes an application key by id with one query request; appKeys is not updated.
  /// </summary>
  public void DeleteKey(String keyId) {
    EnsureAuthorized();

    RequireNonEmpty(keyId, "KeyId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_delete_key", url);

    SetExtraField("applicationKeyId", keyId);

    SendText(url.GetString(), 1, "");
  }

  /// <summary>
  /// Sends the account id from the sign-in record together with the bucket id.
  /// </summary>
  public void DeleteBucket(String bucketId) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_delete_bucket", url);

    SetExtraField("accountId", accountInfo.GetHeader());
    SetExtraField("bucketId", bucketId);
    
    SendText(url.GetString(), 1, "");
  }

  /// <summary>
  /// Deletes every stored version whose name equals fileName exactly. The version ids are collected
  /// from paged listings first, then each is deleted with its own request. A failure part-way
  /// through stops the loop, and the versions deleted before it stay deleted.
  /// </summary>
  public void DeleteFileVersions(String bucketId, String fileName) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    RequireNonEmpty(fileName, "FileName must be specified when calling this method.", true);

    try {
      keepRequestState = true;

      ResetForNewTransfer();

      StringList versionIds = new StringList();

      TextBuilder url = new TextBuilder();

      CollectFileVersionIds(bucketId, fileName, versionIds);

      BuildApiUrl("b2_delete_file_version", url);
      
      // Ids are deleted in the reverse of the order they were listed.
      for (int iq = versionIds.Size() - 1; iq >= 0; iq--) {
        // Both fields are set on each pass so that every delete request carries its own name and
        // id.
        SetExtraField("fileName", fileName);
        SetExtraField("fileId", versionIds.ItemAt(iq));

        SendText(url.GetString(), 1, "");
      }
    }
    finally {
      keepRequestState = false;
      ClearRequestState();
    }
  }

  /// <summary>
  /// Deleting needs the file name as well as the id, so the name is read first with
  /// b2_get_file_info.
  /// </summary>
  public void DeleteFileVersion(String fileId) {
    EnsureAuthorized();

    RequireNonEmpty(fileId, "FileId must be specified when calling this method.", true);

    try {
      keepRequestState = true;

      ResetForNewTransfer();

      TableInfo fileInfo = new TableInfo();

      TextBuilder url = new TextBuilder();
      
      FetchFileInfo(fileId, fileInfo);

      BuildApiUrl("b2_delete_file_version", url);

      // GetIsbn holds the fileName, as ParseFileInfo fills it.
      SetExtraField("fileName", fileInfo.GetIsbn());
      SetExtraField("fileId", fileId);

      SendText(url.GetString(), 1, "");
    }
    finally {
      keepRequestState = false;
      ClearRequestState();
    }
  }

  /// <summary>
  /// Downloads from DownloadURL/file/bucket/name, with the bucket and file names encoded. It is the
  /// only operation that can run without an account token, using a token supplied by config
  /// instead.
  /// </summary>
  public void DownloadFileByName(String bucketName, String fileName) {
    // With no account token, download may use only the DownloadURL and DownloadAuthToken configs.
    // The two must be set together, or both left empty, which triggers a sign-in.
    bool nfv = !(authToken.Length() == 0);
    if (!nfv) {
      nfv = !(downloadAuthToken.Length() > 0 && downloadUrl.Length() == 0);
      if (!nfv) throw new ProviderException(202, "The DownloadURL config must be set if the DownloadAuthToken config is set.");

      nfv = !(downloadAuthToken.Length() == 0 && downloadUrl.Length() > 0);
      if (!nfv) {
        // If only DownloadURL is set, signing in with keys is still allowed. With no keys either,
        // this fails.
        nfv = !(applicationKeyId.Length() == 0 && applicationKey.Length() == 0);
        if (!nfv) throw new ProviderException(202, "The DownloadAuthToken config must be set if the DownloadURL config is set.");

        Authorize2();
      }

      // Example: with only DownloadURL and the keys set, Authorize2 has already run above and
      // refilled DownloadURL from the sign-in, so this check no longer finds both empty and does
      // not sign in again.
      nfv = !(downloadAuthToken.Length() == 0 && downloadUrl.Length() == 0);
      if (!nfv) {
        Authorize2();
      }
    }
    else {
      // With an account token, DownloadURL comes from sign-in or was set by hand.
      nfv = !(downloadUrl.Length() == 0);
      if (!nfv) throw new ProviderException(202, "The DownloadURL config cannot be empty; call Authorize() or set it manually.");
    }

    RequireNonEmpty(bucketName, "BucketName must be specified when calling this method.", true);

    RequireNonEmpty(fileName, "FileName must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    url.Assign(downloadUrl.GetString());
    url.Append("/file/");
    url.AppendEncoded(bucketName);
    url.AppendChar('/');
    url.AppendEncoded(fileName);

    nfv = downloadAuthToken.Length() > 0;
    // Makes a token error here report code 701, and no token is cleared.
    if (nfv) requestKind = 1;

    // The configured download token takes precedence over the account token when both exist.
    Download(url.GetString(), downloadAuthToken.Length() > 0 ? downloadAuthToken.GetString() : authToken.GetString());
  }

  /// <summary>
  /// Downloads through the API URL rather than DownloadURL, with fileId as a query field and the
  /// account token.
  /// </summary>
  public void DownloadFileById(String fileId) {
    EnsureAuthorized();

    RequireNonEmpty(fileId, "FileId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_download_file_by_id", url);

    SetExtraField("fileId", fileId);

    Download(url.GetString(), authToken.GetString());
  }

  /// <summary>
  /// Lists one bucket by id and always reads its bucket info, collecting it into fileMetadata as
  /// well as raising events; ListWithMetadata has no effect here.
  /// </summary>
  public void ListBucketById(String bucketId) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_list_buckets", url);

    SetExtraField("accountId", accountInfo.GetHeader());
    SetExtraField("bucketId", bucketId);

    SendText(url.GetString(), 1, "");

    SetPath("/json/buckets");

    // An empty list is reported as not found, because the call filters by bucket id.
    if (GetChildCount() == 0) throw new ProviderException(600, "Server Error [not_found]: Bucket not found.");

    fileMetadata.Clear();
    buckets.Clear();

    ParseBuckets(true, true);
  }

  /// <summary>
  /// Returns a token limited to one bucket and name prefix for validDuration seconds. For example,
  /// 3600 is accepted, while 0 and 604801 throw 202.
  /// </summary>
  public String GetDownloadAuthorization(String allowedBucketId, String allowedPrefix, int validDuration) {
    EnsureAuthorized();

    RequireNonEmpty(allowedBucketId, "AllowedBucketId must be specified when calling this method.");

    RequireNonEmpty(allowedPrefix, "AllowedPrefix must be specified when calling this method.");

    // 604800 seconds is seven days.
    if (!(validDuration >= 1 && validDuration <= 604800)) throw new ProviderException(202, "ValidityDuration must be a value in the range 1 to 604800, inclusive");

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_get_download_authorization", url);

    SetExtraField("bucketId", allowedBucketId);
    SetExtraField("fileNamePrefix", allowedPrefix);
    SetExtraField("validDurationInSeconds", validDuration);

    SendText(url.GetString(), 1, "");

    SetPath("/json/authorizationToken");

    return base.GetText();
  }

  /// <summary>
  /// Replaces files with this one file's record and raises a file event. It then refills
  /// fileMetadata from the response's fileInfo object.
  /// </summary>
  public void GetFileInfo(String fileId) {
    EnsureAuthorized();

    RequireNonEmpty(fileId, "FileId must be specified when calling this method.", true);

    TableInfo fileInfo = new TableInfo();

    FetchFileInfo(fileId, fileInfo);

    files.Clear();
    files.Add(fileInfo);

    fileMetadata.Clear();
    FireFileList(fileInfo.GetAuthor(), fileInfo.GetIsbn(), fileInfo.GetTitle(), fileInfo.GetWeight(), fileInfo.GetSubtitle(), fileInfo.GetYear(), fileInfo.GetPages(), fileInfo.GetPublisher(), fileInfo.GetGenre());
    ParseMetadata("/json/fileInfo", fileInfo.GetTitle(), fileInfo.GetAuthor(), fileMetadata);
  }

  /// <summary>
  /// Returns the fileId from the b2_hide_file response.
  /// </summary>
  public String HideFile(String bucketId, String fileName) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    RequireNonEmpty(fileName, "FileName must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_hide_file", url);

    SetExtraField("bucketId", bucketId);
    SetExtraField("fileName", fileName);

    SendText(url.GetString(), 1, "");

    SetPath("/json/fileId");

    return base.GetText();
  }

  /// <summary>
  /// Reads one page of application keys, starting from appKeyCursor when it is set, and stores the
  /// next key id back into it.
  /// </summary>
  public void ListKeys() {
    EnsureAuthorized();

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_list_keys", url);

    SetExtraField("accountId", accountInfo.GetHeader());

    SetExtraFieldIf(maxAppKeyResults != -1, "maxKeyCount", maxAppKeyResults);

    SetExtraFieldIfSet("startApplicationKeyId", appKeyCursor.GetString());

    SendText(url.GetString(), 1, "");

    // Key results are appended only when continuing from a cursor and the base flag U is set.
    bool nfv = base.AccumulatePages && appKeyCursor.Length() != 0;
    if (!nfv) {
      appKeys.Clear();
    }
    
    ParseAppKeys();

    // Example: a page that ends with nextApplicationKeyId K9 leaves K9 in the cursor. A page
    // without it empties the cursor, which marks the last page.
    nfv = TryGetValueAt("/json/nextApplicationKeyId", true, appKeyCursor);
    if (!nfv) {
      appKeyCursor.Clear();
    }
  }

  /// <summary>
  /// Lists the account's buckets and refills buckets.
  /// </summary>
  public void ListBuckets() {
    EnsureAuthorized();

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_list_buckets", url);

    SetExtraField("accountId", accountInfo.GetHeader());
    // The bucket id a restricted key was bound to at sign-in. It is empty for an unrestricted key
    // and then not sent, so the listing is not filtered.
    SetExtraFieldIfSet("bucketId", accountInfo.GetFooter());

    SendText(url.GetString(), 1, "");

    buckets.Clear();

    // Metadata events follow ListWithMetadata; bucket info is not collected into fileMetadata
    // here.
    ParseBuckets(listWithMetadata, false);
  }

  /// <summary>
  /// Names listing, listType 0 in ListFiles.
  /// </summary>
  public void ListFileNames(String bucketId) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    ListFiles(0, bucketId);
  }

  /// <summary>
  /// Versions listing, listType 2 in ListFiles.
  /// </summary>
  public void ListFileVersions(String bucketId) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    ListFiles(2, bucketId);
  }

  /// <summary>
  /// Unfinished-large-file listing, listType 1 in ListFiles.
  /// </summary>
  public void ListUnfinishedLargeFiles(String bucketId) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId,"BucketId must be specified when calling this method.", true);

    ListFiles(1, bucketId);
  }

  /// <summary>
  /// Public listing of one page of parts. It raises a part event for each part and pages through
  /// partCursor.
  /// </summary>
  public void ListParts(String multipartFileId) {
    EnsureAuthorized();

    RequireNonEmpty(multipartFileId, "MultipartFileId must be specified when calling this method.", true);

    ListPartsPage(multipartFileId, maxPartResults, true, parts, partCursor);
  }

  /// <summary>
  /// Sends any API operation by name with caller data and keeps the response body in fileData. When
  /// the response is JSON, its text is also passed to WriteContent.
  /// </summary>
  public void SendRequest(String httpMethod, String operation, String data) {
    int method = ParseHttpMethod(httpMethod, 1);
    // Accepts method codes 1, 2 and 3; the error text calls them GET, HEAD and POST.
    bool nfv = method == 1 || method == 3 || method == 2;

    if (!nfv) throw new ProviderException(202, "HttpMethod must be GET, HEAD, or POST.");

    RequireNonEmpty(operation, "Operation must be specified when calling this method.");

    TextBuilder url = new TextBuilder();

    BuildApiUrl(operation, url);

    StartDownload(false, -1L, false);

    SendText(url.GetString(), method, data, false);

    CompleteDownload(fileData, false);

    nfv = !IsJson();
    if (!nfv) {
      TextBuilder zy = new TextBuilder();

      GetResponseText(zy);
      WriteContent(zy);
    }
  }

  /// <summary>
  /// Starts an unfinished large file and returns its id, which UploadPart, CopyPart, ListParts and
  /// FinishLargeFile take as multipartFileId. Content type, client time and fileMetadata are sent
  /// here, because SendPart sends only a part number and a SHA-1 with each part.
  /// </summary>
  public String StartLargeFile(String bucketId, String fileName) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    RequireNonEmpty(fileName, "FileName must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_start_large_file", url);

    base.SetupWriter();
    resultWriter.BeginObject();

    WriteAttribute("bucketId", bucketId);
    WriteAttribute("fileName", fileName);
    WriteAttribute("contentType", contentType.Length() > 0 ? contentType.GetString() : "b2/x-auto");

    WriteFileInfo("fileInfo", false);

    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());

    SetPath("/json/fileId");

    return base.GetText();
  }

  /// <summary>
  /// Changes the bucket type and/or replaces the bucket info. bucketInfoExists true sends the
  /// current fileMetadata as the new info, even when fileMetadata is empty.
  /// </summary>
  public void UpdateBucket(String bucketId, String bucketType, bool bucketInfoExists) {
    // Nothing to change means no request, and no sign-in either.
    bool nfv = TextLength(bucketType) > 0 || bucketInfoExists;
    if (!nfv) return;

    EnsureAuthorized();

    RequireNonEmpty(bucketId,"BucketId must be specified when calling this method.", true);

    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_update_bucket", url);

    base.SetupWriter();
    resultWriter.BeginObject();
    WriteAttribute("accountId", accountInfo.GetHeader());
    WriteAttribute("bucketId", bucketId);
    WriteValue("bucketType", bucketType, 2);

    // Passing true forces a bucketInfo object even with no entries, so existing info can be
    // replaced by an empty one.
    nfv = !bucketInfoExists;
    if (!nfv) {
      WriteFileInfo("bucketInfo", true);
    }

    // ifRevisionIs is sent only when IfRevision is set.
    nfv = !(ifRevision.Length() > 0);
    if (!nfv) {
      // ParseLong turns text such as 7 into the number 7 for ifRevisionIs.
      WriteLong("ifRevisionIs", ifRevision.ParseLong());
    }

    resultWriter.EndObject();

    SendText(url.GetString(), 2, resultWriter.GetJson());
  }

  /// <summary>
  /// Uploads fileData, a local file or a stream to bucketId under fileName and returns the new file
  /// id. Sizes over SimpleUploadLimit go to UploadLargeFile before any single-request setup.
  /// Smaller ones get an upload URL, then headers, then the body.
  /// </summary>
  public String UploadFile(String bucketId, String fileName) {
    EnsureAuthorized();

    RequireNonEmpty(bucketId, "BucketId must be specified when calling this method.", true);

    RequireNonEmpty(fileName, "FileName must be specified when calling this method.", true);
    
    // With a limit of -1 every upload goes through a single request, whatever its size.
    bool nfv = simpleUploadLimit == -1;
    if (!nfv) {
      CheckLocalFileReadable();

      // Bytes still to send from the current source. Example: with a limit of 200000000, a
      // 250000000-byte file takes the large-file path and a 150000000-byte file one request.
      long fileSize = GetRemainingUploadLength(fileData);

      nfv = !(fileSize > simpleUploadLimit);
      if (!nfv) {
        return UploadLargeFile(bucketId, fileName, fileSize);
      }
    }

    try {
      keepRequestState = true;

      ResetForNewTransfer();

      TextBuilder url = new TextBuilder();
      TextBuilder authorization = new TextBuilder();
      TextBuilder encodedName = new TextBuilder();

      // Each single upload asks for its own upload URL and token; the upload itself does not use
      // the account token.
      GetUploadUrl(bucketId, false, url, authorization);

      encodedName.AppendEncoded(fileName);

      // The file name is encoded for its header. For metadata below, only the values are encoded,
      // not the labels.
      AddFormField("X-Bz-File-Name", encodedName.GetString());
      base.SetContentType(contentType.Length() > 0 ? contentType.GetString() : "b2/x-auto");
      // Sent only when ClientModifiedTime is set.
      AddFormFieldIfSet("X-Bz-Info-src_last_modified_millis", clientModifiedTime.GetString());

      ValuePair entry;
      for (int iq = 0; iq < fileMetadata.Size(); iq++) {
        entry = (ValuePair) fileMetadata.ItemAt(iq);

        ScratchBuffer.Assign("X-Bz-Info-");
        ScratchBuffer.Append(entry.GetLabel());

        encodedName.Clear();
        encodedName.AppendEncoded(entry.GetText());

        AddFormField(ScratchBuffer.GetString(), encodedName.GetString());
      }

      // Kind 2 makes a token error report 702 without clearing any stored token.
      requestKind = 2;

      UploadData(url.GetString(), authorization.GetString(), true);
    }
    finally {
      keepRequestState = false;
      ClearRequestState();
    }

    // The new file's id is read from the upload response's JSON.
    SetPath("/json/fileId");

    return base.GetText();
  }

  /// <summary>
  /// Uploads the current data as one part of a large file the caller manages. It asks for a fresh
  /// part URL each time and neither uses nor changes nextPartNumber, largeFileId or the stored part
  /// URL, which belong to UploadLargeFile.
  /// </summary>
  public void UploadPart(String multipartFileId, int partNumber) {
    EnsureAuthorized();

    RequireNonEmpty(multipartFileId, "MultipartFileId must be specified when calling this method.", true);
    
    try {
      keepRequestState = true;
      
      ResetForNewTransfer();

      TextBuilder url = new TextBuilder();
      TextBuilder authorization = new TextBuilder();
      GetUploadUrl(multipartFileId, true, url, authorization);

      // The part number is sent as given; UploadData adds the SHA-1 of this part's data.
      AddFormField("X-Bz-Part-Number", partNumber);

      // Same as in UploadFile: a token error here reports 702.
      requestKind = 2;

      UploadData(url.GetString(), authorization.GetString(), false);
    }
    finally {
      keepRequestState = false;
      ClearRequestState();
    }
  }

  /// <summary>
  /// Writes a named metadata object into the JSON body being built. Example: for field fileInfo,
  /// with ClientModifiedTime 123 and one pair color/red, it writes src_last_modified_millis 123
  /// followed by color red. The time is added only when the field name is fileInfo.
  /// </summary>
  private void WriteFileInfo(String field, bool commaBefore) {
    bool src = CompareStrings("fileInfo", field) == 0 && clientModifiedTime.Length() > 0;

    // With commaBefore false the object is left out entirely when there is nothing to write.
    bool nfv = !commaBefore && fileMetadata.Size() == 0 && !src;
    if (nfv) return;

    resultWriter.WritePropertyName(field);
    resultWriter.BeginObject();

    nfv = !src;
    if (!nfv) {
      WriteAttribute("src_last_modified_millis", clientModifiedTime.GetString());
    }

    ValuePair entry;
    for (int iq = 0; iq < fileMetadata.Size(); iq++) {
      entry = (ValuePair) fileMetadata.ItemAt(iq);
      WriteAttribute(entry.GetLabel(), entry.GetText());
    }

    resultWriter.EndObject();
  }

  /// <summary>
  /// A stale token is not detected here. WriteRequestLog empties it on a token error, and the next
  /// call then signs in.
  /// </summary>
  private void EnsureAuthorized() {
    if (authToken.Length() == 0) Authorize2();
  }
	
	/// <summary>
	/// Example: b2_list_keys gives apiUrl/b2api/v2/b2_list_keys. Before any sign-in apiUrl is empty
	/// and the result starts at /b2api/.
	/// </summary>
	private void BuildApiUrl(String operation, TextBuilder url) {
    url.Assign(apiUrl.GetString());
    url.Append("/b2api/");
    url.Append("v2");
    url.AppendChar('/');
    url.Append(operation);
	}

	/// <summary>
	/// Used by both download methods. It adds a Range header when BuildRangeHeader yields text,
	/// sends the request and completes into fileData. Base transfer state is reset in the finally
	/// block even on failure; CompleteDownload runs only after a successful send.
	/// </summary>
	private void Download(String url, String downloadAuthToken) {
		BuildRangeHeader(ScratchBuffer);
		AddFormFieldIfSet("Range", ScratchBuffer.GetString());

		try {
			CheckResumeDownload(true);
			StartDownload(true);
			SetAuthorization(downloadAuthToken);

			SendText(url, 1, "", false);
		} finally {
      ResetForNewTransfer();
		}

		CompleteDownload(fileData, true);
	}

  /// <summary>
  /// Sends a request with method code 3 and no body to the file's download URL. Any
  /// ProviderException, whatever its code, counts as missing, so token and service errors also
  /// return false.
  /// </summary>
  protected internal bool FileExists(String bucketName, String fileName) {
    EnsureAuthorized();

    TextBuilder url = new TextBuilder();
    
    url.Assign(downloadUrl.GetString());
    url.Append("/file/");
    url.AppendEncoded(bucketName);
    url.AppendChar('/');
    url.AppendEncoded(fileName);
    
    try {
      SendText(url.GetString(), 3, "");
      return true;
    }
    catch (ProviderException) {}
    
    return false;
  }

  /// <summary>
  /// Hashes one upload source with hashContext and writes the digest into result as lower-case text
  /// for the X-Bz-Content-Sha1 header. OnFragmentWritten passes the part buffer. UploadData passes
  /// only a temp file path, which may be empty, so the fallbacks below decide.
  /// </summary>
  private void ComputeSha1(String filePath, ByteBuffer sourceStream, TextBuilder result) {
    hashContext.Reset();
    hashContext.SetUsePlatformHash(UsePlatformHash);
    hashContext.Configure(0);
    // The stream is kept open after hashing so the same stream can still be sent.
    hashContext.Configure("CloseInputStreamAfterProcessing=False");

    long sourceStreamLength = -1;
    
    // The hash source is taken in order: the given stream, a path, the base input stream, then the
    // stored file data.
    bool nfv = sourceStream == null;
    if (!nfv) {
      hashContext.SetInputData(sourceStream.ToArray());
    }
    else {
      nfv = TextLength(filePath) <= 0;
      if (!nfv) {
        hashContext.SetInputFile(filePath);
      }
      else {
        nfv = UploadStream == null;
        if (!nfv) {
          sourceStreamLength = GetUploadPosition();
          hashContext.SetInputStream(UploadStream);
        }
        else {
          nfv = LocalFile.GetLength() <= 0;
          if (!nfv) {
            hashContext.SetInputFile(GetLocalFilePath());
          }
          else {
            hashContext.SetInputData(fileData.ToArray());
          }
        }
      }
    }

    hashContext.Compute();

    // Passes the stream length, -1 unless the base input stream was hashed.
    base.SeekUploadStream(sourceStreamLength);

    result.SetBytes(hashContext.GetResult());
    result.ToLower();
  }
  
  /// <summary>
  /// One b2_get_file_info request; ParseFileInfo then reads from the response root.
  /// </summary>
  private void FetchFileInfo(String fileId, TableInfo fdc) {
    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_get_file_info", url);

    SetExtraField("fileId", fileId);

    SendText(url.GetString(), 1, "");

    ParseFileInfo("/json", fdc);
  }

  /// <summary>
  /// Common body of the three listings: listType 0 for names, 1 for unfinished large files, 2 for
  /// versions. It sends one page, refreshes files and raises events, then stores the next cursor
  /// for that kind.
  /// </summary>
  private void ListFiles(int listType, String bucketId) {
    TextBuilder url = new TextBuilder();

    // A call continues from the saved cursor only when it lists the same kind as the previous call
    // and a cursor is present. Switching kinds starts again from the first page.
    bool more = lastListType == listType && ((listType == 2 && fileVersionCursor.Length() > 0) || startFileName.Length() > 0);
    	
    StringList cursorParts;

    // With no prefix set, a key restricted to a name prefix at sign-in supplies it.
    bool nfv = TextLength(accountInfo.GetNotes()) <= 0 || namePrefix.Length() != 0;
    if (!nfv) {
      // Example: a key bound to prefix logs/, with NamePrefix unset, lists with prefix logs/, and
      // namePrefix keeps that value for later calls.
      namePrefix.Assign(accountInfo.GetNotes());
    }

    SetExtraField("bucketId", bucketId);
    // Unfinished-large-file listing takes the prefix under a different parameter name.
    SetExtraFieldIfSet(listType == 1 ? "namePrefix" : "prefix", namePrefix.GetString());

    switch (listType) {
      case 2:
        
        BuildApiUrl("b2_list_file_versions", url);

        SetExtraFieldIfSet("delimiter", delimiter.GetString());

        SetExtraFieldIf(maxResults != -1, "maxFileCount", maxResults);

        nfv = !more;
        if (!nfv) {
          cursorParts = new StringList();
          SplitList(fileVersionCursor.GetString(), "<#[|]#>", cursorParts);

          // startFileId is sent only when the cursor held both parts.
          SetExtraField("startFileName", cursorParts.ItemAt(0));

          // Example: cursor "a.txt<#[|]#>id7" sends startFileName a.txt and startFileId id7;
          // cursor "a.txt" sends only the name.
          SetExtraFieldIf(cursorParts.Size() == 2, "startFileId", cursorParts.ItemAt(1));
        }

        break;
      case 1:

        BuildApiUrl("b2_list_unfinished_large_files", url);

        nfv = !more;
        if (!nfv) {
          // For unfinished large files the cursor is a file id, kept in startFileName.
          SetExtraField("startFileId", startFileName.GetString());
        }

        break;
      case 0:

        BuildApiUrl("b2_list_file_names", url);

        SetExtraFieldIfSet("delimiter", delimiter.GetString());

        SetExtraFieldIf(maxResults != -1, "maxFileCount", maxResults);

        nfv = !more;
        if (!nfv) {
          SetExtraField("startFileName", startFileName.GetString());
        }

        break;
    }

    SendText(url.GetString(), 1, "");

    // Results are appended only when continuing the same listing; otherwise earlier entries are
    // dropped.
    nfv = base.AccumulatePages && lastListType == listType && more;
		if (!nfv) {
			files.Clear();
		}

		ParseFiles();

    switch (listType) {
      case 0:
        // When no next name is read, the cursor is emptied and the next call of this kind starts
        // from the top.
        nfv = TryGetValueAt("/json/nextFileName", true, startFileName);
        if (!nfv) {
          startFileName.Clear();
        }
        break;
      case 1:
        nfv = TryGetValueAt("/json/nextFileId", true, startFileName);
        if (!nfv) {
          startFileName.Clear();
        }
        break;
      case 2:
        // The version cursor holds the next file name and, when given, the next file id after a
        // separator. It is split again at the top of this method.
        nfv = !TryGetValueAt("/json/nextFileName", true, fileVersionCursor);
        if (!nfv) {
          // The id part is added only when nextFileId exists and is not null.
          nfv = !base.IsDefined("/json/nextFileId") || IsNullLiteral();

          if (!nfv) {
            fileVersionCursor.Append("<#[|]#>");
            fileVersionCursor.Append(base.GetText());
          }
        }
        else {
          fileVersionCursor.Clear();
        }

        break;
    }

    // Recorded last, so a call that throws earlier keeps the previous kind and cursor.
    lastListType = listType;
  }

  /// <summary>
  /// Pages through version listings with the file name as prefix and collects the ids of versions
  /// whose name matches exactly. Example: for a.txt, the prefix also returns a.txt.bak, which is
  /// skipped.
  /// </summary>
  private void CollectFileVersionIds(String bucketId, String prefix, StringList allFiles) {
    TextBuilder url = new TextBuilder();
    TextBuilder nextFileName = new TextBuilder();
    TextBuilder nextFileId = new TextBuilder();

    BuildApiUrl("b2_list_file_versions", url);

    int index, count;
    bool nfv;
    
    do {
      SetExtraField("bucketId", bucketId);
      // 10000 per page. The loop ends when the server returns no next name and no next id.
      SetExtraField("maxFileCount", 10000);
      SetExtraField("prefix", prefix);
      SetExtraFieldIfSet("startFileName", nextFileName.GetString()); // could be the empty string
      SetExtraFieldIfSet("startFileId", nextFileId.GetString()); // could be the empty string

      SendText(url.GetString(), 1, "");

      SetPath("/json/files");

      count = GetChildCount();

      for (index = 1; index <= count; index++) { // JSON arrays are 1-based
        WriteIndexedPath("/json/files", index, "/fileName");

        nfv = CompareStrings(prefix, base.GetText()) == 0;
        if (!nfv) {
          continue; // if file doesn't match the desired prefix, skip to the next file
        }

        WriteIndexedPath("/json/files", index, "/fileId");
        allFiles.Append(base.GetText());
      }

      nfv = TryGetValueAt("/json/nextFileName", true, nextFileName);
      if (!nfv) {
        nextFileName.Clear();
      }

      nfv = TryGetValueAt("/json/nextFileId", true, nextFileId);
      if (!nfv) {
        nextFileId.Clear();
      }
    } while (nextFileName.Length() > 0 || nextFileId.Length() > 0); // loop while there are more file names and/or files ids
  }

  /// <summary>
  /// Sends one b2_list_parts page starting at the part number held in startPartNumber. It adds the
  /// parsed parts to partsList and writes the next part number back into startPartNumber. Public
  /// ListParts passes parts and partCursor; FinishLargeFile passes a local list and ScratchBuffer.
  /// </summary>
  private void ListPartsPage(String multipartFileId, int maxPartCount, bool resultsToList, EntryList partsList, TextBuilder startPartNumber) {
    TextBuilder url = new TextBuilder();
    BuildApiUrl("b2_list_parts", url);
    
    SetExtraField("fileId", multipartFileId);

    // The cursor is text; ParseInt turns 1001 into 1001 for the request.
    SetExtraFieldIf(startPartNumber.Length() > 0, "startPartNumber", startPartNumber.ParseInt());

    SetExtraFieldIf(maxPartCount != -1, "maxPartCount", maxPartCount);
    
    SendText(url.GetString(), 1, "");

    // The caller's list is cleared unless this page continues a cursor. Public listing also needs
    // the base flag U to keep earlier pages.
    bool nfv = (!resultsToList || base.AccumulatePages) && startPartNumber.Length() != 0;
		if (!nfv) {
			partsList.Clear();
		}
		
		ParseParts(resultsToList, partsList);

    // An absent or null nextPartNumber empties the cursor. Callers looping on it then stop.
    nfv = TryGetValueAt("/json/nextPartNumber", true, startPartNumber);
    if (!nfv) {
      startPartNumber.Clear();
    }
  }
  
  /// <summary>
  /// Copies the sign-in response into apiUrl, downloadUrl, authToken and accountInfo. Nothing is
  /// cleared first, so missing fields, and restriction fields that are null, leave earlier values
  /// in place.
  /// </summary>
  private void ParseAuthorization() {
    bool nfv = TryGetValue("/json/apiUrl", apiUrl) && TryGetValue("/json/downloadUrl", downloadUrl);
    // apiUrl and downloadUrl are both required. If either is missing, the sign-in fails with code
    // 600 before the token and account details are read.
    if (!nfv) throw new ProviderException(600, "The server's response did not include the required information.");

    nfv = !base.IsDefined("/json/accountId");
    if (!nfv) {
      accountInfo.SetHeader(base.GetText());
    }

    nfv = !base.IsDefined("/json/allowed/bucketId") || IsNullLiteral();
    if (!nfv) {
      accountInfo.SetFooter(base.GetText());
    }

    nfv = !base.IsDefined("/json/allowed/bucketName") || IsNullLiteral();
    if (!nfv) {
      accountInfo.SetBody(base.GetText());
    }
    
    nfv = !base.IsDefined("/json/allowed/namePrefix") || IsNullLiteral();
    if (!nfv) {
      accountInfo.SetNotes(base.GetText());
    }

    nfv = !base.IsDefined("/json/authorizationToken");
    if (!nfv) {
      // The token is kept twice: in the record for callers and in authToken for requests.
      accountInfo.SetSummary(base.GetText());
      authToken.Assign(base.GetText());
    }

    nfv = !base.IsDefined("/json/allowed/capabilities");
    if (!nfv) {
      StringList capabilityList = new StringList();

      CopyItemsTo(capabilityList);
      // Example: capabilities listFiles and readFiles are stored as "listFiles,readFiles".
      JoinList(capabilityList, ",", ScratchBuffer);

      accountInfo.SetRemarks(ScratchBuffer.GetString());
    }

    nfv = !base.IsDefined("/json/absoluteMinimumPartSize");
    if (!nfv) {
      // The minimum and recommended part sizes are stored as longs; only the recommended size
      // feeds the upload settings.
      accountInfo.SetAnchor(GetLongValue());
    }

    nfv = !base.IsDefined("/json/recommendedPartSize");
    if (!nfv) {
      long partSize = GetLongValue();
      accountInfo.SetCursor(partSize);

      // Fragment size and simple-upload limit come from the server only on the first sign-in, or
      // after the key or key id changed. A value set by the caller otherwise survives
      // re-authorization.
      nfv = FragmentSize != -1 && !credentialsChanged;
      if (!nfv) {
        // Example: a recommended size of 100000000 gives FragmentSize 100000000 and
        // SimpleUploadLimit 200000000. Sizes above int.MaxValue are clamped for FragmentSize only.
        FragmentSize = partSize > int.MaxValue ? int.MaxValue : (int)partSize;
        simpleUploadLimit = 2 * partSize;
        credentialsChanged = false;
      }
    }
  }

  /// <summary>
  /// Adds one record per entry of /json/keys to appKeys and raises an app-key event for each.
  /// Fields missing from an entry are left unset.
  /// </summary>
  private void ParseAppKeys() {
    StringList jeo = new StringList();
    SetPath("/json/keys");
    TextBuilder itemPath = new TextBuilder();

    int itemCount = GetChildCount(), count = 1;
    while (count <= itemCount) {
      WriteIndexed("/json/keys", count);
      itemPath.Assign(GetPath());

      // Slots used: bucketId goes to Title, namePrefix to Author, capabilities to Category,
      // expirationTimestamp to Id, applicationKeyId to Tags and keyName to Description.
      RecordInfo appKey = new RecordInfo();

      bool nfv = !IsDefinedPair(itemPath.GetString(), "/bucketId");
      if (!nfv) {
        appKey.SetTitle(base.GetText());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/namePrefix");
      if (!nfv) {
        appKey.SetAuthor(base.GetText());
      }
      
      nfv = !IsDefinedPair(itemPath.GetString(), "/capabilities");
      if (!nfv) {
        CopyItemsTo(jeo);
        JoinList(jeo, ",", ScratchBuffer);
        appKey.SetCategory(ScratchBuffer.GetString());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/expirationTimestamp");
      if (!nfv) {
        appKey.SetId(GetLongValue());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/applicationKeyId");
      if (!nfv) {
        appKey.SetTags(base.GetText());
      }
      
      nfv = !IsDefinedPair(itemPath.GetString(), "/keyName");
      if (!nfv) {
        appKey.SetDescription(base.GetText());
      }

      appKeys.Add(appKey);

      FireAppKeyList(appKey.GetTags(), appKey.GetDescription(), appKey.GetCategory(), appKey.GetTitle(), appKey.GetAuthor(), appKey.GetId());

      count++;
    }
  }

  /// <summary>
  /// Adds one record per /json/buckets entry and raises a bucket event for each. Slots: bucketId to
  /// Caption, bucketType to Comment, bucketName to Code, revision to Index.
  /// </summary>
  private void ParseBuckets(bool listWithMetadata, bool getBucketInfo) {
    SetPath("/json/buckets");
    TextBuilder itemPath = new TextBuilder();

    int itemCount = GetChildCount(), count = 1;
    while (count <= itemCount) {
      WriteIndexed("/json/buckets", count);
      itemPath.Assign(GetPath());

      ItemInfo bucket = new ItemInfo();

      bool nfv = !IsDefinedPair(itemPath.GetString(), "/bucketId");
      if (!nfv) {
        bucket.SetCaption(base.GetText());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/bucketType");
      if (!nfv) {
        bucket.SetComment(base.GetText());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/bucketName");
      if (!nfv) {
        bucket.SetCode(base.GetText());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/revision");
      if (!nfv) {
        bucket.SetIndex(GetLongValue());
      }

      buckets.Add(bucket);

      FireBucketList(bucket.GetCaption(), bucket.GetCode(), bucket.GetComment(), bucket.GetIndex());

      // Bucket metadata is read only when asked for and non-empty. With getBucketInfo it is also
      // collected into fileMetadata, which ListBucketById clears beforehand.
      nfv = !(listWithMetadata && IsDefinedPair(itemPath.GetString(), "/bucketInfo")) || !(GetChildCount() > 0);
      if (!nfv) {
        itemPath.Assign(GetPath());
        ParseMetadata(itemPath.GetString(), bucket.GetCaption(), "", getBucketInfo ? fileMetadata : null);
      }

      count++;
    }
  }

  /// <summary>
  /// Adds a record per /json/files entry to files and raises a file event for each. When
  /// ListWithMetadata is on, the fileInfo pairs are raised as events but not collected.
  /// </summary>
  private void ParseFiles() {
    SetPath("/json/files");
    TextBuilder itemPath = new TextBuilder();

    int itemCount = GetChildCount(), count = 1;
    while (count <= itemCount) {
      WriteIndexed("/json/files", count);
      itemPath.Assign(GetPath());
      TableInfo fileInfo = new TableInfo();
      ParseFileInfo(itemPath.GetString(), fileInfo);
      files.Add(fileInfo);

      FireFileList(fileInfo.GetAuthor(), fileInfo.GetIsbn(), fileInfo.GetTitle(), fileInfo.GetWeight(), fileInfo.GetSubtitle(), fileInfo.GetYear(), fileInfo.GetPages(), fileInfo.GetPublisher(), fileInfo.GetGenre());

      bool nfv = !(listWithMetadata && IsDefinedPair(itemPath.GetString(), "/fileInfo")) || !(GetChildCount() > 0);
      if (!nfv) {
        itemPath.Assign(GetPath());

        ParseMetadata(itemPath.GetString(), fileInfo.GetTitle(), fileInfo.GetAuthor(), null);
      }
      
      count++;
    }
  }

  /// <summary>
  /// Fills a file record from the object at baseJsonPath, skipping missing fields and nullable
  /// fields that are null. Slots: bucketId to Title, contentType to Subtitle, uploadTimestamp to
  /// Year, fileId to Author, action to Publisher, contentMd5 to Edition, src_last_modified_millis
  /// to Pages, fileName to Isbn, contentSha1 to Genre, contentLength to Weight.
  /// </summary>
  private void ParseFileInfo(String baseJsonPath, TableInfo fdc) {
    bool nfv = !IsDefinedPair(baseJsonPath, "/bucketId");
    if (!nfv) {
      fdc.SetTitle(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/contentType") || IsNullLiteral();
    if (!nfv) {
      fdc.SetSubtitle(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/uploadTimestamp");
    if (!nfv) {
      fdc.SetYear(GetLongValue());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/fileId") || IsNullLiteral();
    if (!nfv) {
      fdc.SetAuthor(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/action");
    if (!nfv) {
      fdc.SetPublisher(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/contentMd5") || IsNullLiteral();
    if (!nfv) {
      fdc.SetEdition(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/fileInfo/src_last_modified_millis") || IsNullLiteral();
    if (!nfv) {
      fdc.SetPages(GetLongValue());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/fileName");
    if (!nfv) {
      fdc.SetIsbn(base.GetText());
    }
    
    // A SHA-1 of "none" or null is not stored.
    nfv = !(IsDefinedPair(baseJsonPath, "/contentSha1") && !IsNullLiteral()) || CompareIgnoreCase("none", base.GetText()) == 0;
    if (!nfv) {
      fdc.SetGenre(base.GetText());
    }

    nfv = !IsDefinedPair(baseJsonPath, "/contentLength");
    if (!nfv) {
      fdc.SetWeight(GetLongValue());
    }
  }

  /// <summary>
  /// Walks the members of the object at path. Each member's name and text go into bucketInfo when a
  /// list is given, and a metadata event is raised for each member when fileId is non-empty.
  /// </summary>
  private void ParseMetadata(String path, String fileId, String fileName, EntryList bucketInfo) {
    // Events are raised only when an id is given. The bucket path passes an empty file name.
    bool fireEvents = TextLength(fileId) > 0;

    SetPath(path);

    int itemCount = GetChildCount();

    for (int i = 1 ; i <= itemCount; i++) { // JSON arrays are 1-based
      WriteIndexed(path, i);

      bool nfv = bucketInfo == null;
      if (!nfv) {
        ValuePair entry = new ValuePair();
        entry.SetLabel(base.GetName());
        entry.SetText(base.GetText());
        bucketInfo.Add(entry);
      }

      nfv = !fireEvents;
      if (!nfv) {
        FireMetadataList(fileId, fileName, base.GetName(), base.GetText());
      }
    }
  }
  
  /// <summary>
  /// Adds one record per /json/parts entry to uploadedParts, raising part events only for public
  /// listing. Slots: uploadTimestamp to Length, contentMd5 to Name, partNumber to Level,
  /// contentSha1 to Description, contentLength to Offset.
  /// </summary>
  private void ParseParts(bool resultsToList, EntryList uploadedParts) {
    SetPath("/json/parts");
    TextBuilder itemPath = new TextBuilder();
    
    int itemCount = GetChildCount(), count = 1;
    while (count <= itemCount) {
      WriteIndexed("/json/parts", count);
      itemPath.Assign(GetPath());

      ElementState part = new ElementState();

      bool nfv = !IsDefinedPair(itemPath.GetString(), "/uploadTimestamp");
      if (!nfv) {
        part.SetLength(GetLongValue());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/contentMd5") || IsNullLiteral();
      if (!nfv) {
        part.SetName(base.GetText());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/partNumber");
      if (!nfv) {
        part.SetLevel(GetIntValue());
      }

      nfv = !IsDefinedPair(itemPath.GetString(), "/contentSha1");
      if (!nfv) {
        part.SetDescription(base.GetText());
      }
      
      nfv = !IsDefinedPair(itemPath.GetString(), "/contentLength");
      if (!nfv) {
        part.SetOffset(GetLongValue());
      }
      
      uploadedParts.Add(part);

      nfv = !resultsToList;
      if (!nfv) {
        FirePartList(part.GetLevel(), part.GetDescription(), part.GetLength(), part.GetOffset(), part.GetName());
      }

      count++;
    }
  }
  
  /// <summary>
  /// With url true, asks for a part upload URL for the large file whose id is key; otherwise asks
  /// for a single-upload URL for the bucket whose id is key. uploadUrl first holds the request URL
  /// and then receives the returned upload URL. authToken is the parameter, not the field, and
  /// receives the upload token.
  /// </summary>
  private void GetUploadUrl(String key, bool url, TextBuilder uploadUrl, TextBuilder authToken) {
    BuildApiUrl(url ? "b2_get_upload_part_url" : "b2_get_upload_url", uploadUrl);

    SetExtraField(url ? "fileId" : "bucketId", key);

    SendText(uploadUrl.GetString(), 1, "");

    SetPath("/json/uploadUrl");

    uploadUrl.Assign(base.GetText());

    SetPath("/json/authorizationToken");

    authToken.Assign(base.GetText());
  }
  
  /// <summary>
  /// Sends the data as a large file: it starts a new file or resumes the stored one, uploads the
  /// remaining bytes in parts, then finishes the file and returns its id.
  /// </summary>
  private String UploadLargeFile(String bucketId, String fileName, long fileSize) {
    TextBuilder tempFile = new TextBuilder();
    
    bool localCache = false;
    try {
      keepRequestState = true;
      
      ResetForNewTransfer();
      
      // An id already present, set by ApplyResumableUploadState or left by a failed upload,
      // resumes that file instead of starting a new one.
      bool saib = largeFileId.Length() > 0;
      if (!saib) {
        largeFileId.Assign(StartLargeFile(bucketId, fileName));
        nextPartNumber = 1;
      }
      
      // bej holds bytes already sent. When it reaches fileSize no parts are sent, and only the
      // finish call runs.
      saib = StartByte < fileSize;
      if (saib) {
        // When HasEncryptionInput is true and there is data, ProcessEncryption writes it into a
        // temp file whose size replaces fileSize. localCache makes the finally block delete that
        // file.
        bool nfv = fileSize > 0 || UploadStream != null;
        nfv = nfv && HasEncryptionInput();
        if (nfv) {
          LoadTempFileText(tempFile);
          ProcessEncryption(tempFile.GetString(), true, fileData, UploadStream);
          localCache = true;
          fileSize = GetRemoteFileSize(tempFile.GetString());
        }

        // Part URL and token restored from resumable state are reused; otherwise they are
        // requested.
        nfv = uploadPartUrl.Length() != 0 && uploadPartAuthToken.Length() != 0;
        if (!nfv) {
          GetUploadUrl(largeFileId.GetString(), true, uploadPartUrl, uploadPartAuthToken);
        }
        
        // Parts arrive in OnFragmentWritten, and SendPart advances nextPartNumber and StartByte
        // after each part it sends.
        UploadFragments(fileSize, fileData, tempFile.GetString());
      }
      
      FinishLargeFile(largeFileId.GetString());

      // The id is copied out before largeFileId is cleared below.
      ScratchBuffer.Assign(largeFileId.GetString());

      // Resets only after FinishLargeFile succeeds. On failure the state stays, so a later call
      // can resume.
      StartByte = 0;
      nextPartNumber = 0;
      uploadPartUrl.Clear();
      uploadPartAuthToken.Clear();
      largeFileId.Clear();

      return ScratchBuffer.GetString();
    }
    finally {
      keepRequestState = false;

      // The temp copy is removed whether the upload finished or failed.
      if (localCache) DeleteLocalFile(tempFile.GetString());

      ClearRequestState();
    }
  }

  /// <summary>
  /// Sends one request body, for a single upload or the public UploadPart. It adds the body's SHA-1
  /// header and the given upload token, tracks progress over fileSize, and deletes any temp copy
  /// afterwards.
  /// </summary>
  private void UploadData(String url, String withAuthToken, bool isSimpleUpload) {
    
    CheckLocalFileReadable();

    TextBuilder tempFile = new TextBuilder();
    
    bool localCache = false;
    long fileSize = GetRemainingUploadLength(fileData);

    // Only single-request uploads go through the local copy. Parts come with their own buffer.
    if (isSimpleUpload && (fileSize > 0 || UploadStream != null) && HasEncryptionInput()) {
      LoadTempFileText(tempFile);
      ProcessEncryption(tempFile.GetString(), true, fileData, UploadStream);
      localCache = true;
      fileSize = GetRemoteFileSize(tempFile.GetString());
    }

    try {
      BeginProgress(fileSize);

      // With no temp file the path is empty, so ComputeSha1 falls back to its other sources.
      ComputeSha1(tempFile.GetString(), null, ScratchBuffer);
      AddFormField("X-Bz-Content-Sha1", ScratchBuffer.GetString());

      SetAuthorization(withAuthToken);

      // Sends from memory when there is no local file to stream from.
      bool nfjr = TryReadLocalFile(tempFile.GetString());
      if (nfjr) {
        SendUploadPart(url, 2, fileData.ToArray(), fileData.GetLength(), true);
      }
      else {
        SendText(url, 2, "");
      }
    }
    finally {
      EndProgressScope();

      if (localCache) DeleteLocalFile(tempFile.GetString());
    }
  }

  /// <summary>
  /// Override that receives a fragment's bytes in sourceStream; it hashes them and sends them as
  /// the next part.
  /// </summary>
  protected internal override void OnFragmentWritten(ByteBuffer sourceStream, long sourceStreamLength) {
    TextBuilder sha1 = new TextBuilder();

    try {
      ComputeSha1("", sourceStream, sha1);
      SendPart(sourceStream, sha1.GetString());
    }
    catch (ProviderException e) {
        // Only 702 gets a retry, and only once. The part URL and token are fetched again and the
        // same SHA-1 in sha1 is reused, so the data is not hashed twice. nextPartNumber rises only
        // after a send returns, so the retry sends the same part number.
        if (e.GetCode() == 702) {
          retryingPart = true;

          // Clears per-request state before the extra upload-URL call. retryingPart makes
          // ClearRequestState clear only the header lists.
          ClearRequestState();

          GetUploadUrl(largeFileId.GetString(), true, uploadPartUrl, uploadPartAuthToken);

          SendPart(sourceStream, sha1.GetString());
        }
        else throw;
    }
    finally {
      retryingPart = false;
      // Runs on success and on failure, so retryingPart never carries into a later request.
      ClearRequestState();
    }
  }

  /// <summary>
  /// Example: with 5242880-byte parts, once parts 1 and 2 succeed StartByte is 10485760 and
  /// nextPartNumber is 3, which is what GetResumableUploadState then reports.
  /// </summary>
  private void SendPart(ByteBuffer sourceStream, String sha) {
    // Kind 3 makes a token error clear the stored part URL and token.
    requestKind = 3;
    SetAuthorization(uploadPartAuthToken.GetString());

    // Part numbers start at 1, set when the large file starts, and go up by one per part sent.
    AddFormField("X-Bz-Part-Number", nextPartNumber);
    AddFormField("X-Bz-Content-Sha1", sha);
    SendUploadPart(uploadPartUrl.GetString(), 2, sourceStream.ToArray(), sourceStream.GetLength(), true);

    // Byte count and part number advance only after SendUploadPart returns. A part that throws is
    // neither counted nor skipped.
    StartByte += sourceStream.GetLength();

    nextPartNumber++;
  }

  /// <summary>
  /// Builds the final URL in cvar. It trims the given url, adds custom headers as extra fields,
  /// moves any query string in the url into the extra fields, then appends every extra field with
  /// name and value encoded. Example: "x?a=1" with no other fields comes out as x?a=1.
  /// </summary>
  private void BuildRequestUrl(String result, TextBuilder cvar) {
    cvar.Assign(result);
    cvar.Trim();

    int index;
    HeaderEntry header;
    for (index = 0; index < customHeaders.Size(); index++) {
      header = (HeaderEntry) customHeaders.ItemAt(index);
      SetExtraField(header.GetName(), header.GetValue());
    }

    int position = cvar.IndexOf('?');
    if (position > -1) {
      StringList queryParts = new StringList();
      SplitList(cvar.SubstringFrom(position + 1), "&", queryParts);
      // The query is cut from the base URL here and rebuilt from the field list below.
      cvar.KeepRange(0, position);
      TextBuilder param = new TextBuilder();
      TextBuilder value = new TextBuilder();

      for (index = 0; index < queryParts.Size(); index++) {  
        param.Assign(queryParts.ItemAt(index));

        position = param.IndexOf('=');

        // A pair with no '=' or a trailing '=' gets an empty value, and a pair starting with '='
        // is dropped. Example: "a=1&b&=x" gives a=1 and b="".
        if (!(position >= 0 && position < param.Length() - 1)) {
          value.Clear();
        }
        else {
          if (position > 0) {
            value.Assign(param.SubstringFrom(position + 1));
            param.KeepRange(0, position);
          }
          else continue;
        }
        SetExtraField(param.GetString(), value.GetString());
      }
    }

    for (index = 0; index < ExtraFields.Size(); index++) {
      header = (HeaderEntry) ExtraFields.ItemAt(index);

      // The first parameter starts with '?', the rest with '&'.
      cvar.AppendChar(index > 0 ? '&' : '?');
      cvar.AppendEncoded(header.GetName());
      cvar.AppendChar('=');
      cvar.AppendEncoded(header.GetValue());
    }
  }

  /// <summary>
  /// Example: "A: 1\r\n  more\r\nB: 2" gives A = "1 more" and B = "2"; empty lines are skipped.
  /// Entries are added to FormFields, which WriteHeaders then sends as request headers.
  /// </summary>
  protected internal void ParseResponseHeaders() {
    TextBuilder line = new TextBuilder();
    LineReader lines = new LineReader();
    HeaderEntry header = null;

    lines.Load(rawResponseHeaders.GetString(), "\r\n");
    lines.SetSkipEmpty(true);

    while (lines.MoveNext()) {
      line.Assign(lines.Current());

      // A line without a colon continues the previous header and is joined with a space. Such a
      // line before any header is ignored.
      int colon = line.IndexOf(':');
      if (colon >= 0) {
        header = new HeaderEntry();
        header.SetNameFromPrefix(line.GetString(), colon);
        line.RemoveStart(colon + 1);
        line.Trim();
        header.SetValue(line.GetString());
        FormFields.Add(header);
      }
      else {
        if (header != null) {
          line.Trim();
          header.AppendValue(" ");
          header.AppendValue(line.GetString());
        }
      }
    }
  }

  /// <summary>
  /// Turns every FormFields entry into a "Name: value" line ending in CRLF and passes the block to
  /// SetOtherHeaders. Fields added by the operations, such as X-Bz-File-Name, travel as HTTP
  /// headers this way.
  /// </summary>
  private void WriteHeaders() {
    TextBuilder line = new TextBuilder();

    HeaderEntry header = null;

    for (int i = 0; i < FormFields.Size(); i++) {
      header = (HeaderEntry) FormFields.ItemAt(i);
      line.Append(header.GetName());
      line.Append(": ");
      line.Append(header.GetValue());
      line.Append("\r\n");
    }

    SetOtherHeaders(line.GetString());
  }

  /// <summary>
  /// Final step for every request. It sets the account token for kind 0, builds the URL with its
  /// query fields, merges raw and added headers, then sends postData up to count bytes. The finally
  /// block logs the exchange and clears per-request state even when the send throws.
  /// </summary>
  protected internal override void SendData(string url, int method, byte[] postData, int count, bool closeAfter) {
    // A negative count sends the whole array.
    bool nfv = count >= 0;
    if (!nfv) count = postData.Length;

    TextBuilder requestUrl = new TextBuilder();
    
    try {
      // Kind 0 means an API call with the account token. Upload and download kinds set their own
      // token earlier.
      nfv = !(requestKind == 0);
      if (!nfv) {
        SetAuthorization(authToken.GetString());
      }

      BuildRequestUrl(url, requestUrl);
      // The raw header text must be parsed into FormFields before WriteHeaders serializes them, so
      // that both reach this request.
      ParseResponseHeaders();
      WriteHeaders();
      SetUrl(requestUrl.GetString());
      SetRequestBody(postData, 0, count);
      SendRequest(method, closeAfter);
    }
    finally {
      nfv = keepRequestState;
      if (!nfv) ResetForNewTransfer();

      LogExchange();
      ClearRequestState();
    }
  }

  /// <summary>
  /// Runs after a request to drop per-request credentials and headers and to set requestKind back
  /// to 0, so a kind set for one request does not carry into the next.
  /// </summary>
  protected internal override void FinishTransfer() {
    requestKind = 0;

    // During a part retry only header lists are cleared, not the base state the retry still needs.
    if (retryingPart) {
      FormFields.Clear();
      customHeaders.Clear();
    }
    else base.FinishTransfer();

    SetUser("");
    SetPassword("");
    SetAuthorization("");
    base.SetContentType("");
    SetOtherHeaders("");
    this.SetCustomVerb("");
  }

  /// <summary>
  /// Turns a failed response body into a ProviderException; every path throws. The message is built
  /// from the JSON code and message fields, or from the raw body when it does not parse. Example:
  /// code bad_auth_token under kind 3 clears the part URL and token and throws 702.
  /// </summary>
  protected internal override void WriteRequestLog(TextBuilder result) {
    TextBuilder message = new TextBuilder();
    SetupJsonWriter();

    try {
      jsonWriter.SetInput(result.GetString());
      jsonWriter.Parse();
      jsonWriter.SelectPath("/json/code");
      // Example: code busy with no message gives "Server Error [busy]".
      message.SetFormat("Server Error [%s]", new object[] { base.GetText() });

      bool nfv = !base.IsDefined("/json/message") || IsNullLiteral();
      if (!nfv) {
        message.AppendFormat(": %s", new object[] { base.GetText() });
      }
    }
    catch (System.Exception) {
      message.SetBytes(result.ToBytes());
    }

    // The flag is true when neither token error text appears, so this branch handles expired or
    // bad tokens. The error code depends on requestKind. For kind 0 the account token is cleared,
    // so the next EnsureAuthorized signs in again. For kind 3 the part URL and token are cleared
    // so they are fetched afresh. Code 702 is the one UploadStream catches to retry a part.
    bool isAuthError = !message.Contains("bad_auth_token") && !message.Contains("expired_auth_token");
    if (!isAuthError) {
      int code = 700;
      // Kind -1 (set during Authorize2) matches no case here. A token error while signing in
      // therefore keeps code 700 and clears nothing.
      switch (requestKind) {
        case 0:
          authToken.Clear();
          break;
        case 1:
          code = 701;
          break;
        case 2:
          code = 702;
          break;
        case 3:
          uploadPartAuthToken.Clear();
          uploadPartUrl.Clear();

          code = 702;
          break;
      }

      throw new ProviderException(code, message.GetString());
    }

    // Checked only after the token cases, whatever the kind. Example: "Server Error
    // [service_unavailable]" throws 702, which lets OnFragmentWritten retry a part once.
    isAuthError = !message.Contains("service_unavailable") && !message.Contains("busy");
    if (!isAuthError) {
      throw new ProviderException(702, message.GetString());
    }

    // Substring matches: any message containing unauthorized or unsupported maps to 603, and every
    // other message to 600.
    isAuthError = !message.Contains("unauthorized") && !message.Contains("unsupported");
    if (!isAuthError) {
      throw new ProviderException(603, message.GetString());
    }

    throw new ProviderException(600, message.GetString());
  }


  /// <summary>
  /// Forwards to the host only when it takes events; otherwise nothing happens.
  /// </summary>
  public void FireAppKeyList(String applicationKeyId, String accountId, String capabilities, String action, String applicationKey, long expirationTime) {
    if (eventSink != null) {
      eventSink.FireAppKeyList(applicationKeyId, accountId, capabilities, action, applicationKey, expirationTime);
    }
  }

  public void FireBucketList(String bucketId, String bucketName, String bucketType, long revision) {
    if (eventSink != null) {
      eventSink.FireBucketList(bucketId, bucketName, bucketType, revision);
    }
  }

  public void FireFileList(String bucketId, String fileName, String contentType, long uploadTimestamp, String fileId, long contentLength, long timeCreated, String md5, String sha1) {
    if (eventSink != null) {
      eventSink.FireFileList(bucketId, fileName, contentType, uploadTimestamp, fileId, contentLength, timeCreated, md5, sha1);
    }
  }
  
  /// <summary>
  /// Forwards fragment progress, including the restart array, to the host when it takes events.
  /// </summary>
  public override void FireFragmentComplete(int index, int count, bool[] restart) {
    if (eventSink != null) {
      eventSink.FireFragmentComplete(index, count, restart);
    }
  }

  /// <summary>
  /// Raised by ParseMetadata only when it is given a non-empty id.
  /// </summary>
  public void FireMetadataList(String fileId, String fileName, String key, String value) {
    if (eventSink != null) {
      eventSink.FireMetadataList(fileId, fileName, key, value);
    }
  }

  /// <summary>
  /// Raised for public ListParts only; FinishLargeFile lists parts without these events.
  /// </summary>
  public void FirePartList(int partNumber, String sha1, long uploadTimestamp, long size, String md5) {
    if (eventSink != null) {
      eventSink.FirePartList(partNumber, sha1, uploadTimestamp, size, md5);
    }
  }
}
}
