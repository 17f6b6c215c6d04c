/*
 * Implements an S3-compatible storage client for a set of provider codes, named by
 * GetProviderName, through one shared request pipeline. Public operations check the bucket, build
 * an endpoint with BuildUrl from the service URL that UpdateServiceUrl derives from provider,
 * region, namespace and HTTPS settings, then queue query fields and headers before sending.
 * Requests with a body go through SendPayload or SendData, and SendData runs the fixed chain
 * AddQueryParams, BuildRequestUrl, AddContentHashHeaders, AddRequestHeaders, SignRequest and
 * ApplyHeaders. FinishTransfer then clears the per-request hash, headers and authorization.
 * Listings page with markers kept on the instance and fill lists owned by the subclass, while
 * multipart uploads keep an upload id and part number so an interrupted upload can be resumed.
 */
using System;
namespace App.Uploads {
 /// <summary>
 /// Generic over the bucket, list-entry and part types, which subclasses create through the
 /// abstract factories; parsed results go into the three EntryList objects the subclass returns
 /// from the abstract list accessors.
 /// </summary>
 internal abstract class StorageClientBase<TBucket, TEntry, TPart> : ClientBase where TBucket : RequestOptions where TEntry : ListEntry where TPart : ResponseContext {
   /// <summary>
   /// metadataItems holds user metadata from AddMetadata, sent as x-amz-meta- headers and refilled
   /// by GetObjectMetadata; queryParams holds pairs queued by SendRequest, which AddQueryParams
   /// copies into every request's query string.
   /// </summary>
   private EntryList metadataItems, queryParams;
   private TextBuilder accessKeyBuffer, profileBuffer, profileDirBuffer;
   protected internal TextBuilder bucketBuffer;
   private TextBuilder contentDispositionBuffer, contentRangeBuffer, contentTypeBuffer, copyPartRangeBuffer;
   protected internal TextBuilder customHttpMethodBuffer, serviceUrlBuffer;
   private bool enforceBucketNameRestrictions;
   private TextBuilder etagBuffer;
   protected internal bool forceDeleteNonEmptyBuckets;
   private TextBuilder secretKeyBuffer, ifMatchBuffer;
   private bool includeContentMd5;
   protected internal bool includeObjectMd5;
   private bool includePartMd5;
   /// <summary>
   /// aclLevel picks the x-amz-acl value in AddAclHeader; maxObjects and maxParts are page limits
   /// that are sent only when above zero, and -1 is their reset value.
   /// </summary>
   private int aclLevel, maxObjects, maxParts;
   protected internal ByteBuffer contentBuffer;
   private TextBuilder prefixBuffer, markerBuffer, listPrefixBuffer, oracleNamespaceBuffer, partNumberMarkerBuffer;
   private StringList prefixList;
   private TextBuilder productTokenBuffer, projectIdBuffer;
   protected internal TextBuilder regionBuffer;
   private TextBuilder responseCacheControlBuffer, responseContentDispositionBuffer, responseContentEncodingBuffer, responseContentLanguageBuffer, responseContentTypeBuffer, responseExpiresBuffer, signingKeyBuffer;
   private bool sendObjectAcls;
   private TextBuilder sessionTokenBuffer;
   protected internal bool signCustomRequest;
   /// <summary>
   /// Given to the signer as its fixed signing time by ConfigureSigner; ResetFields sets it to 0.
   /// </summary>
   private long signingTime;
   /// <summary>
   /// PutObject sends bodies longer than this through UploadMultipart; -1 turns the switch off.
   /// </summary>
   protected internal long simpleUploadLimit;
   protected internal TextBuilder storageClassBuffer;
   private bool autoDetectSigningRegion, storePrefixList;
   private TextBuilder uploadIdBuffer;
   private bool useEc2RoleCredentials, useFirewallForEc2Credentials;
   private TextBuilder extraHeadersBuffer, userTokenBuffer;
   protected internal bool useLegacyListObjectsApi;
   private bool useServerSideEncryption;
   protected internal bool useHttps;
   private bool useTransferAcceleration;
   protected internal bool useVirtualHosting;
   private bool encodeSlashInObjectName;
   /// <summary>
   /// resumeUploadIdBuffer and resumePartNumber hold the multipart upload in progress:
   /// OnFragmentWritten sends each part with them, and GetResumableUploadState exports them as one
   /// string.
   /// </summary>
   private TextBuilder versionIdBuffer, versionMarkerBuffer, resumeUploadIdBuffer;
   private bool skipSigning;
   private int resumePartNumber;
   private BucketListener listener;
   /// <summary>
   /// Hash object kept by ComputeLocalDigest and reused while hashAlgorithmId matches the requested
   /// algorithm id; -1 there means nothing is cached yet.
   /// </summary>
   private System.Security.Cryptography.HashAlgorithm hashAlgorithm;
   private int hashAlgorithmId;
   /// <summary>
   /// signer builds request signatures and presigned query strings and loads profile values;
   /// digestContext computes hashes when the base UsePlatformHash option is on.
   /// </summary>
   private SignatureBuilder signer;
   private RequestContext2 digestContext;
   /// <summary>
   /// Hex SHA-256 of the current request body, used for x-amz-content-sha256 and for signing; while
   /// empty, AddContentHashHeaders hashes the body itself.
   /// </summary>
   protected internal TextBuilder payloadHashBuffer;
   private bool includePayloadMd5;
   protected internal bool useCustomUrlTemplate;
   /// <summary>
   /// List type of the previous ListItems call (0 objects, 1 multipart uploads, 2 versions); -1
   /// means none, so the next listing starts from its first page.
   /// </summary>
   private int lastListType;
   /// <summary>
   /// Query names that BuildRequestUrl writes as bare keys with no "=value"; InitSubresources
   /// rebuilds them for the provider.
   /// </summary>
   protected internal StringList subresourceNames;
   private TextBuilder partObjectNameBuffer;
   /// <summary>
   /// Set by LoadProfile when the profile supplied an access key; while it is true,
   /// AddRequestHeaders does not fetch EC2 instance credentials.
   /// </summary>
   private bool profileCredentialsLoaded;
   /// <summary>
   /// Provider code given to the constructor; it selects hosts, the default region, the listing
   /// style and which operations throw through CheckProviderSupported.
   /// </summary>
   private int provider;
   /// <summary>
   /// Holds the resolved service endpoint that GetServiceUrl returns; UpdateServiceUrl writes it
   /// through SetServiceUrl.
   /// </summary>
   protected internal TextBuilder resumableUrlBuffer;
    /// <summary>
    /// Factories for the subclass's bucket, list-entry and part objects; ParseBucketList,
    /// ParseListResult, GetObjectMetadata and ParseParts each create one per parsed item.
    /// </summary>
    protected internal abstract TBucket CreateObjectInfo();
    protected internal abstract TEntry CreateObjectInfoFromListing();
    protected internal abstract TPart CreatePartInfo();
    /// <summary>
    /// Subclass-owned lists: ObjectListing receives buckets, ComposeObjects receives listed or
    /// fetched object entries and is also the input of ComposeObject, and DefaultObjectList
    /// receives parts from ListParts.
    /// </summary>
    protected internal abstract EntryList ObjectListing();
    protected internal abstract EntryList ComposeObjects();
    protected internal abstract EntryList DefaultObjectList();
    /// <summary>
    /// Raised by ParseParts for each part when events are requested; ParseParts passes part number,
    /// key, last-modified, size, the ETag in both of the next two slots, and owner name.
    /// </summary>
    public abstract void FirePartList(int p, string a, string b, long c,
     string d, string e, string f);
   /// <summary>
   /// a and b go to the base class; when a is a BucketListener it also receives the bucket, object,
   /// metadata and prefix events. c is the provider code, kept for the life of the instance.
   /// </summary>
   public StorageClientBase(object a, object b, int c) : base(a, b) {
    metadataItems = new EntryList(); 
    queryParams = new EntryList();
    accessKeyBuffer = new TextBuilder();
    profileBuffer = new TextBuilder(); 
    profileDirBuffer = new TextBuilder();
    bucketBuffer = new TextBuilder();
    contentDispositionBuffer = new TextBuilder(); 
    contentRangeBuffer = new TextBuilder();
    contentTypeBuffer = new TextBuilder();
    copyPartRangeBuffer = new TextBuilder();
    customHttpMethodBuffer = new TextBuilder();
    serviceUrlBuffer = new TextBuilder();
    etagBuffer = new TextBuilder();
    secretKeyBuffer = new TextBuilder();
    ifMatchBuffer = new TextBuilder();
    contentBuffer = new ByteBuffer();
    prefixBuffer = new TextBuilder();
    markerBuffer = new TextBuilder();
    listPrefixBuffer = new TextBuilder();
    oracleNamespaceBuffer = new TextBuilder();
    partNumberMarkerBuffer = new TextBuilder();
    prefixList = new StringList();
    productTokenBuffer = new TextBuilder();
    projectIdBuffer = new TextBuilder();
    regionBuffer = new TextBuilder();
    responseCacheControlBuffer = new TextBuilder();
    responseContentDispositionBuffer = new TextBuilder();
    responseContentEncodingBuffer = new TextBuilder();
    responseContentLanguageBuffer = new TextBuilder();
    responseContentTypeBuffer = new TextBuilder();
    responseExpiresBuffer = new TextBuilder();
    signingKeyBuffer = new TextBuilder();
    sessionTokenBuffer = new TextBuilder();
    storageClassBuffer = new TextBuilder();
    uploadIdBuffer = new TextBuilder();
    extraHeadersBuffer = new TextBuilder();
    userTokenBuffer = new TextBuilder();
    versionIdBuffer = new TextBuilder();
    versionMarkerBuffer = new TextBuilder();
    resumeUploadIdBuffer = new TextBuilder();
    listener = null; 
    hashAlgorithm = null; 
    payloadHashBuffer = new TextBuilder(); 
    resumableUrlBuffer = new TextBuilder();
    if (a is BucketListener) listener = (BucketListener) a; 
    signer = new SignatureBuilder(b);
    digestContext = new RequestContext2(a, b);
    subresourceNames = new StringList(); 
    partObjectNameBuffer = new TextBuilder();
    provider = c;
    useCustomUrlTemplate = false;
    // ResetFields reads provider, signer and the buffers, so it has to run after they are all
    // assigned.
    this.ResetFields();
   }
   /// <summary>
   /// Restores defaults for the current provider: fragments of 26214400 bytes (25 MiB), multipart
   /// above 104857600 bytes (100 MiB), HTTPS on, bucket-name checks off, ACL level 0, and legacy
   /// listing and virtual hosting as the provider helpers decide.
   /// </summary>
   private void ResetFields() {
    aclLevel = 0; 
    autoDetectSigningRegion = true; 
    includePayloadMd5 = false; 
    this.enforceBucketNameRestrictions = false;
    forceDeleteNonEmptyBuckets = true; 
    fragmentSize = 26214400;
    includeContentMd5 = false; 
    includeObjectMd5 = false; 
    includePartMd5 = false;
    lastListType = -1; 
    maxObjects = -1; 
    maxParts = -1;
    resumePartNumber = 0; 
    prefixList.RemoveAll();
    profileCredentialsLoaded = false; 
    ProgressAbsolute = true;
    sendObjectAcls = true; 
    signCustomRequest = true; 
    signingTime = 0;
    simpleUploadLimit = 104857600; 
    skipSigning = false;
    storePrefixList = false; 
    useEc2RoleCredentials = false; 
    useFirewallForEc2Credentials = false;
    // Both of these come from provider, so each reset brings back the provider's default even
    // after a user change.
    useLegacyListObjectsApi = UsesLegacyListing(); 
    useServerSideEncryption = false; 
    useHttps = true;
    useTransferAcceleration = false; 
    useVirtualHosting = DefaultVirtualHosting(); 
    encodeSlashInObjectName = true;
    hashAlgorithmId = -1; 
    // ClearState empties the local file, metadata, queued query parameters and extra header lines
    // before the subclass lists are cleared.
    ClearState();
    ObjectListing().Clear(); 
    ComposeObjects().Clear(); 
    DefaultObjectList().Clear();
    // The region is set before the signer is configured so that the endpoint and signing both use
    // the provider default.
    SetRegion(GetDefaultRegion()); 
    accessKeyBuffer.Clear(); 
    resumeUploadIdBuffer.Clear(); 
    profileBuffer.Clear(); 
    profileDirBuffer.Clear();
    signer.ClearProfileValues(); 
    payloadHashBuffer.Clear(); 
    bucketBuffer.Clear(); 
    contentDispositionBuffer.Clear(); 
    contentRangeBuffer.Clear(); 
    contentTypeBuffer.Clear();
    copyPartRangeBuffer.Clear(); 
    customHttpMethodBuffer.Clear(); 
    etagBuffer.Clear(); 
    secretKeyBuffer.Clear(); 
    digestContext.Reset();
    ifMatchBuffer.Clear(); 
    contentBuffer.Clear(); 
    prefixBuffer.Clear(); 
    markerBuffer.Clear(); 
    listPrefixBuffer.Clear(); 
    oracleNamespaceBuffer.Clear(); 
    partNumberMarkerBuffer.Clear();
    partObjectNameBuffer.Clear(); 
    productTokenBuffer.Clear(); 
    projectIdBuffer.Clear(); 
    // Range is the same base buffer that GetSessionName and SetSessionName read and write.
    Range.Clear(); 
    responseCacheControlBuffer.Clear(); 
    responseContentDispositionBuffer.Clear(); 
    responseContentEncodingBuffer.Clear();
    responseContentLanguageBuffer.Clear(); 
    responseContentTypeBuffer.Clear(); 
    responseExpiresBuffer.Clear(); 
    signingKeyBuffer.Clear(); 
    sessionTokenBuffer.Clear(); 
    storageClassBuffer.Clear(); 
    uploadIdBuffer.Clear();
    userTokenBuffer.Clear(); 
    versionIdBuffer.Clear(); 
    versionMarkerBuffer.Clear(); 
    // Subresource names and signer settings come last because both read values cleared above:
    // InitSubresources reads provider, and ConfigureSigner passes the cleared keys and the zero
    // signing time.
    this.InitSubresources(); 
    ConfigureSigner();
   }
    public string GetAccessKey() {
    return accessKeyBuffer.GetString();
   }
    /// <summary>
    /// Leading and trailing white space is trimmed; MaskAccessKey later hides this exact string in
    /// logged text.
    /// </summary>
    public void SetAccessKey (string a) {
     accessKeyBuffer.Assign(a);
     accessKeyBuffer.Trim();
   }
    public int GetAclLevel() {
    return aclLevel;
   }
    public void SetAclLevel (int a) {
     aclLevel = a;
   }
    /// <summary>
    /// Reads secretKeyBuffer, which together with a project id makes SignRequest and
    /// AddRequestHeaders use the provider 2 project-credential path instead of SigV4.
    /// </summary>
    public string GetSecretKeyBuffer() {
    return secretKeyBuffer.GetString();
   }
    public void SetSecretKeyBuffer (string a) {
    secretKeyBuffer.Assign(a);
   }
    /// <summary>
    /// Returns profileBuffer, the profile name that SetProfile stored; AddRequestHeaders loads that
    /// profile again before each request.
    /// </summary>
    public string GetUploadIdBuffer() {
    return profileBuffer.GetString();
   }
    /// <summary>
    /// The profile is loaded before its name is stored, so if LoadProfile throws the previous name
    /// stays in profileBuffer.
    /// </summary>
    public void SetProfile (string a) {
     LoadProfile(a);
     profileBuffer.Assign(a);
   }
    public string GetBucketName() {
    return bucketBuffer.GetString();
   }
    /// <summary>
    /// With enforceBucketNameRestrictions on, the checks run in this order: dash beside period,
    /// trailing dash, length 3 to 63, underscore (event only), double period, space, upper case,
    /// character set, first character, IP form, then provider 2 rules. For example "my-bucket"
    /// passes, "ab" fails on length and "a_b" only raises the error event.
    /// </summary>
    public void SetBucketName(string a) {
     if (a == null || TextLength(a) == 0) {
      bucketBuffer.Assign("");
     }
     else {
      if (enforceBucketNameRestrictions) {
       // The checks run on a copy, so bucketBuffer changes only once every rule has passed.
       var bucketName = new TextBuilder();
       bucketName.Assign(a);
       if (bucketName.IndexOf(".-")>=0||bucketName.IndexOf("-.")>=0)
        throw new ProviderException(604, "Bucket names cannot contain dashes next to periods.");
       if (bucketName.EndsWith("-"))
        throw new ProviderException(604, "Bucket names should not end with a dash.");
       if (bucketName.Length()>63||bucketName.Length()<3)
        throw new ProviderException(604, "Bucket names should be between 3 and 63 characters long.");
       // An underscore raises an error event instead of throwing, so the name is still accepted.
       if (bucketName.IndexOf('_')>=0)
        FireError(604, "Bucket names should not contain underscores.");
       if (bucketName.IndexOf("..")>=0)
        throw new ProviderException(604, "Bucket names should not contain two adjacent periods.");
       if (bucketName.IndexOf(' ')>=0)
        throw new ProviderException(604, "Bucket names should not contain spaces.");
       // Upper case is tested before the general character range, so the error message names the
       // actual problem.
       for(int i=0;i<bucketName.Length();i++) {
        char c=bucketName.CharAt(i);
        if (c>='A'&&c<='Z') throw new ProviderException(604, "Bucket names should not contain upper-case characters.");
        // Allows '-' '.' '/' and digits, '_' and lower-case letters; '/' lies in that range and
        // '`' is excluded on its own.
        if (!(((c>='-' && c<='9') || (c>='_' && c<='z')) && c!='`'))
         throw new ProviderException(604, "Bucket names may contain only lower-case characters, numbers, periods, underscores, and dashes.");
       }
       // A leading '_' passes the character range check above and is caught here along with a
       // leading dash or period.
       switch (bucketName.CharAt(0)) {
       case '_':
       case '-':
       case '.':
       throw new ProviderException(604, "Bucket names must start with a letter or number.");
       }
       // IsIpAddress matches four dot-separated groups of one to three digits, so a name with
       // three groups passes this check.
       if (IsIpAddress(bucketName.GetString()))
        throw new ProviderException(604, "Bucket names must not be formatted as an IP address (eg: 192.168.5.4).");
       // Provider 2 adds two rules: the name may not start with "goog" and may not contain
       // "google" anywhere.
       if (provider==2) {
        if (bucketName.StartsWith("goog"))
         throw new ProviderException(604, "Bucket names must not begin with the \"goog\" prefix.");
        if (bucketName.Contains("google"))
         throw new ProviderException(604, "Bucket names must not contain \"google\" or close misspellings (eg: \"g00gle\").");
       }
      }
     }
     // The original argument is stored, so when checks are off any value is kept as given.
     bucketBuffer.Assign(a);
   }
   /// <summary>
   /// Returns the bucket list that ConfigureServiceProvider fills through ParseBucketList.
   /// </summary>
   public EntryList GetObjectListing() {
    return this.ObjectListing();
   }
   public string GetContentDisposition() {
    return contentDispositionBuffer.GetString();
   }
    public void SetContentDisposition (string a)  {
     contentDispositionBuffer.Assign(a);
   }
   public string GetContentType() {
    return contentTypeBuffer.GetString();
   }
    public void SetContentType (string a)  {
     contentTypeBuffer.Assign(a);
   }
   /// <summary>
   /// The raw template is returned only for provider 255 with the template flag on; otherwise this
   /// is the resolved endpoint from GetServiceUrl.
   /// </summary>
   public string GetUrl() {
    return useCustomUrlTemplate && provider==255 ? serviceUrlBuffer.GetString() : this.GetServiceUrl();
   }
    /// <summary>
    /// Stores an endpoint template, trimmed and with trailing slashes removed, then rebuilds the
    /// resolved endpoint; UpdateServiceUrl prefers a non-empty template over the built-in host
    /// layout.
    /// </summary>
    public void SetUrl (string a)  {
     serviceUrlBuffer.Assign(a);
     serviceUrlBuffer.Trim();
     serviceUrlBuffer.TrimEnd('/');
     // The placeholder is written back in lower case whatever case the user typed, so the later
     // replace of "%region%" still matches.
     int idx=serviceUrlBuffer.IndexOfIgnoreCase("%region%");
     if (idx>=0) {
      for(int i=0;i<this.TextLength("%region%");i++) {
       serviceUrlBuffer.SetCharAt(i+idx, "%region%"[i]);
      }
     }
     UpdateServiceUrl();
   }
    /// <summary>
    /// Queries the bucket's accelerate subresource and returns true only for provider 0 with status
    /// Enabled. The flag is cleared before the request, so any other status, or an exception,
    /// leaves acceleration off, and BuildUrl is given false so the query goes to the normal
    /// endpoint.
    /// </summary>
    public bool IsAccelerateEnabled() {
    if (provider!=0) return false;
    var url=new TextBuilder(); 
    useTransferAcceleration = false; 
    RequireBucket();
    BuildUrl(bucketBuffer.GetString(), "", false, url);
    SetExtraField("accelerate", "");
    SendText(url.GetString(), 1, "");
    // A successful "Enabled" status also turns on virtual hosting, since the accelerate endpoint
    // only works with the bucket in the host.
    if (TryMoveTo("/AccelerateConfiguration/Status") && CompareStrings("Enabled", GetText())==0) { useTransferAcceleration = useVirtualHosting = true; }
    return useTransferAcceleration;
   }
    /// <summary>
    /// For provider 0 only, sends an AccelerateConfiguration with Enabled or Suspended; other
    /// providers return without a request. The local flag is updated only after SendText returns,
    /// so a failed request leaves it as it was.
    /// </summary>
    public void SetAccelerateEnabled(bool a) {
    if (provider!=0) return;
    RequireBucket();
    var url=new TextBuilder();
    var vC=new TextBuilder();
    BuildUrl(bucketBuffer.GetString(), "", false, url);
    SetExtraField("accelerate", "");
    vC.SetFormat("<AccelerateConfiguration xmlns=\"http://s3.amazonaws.com/doc/2006-03-01/\"><Status>%s</Status></AccelerateConfiguration>", a?"Enabled":"Suspended");
    SendText(url.GetString(), 5, vC.GetString());
    useTransferAcceleration = a; 
    if(useTransferAcceleration) useVirtualHosting = true;
   }
   public int GetFragmentSize() {
    return fragmentSize;
   }
   public void SetFragmentSize(int a) {
    // Accepts 5242880 (5 MiB) up to Int32.MaxValue.
    if (!(a>=0x500000 && a<=0x7fffffff))
     throw new ProviderException(202, "Valid values for FragmentSize are 5242880 to 2147483647, inclusive");
    fragmentSize = a;
   }
   /// <summary>
   /// Returns metadataItems, the pairs queued by AddMetadata and replaced by GetObjectMetadata.
   /// </summary>
   public EntryList GetPendingObjects() {
    return metadataItems;
   }
   public EntryList GetComposeObjects() {
    return this.ComposeObjects();
   }
   /// <summary>
   /// contentBuffer is the in-memory body: ComputeDigest falls back to it when no file or stream is
   /// set, and GetObject and PutObjectRequest pass it to CompleteDownload.
   /// </summary>
   public byte[] GetContentBytes() {
    return contentBuffer.ToArray();
   }
   public void SetContentBytes(byte [] a){
    contentBuffer.Set(a);
   }
   /// <summary>
   /// Reads and writes prefixBuffer, which ListItems sends as the delimiter parameter; the If-Match
   /// header itself comes from ifMatchBuffer through the IfMatch attribute.
   /// </summary>
   public string GetIfMatch() {
    return prefixBuffer.GetString();
   }
    public void SetIfMatch (string a)  {
     prefixBuffer.Assign(a);
   }
   /// <summary>
   /// Reads and writes markerBuffer, the continuation marker ListItems sends and then replaces with
   /// the next page's marker or clears.
   /// </summary>
   public string GetIncludeContentMd5() {
    return markerBuffer.GetString();
   }
    public void SetIncludeContentMd5(string a) {
     markerBuffer.Assign(a);
   }
   /// <summary>
   /// Reads and writes listPrefixBuffer, which ListItems sends as the prefix parameter.
   /// </summary>
   public string GetMaxObjects() {
    return listPrefixBuffer.GetString();
   }
    public void SetMaxObjects (string a)  {
     listPrefixBuffer.Assign(a);
   }
   public string GetOracleNamespace() {
    return oracleNamespaceBuffer.GetString();
   }
    ///<summary>
    ///<para>
    ///Specifies the namespace containing the bucket. Oracle Object Storage
    ///requires this namespace.
    ///</para>
    ///</summary>
    public void SetOracleNamespace (string a)  {
     oracleNamespaceBuffer.Assign(a);
     oracleNamespaceBuffer.Trim();
     // The endpoint is rebuilt at once because provider 8 puts the namespace at the front of the
     // host; BuildUrl throws while it is empty.
     UpdateServiceUrl();
   }
   /// <summary>
   /// Reads and writes extraHeadersBuffer, the CRLF-separated header lines that AddRequestHeaders
   /// adds to every request.
   /// </summary>
   public string GetPrefixCountBuffer() {
    return extraHeadersBuffer.GetString();
   }
    public void SetPrefixCountBuffer (string a)  {
     extraHeadersBuffer.Assign(a);
   }
   /// <summary>
   /// Returns DefaultObjectList, which ListParts fills one page at a time.
   /// </summary>
   public EntryList GetPartList() {
    return DefaultObjectList();
   }
   /// <summary>
   /// Reads and writes partNumberMarkerBuffer, the part-number marker ListParts sends and
   /// ListPartsPage replaces or clears.
   /// </summary>
   public string GetProductTokenBuffer() {
    return partNumberMarkerBuffer.GetString();
   }
    public void SetProductTokenBuffer (string a)  {
     partNumberMarkerBuffer.Assign(a);
   }
   /// <summary>
   /// Returns projectIdBuffer, which with a secret key switches provider 2 requests to
   /// project-credential authorization in SignRequest.
   /// </summary>
   public string GetResponseCacheControl() {
    return projectIdBuffer.GetString();
   }
    ///<summary>
    ///The ID of the current project.  Required when using the default Google Cloud Storage provider.
    ///</summary>
    public void SetResponseCacheControl (string a)  {
     projectIdBuffer.Assign(a);
   }
   /// <summary>
   /// Returns queryParams, the pairs queued by SendRequest.
   /// </summary>
   public EntryList GetPendingObjectList() {
    return queryParams;
   }
   /// <summary>
   /// Reads and writes the base Range buffer, which ResetFields clears.
   /// </summary>
   public string GetSessionName() {
    return Range.GetString();
   }
    public void SetSessionName (string a) {
     Range.Assign(a);
   }
   public string GetRegion() {
    return regionBuffer.GetString();
   }
    ///<summary>
    ///Specifies the region to use for constructing a known endpoint url, and for signature calculations.
    ///</summary>
    public virtual void SetRegion (string a)  {
     // The value is lower-cased, so "US-WEST-2" is stored as "us-west-2".
     regionBuffer.Assign(a);
     regionBuffer.ToLower();
     // An empty or blank region returns to the provider default; for Amazon, "eu" becomes
     // "eu-west-1".
     if (regionBuffer.Length()==0) {
      regionBuffer.Assign(GetDefaultRegion());
     } else if (provider==0 && regionBuffer.EqualsText("eu")) {
      regionBuffer.Assign("eu-west-1");
     }
     // Changing the region rebuilds the endpoint, so it must run after the region buffer holds its
     // final value.
     UpdateServiceUrl();
   }
   public string GetResumableUploadState() {
    // Returns empty unless an upload is in progress, which keeps a finished or unstarted upload
    // from being resumed.
    if (resumePartNumber<=0 || resumeUploadIdBuffer.Length()==0) return "";
    ScratchBuffer.CopyFrom(resumeUploadIdBuffer);
    ScratchBuffer.Append("<#[|]#>");
    ScratchBuffer.AppendInt(resumePartNumber);
    return ScratchBuffer.GetString();
   }
    public void SetResumableUploadState (string a)  {
     var l=new StringList();
     SplitList(a, "<#[|]#>", l);
     // The state must have exactly two parts, an upload id and a part number above zero, as
     // GetResumableUploadState writes them, e.g. "abc<#[|]#>4".
     if (l.Size()!=2)
      throw new ProviderException(202, "Invalid ResumableUploadState value.");
     resumeUploadIdBuffer.Assign(l.ItemAt(0));
     resumePartNumber = l.IntAt(1);
     if (resumePartNumber<=0)
      throw new ProviderException(202, "Invalid ResumableUploadState value.");
   }
   /// <summary>
   /// Returns the resolved endpoint that BuildUrl, ConfigureServiceProvider and PutObjectRequest
   /// start from.
   /// </summary>
   public string GetServiceUrl() {
    return resumableUrlBuffer.GetString();
   }
    ///<summary>
    ///The service endpoint URL.
    ///</summary>
    public void SetServiceUrl (string a)  {
     resumableUrlBuffer.Assign(a);
     resumableUrlBuffer.Trim();
     // A single trailing slash is removed so that BuildUrl can add exactly one slash itself.
     if (resumableUrlBuffer.EndsWith("/")) {
      resumableUrlBuffer.KeepRange(0, resumableUrlBuffer.Length()-1);
     }
   }
   /// <summary>
   /// Reads signingKeyBuffer, which ConfigureSigner passes to the signer as its second credential;
   /// LoadProfile and LoadInstanceCredentials store the secret key here. The x-amz-security-token
   /// header comes from sessionTokenBuffer instead.
   /// </summary>
   public string GetSessionToken() {
    return signingKeyBuffer.GetString();
   }
    public void SetSessionToken (string a) {
     signingKeyBuffer.Assign(a);
     signingKeyBuffer.Trim();
   }
   public long GetSimpleUploadLimit() {
    return simpleUploadLimit;
   }
    public void SetSimpleUploadLimit(long a) {
     // -1 turns off automatic multipart switching; the top limit is 5368709120 bytes (5 GiB).
     if (!(a>=-1l && a<=5368709120l))
      throw new ProviderException(202, "SimpleUploadLimit must be a value in the range -1 to 5368709120, inclusive.");
     simpleUploadLimit = a;
   }
   public bool GetStorePrefixList() {
    return storePrefixList;
   }
    ///<summary>
    ///Whether to store the full list of bucket object prefixes when they are encountered during ListObjects processing.
    ///</summary>
    public void SetStorePrefixList(bool a) {
     storePrefixList = a;
   }
   public bool GetUseServerSideEncryption() {
    return useServerSideEncryption;
   }
    public void SetUseServerSideEncryption (bool a) {
     useServerSideEncryption = a;
   }
   public bool GetUseHttps() {
    return useHttps;
   }
    ///<summary>
    ///Whether HTTPS or HTTP is used for requests.
    ///</summary>
    public void SetUseHttps(bool a) {
     // Providers that require HTTPS ignore this setting, so the endpoint always stays on https.
     if (RequiresHttps()) return;
     useHttps = a;
     // The scheme is part of the stored endpoint, so the endpoint has to be rebuilt before
     // BuildUrl sees the change.
     UpdateServiceUrl();
   }
   public bool GetUseVirtualHosting() {
    return useVirtualHosting;
   }
    /// <summary>
    /// Only sets the flag; BuildUrl and DetectSigningRegion read it through UseBucketInHost, where
    /// providers 6 and 8 override it.
    /// </summary>
    public void SetUseVirtualHosting (bool a) {
     useVirtualHosting = a;
   }
   /// <summary>
   /// Sends no request, unlike SetAccelerateEnabled; turning it on also turns on virtual hosting,
   /// while turning it off leaves virtual hosting unchanged.
   /// </summary>
   public void SetUseTransferAcceleration(bool a) {
    useTransferAcceleration = a;
    if (useTransferAcceleration) useVirtualHosting = true;
   }
   /// <summary>
   /// Reads and writes versionIdBuffer, the version id or generation that object requests send
   /// under the name from GetVersionParam.
   /// </summary>
   public string GetUserToken() {
    return versionIdBuffer.GetString();
   }
    public void SetUserToken (string a)  {
     versionIdBuffer.Assign(a);
   }
   /// <summary>
   /// Reads and writes versionMarkerBuffer, the joined key and version markers ListItems uses when
   /// paging versions.
   /// </summary>
   public string GetVersionBuffer() {
    return versionMarkerBuffer.GetString();
   }
    public void SetVersionBuffer (string a)  {
     versionMarkerBuffer.Assign(a);
   }
   /// <summary>
   /// Returns false with no bucket and true for provider 4 without any request; otherwise it reads
   /// the versioning status and returns true only for Enabled. Every exception, including an error
   /// response, is caught and reported as false.
   /// </summary>
   public bool CheckVersioningEnabled() {
    if (bucketBuffer.Length()==0) return false;
    if (provider==4) return true;
    try {
     var url=new TextBuilder();
     BuildUrl(bucketBuffer.GetString(), "", false, url);
     SetExtraField("versioning", "");
     SendText(url.GetString(), 1, "");
     return TryMoveTo("/VersioningConfiguration/Status") && CompareStrings("Enabled", GetText())== 0;
    }
    catch (System.Exception) { return false; }
   }
    ///<summary>
    ///Specifies whether to turn versioning on or off for the specified bucket.
    ///</summary>
    public void SetVersioningEnabled(bool a) {
    // Sends a VersioningConfiguration with Enabled or Suspended; errors here are not caught,
    // unlike in CheckVersioningEnabled.
    RequireBucket();
    var uc=new TextBuilder();
    var ud=new TextBuilder();
    BuildUrl(bucketBuffer.GetString(),"",false,uc);
    SetExtraField("versioning", "");
    ud.SetFormat("<VersioningConfiguration xmlns=\"http://s3.amazonaws.com/doc/2006-03-01/\"><Status>%s</Status></VersioningConfiguration>", a?"Enabled":"Suspended");
    SendText(uc.GetString(), 5, ud.GetString());
   }
   /// <summary>
   /// The base transfer state is reset first, then ResetFields restores this class's defaults.
   /// </summary>
   public override void ResetTransfer() { base.ResetTransfer(); this.ResetFields(); }
   /// <summary>
   /// Clears per-operation inputs (local file, metadata, queued query parameters, extra header
   /// lines) and then the base HTTP state.
   /// </summary>
   public void ClearState() {
    base.LocalFile.Clear(); 
    metadataItems.Clear();
    queryParams.Clear(); 
    extraHeadersBuffer.Clear();
    this.ClearHttpState();
   }
   /// <summary>
   /// Handles named config properties: a query returns the value as text and a set applies it,
   /// mostly through the matching setter so its checks run. Read-only names such as ContentRange,
   /// ETag, PrefixCount and Prefix fall through to the base handler when set. Sets, and a Prefix
   /// query with an index out of range, return the empty string.
   /// </summary>
   protected internal override string GetAttributeValue(ConfigProperty a) {
   int no;
    if (a.IsNamed("AWSProfile")) {
     if (!a.IsQuery()) {
      SetProfile(a.GetValue());
     } else {
      return GetUploadIdBuffer(); 
     }
    }
    else if (a.IsNamed("AWSProfileDir")) {
     if (!a.IsQuery()) {
      profileDirBuffer.Assign(a.GetValue());
     } else {
      return profileDirBuffer.GetString(); 
     }
    }
    else if (a.IsNamed("AutoDetectSigningRegion")) {
     if (!a.IsQuery()) {
      autoDetectSigningRegion = a.GetBoolValue();
     } else {
      return autoDetectSigningRegion ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("ContentDisposition")) {
     if (!a.IsQuery()) {
      SetContentDisposition(a.GetValue());
     } else {
      return GetContentDisposition(); 
     }
    }
    else if (a.IsNamed("ContentRange") && a.IsQuery()) {
     return contentRangeBuffer.GetString();
   }
   else if (a.IsNamed("ContentType")) {
    if (!a.IsQuery()) {
     SetContentType(a.GetValue());
    } else {
     return GetContentType(); 
    }
   }
   else if (a.IsNamed("CopyPartRange")) {
    if (!a.IsQuery()) {
     copyPartRangeBuffer.Assign(a.GetValue());
    } else {
     // A null from GetString is returned as an empty string.
     return copyPartRangeBuffer.GetString()!=null ? copyPartRangeBuffer.GetString() : ""; 
    }
   }
   else if (a.IsNamed("CustomHTTPMethod")) {
    if (!a.IsQuery()) {
     customHttpMethodBuffer.Assign(a.GetValue());
    } else {
     return customHttpMethodBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("EnableTransferAcceleration")) {
    if (!a.IsQuery()) {
     // Both setting and querying EnableTransferAcceleration send a request to the bucket, while
     // UseTransferAcceleration only writes or reads the flag.
     SetAccelerateEnabled(a.GetBoolValue());
    } else {
     return IsAccelerateEnabled() ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("EnforceBucketNameRestrictions")) {
    if (!a.IsQuery()) {
     enforceBucketNameRestrictions = a.GetBoolValue();
    } else {
     return enforceBucketNameRestrictions ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("ETag") && a.IsQuery()) {
     return etagBuffer.GetString();
   }
   else if (a.IsNamed("ForceDeleteNonEmptyBuckets")) {
    if (!a.IsQuery()) {
     forceDeleteNonEmptyBuckets = a.GetBoolValue();
    } else {
     // Convert.ToString on a bool gives "True" or "False", the same form as the other boolean
     // attributes.
     return Convert.ToString(forceDeleteNonEmptyBuckets); 
    }
   }
   else if (a.IsNamed("FragmentSize")) {
    if (!a.IsQuery()) {
     SetFragmentSize(a.GetIntValue());
    } else {
     return Convert.ToString(GetFragmentSize()); 
    }
   }
   else if (a.IsNamed("IfMatch")) {
    if (!a.IsQuery()) {
     ifMatchBuffer.Assign(a.GetValue());
    } else {
     return ifMatchBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("IncludeContentMD5")) {
    if (!a.IsQuery()) {
     includeContentMd5 = a.GetBoolValue();
    } else {
     return includeContentMd5 ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("IncludeObjectMD5")) {
    if (!a.IsQuery()) {
     includeObjectMd5 = a.GetBoolValue();
    } else {
     return includeObjectMd5 ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("IncludePartMD5")) {
    if (!a.IsQuery()) {
     includePartMd5 = a.GetBoolValue();
    } else {
     return includePartMd5 ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("LastCanonicalRequest") && a.IsQuery()) {
     // These return the canonical request and string-to-sign from the signer's most recent
     // signing.
     return signer.GetCanonicalRequest();
   }
   else if (a.IsNamed("LastStringToSign") && a.IsQuery()) {
     return signer.GetStringToSign();
   }
   else if (a.IsNamed("MaxObjects")) {
    if (!a.IsQuery()) {
     // Stored with no range check; ListItems sends it only when it is above zero.
     maxObjects = a.GetIntValue();
    } else {
     return Convert.ToString(maxObjects); 
    }
   }
   else if (a.IsNamed("MaxParts")) {
    if (!a.IsQuery()) {
     maxParts = a.GetIntValue();
    } else {
     return Convert.ToString(maxParts); 
    }
   }
   else if (a.IsNamed("OracleNamespace")) {
    if (!a.IsQuery()) {
     SetOracleNamespace(a.GetValue());
    } else {
     return GetOracleNamespace(); 
    }
   }
   else if (a.IsNamed("PrefixCount") && a.IsQuery()) {
     return Convert.ToString(prefixList.Size());
   }
   else if (a.IsNamed("Prefix") && a.IsQuery()) {
     // The index is 0-based into prefixList, which gains entries only while StorePrefixList is on.
     no=a.GetIndex();
     if(no>=0 && no<prefixList.Size()) return prefixList.ItemAt(no);
   }
   else if (a.IsNamed("ProductToken")) {
    if (!a.IsQuery()) {
     productTokenBuffer.Assign(a.GetValue());
    } else {
     return productTokenBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("Region")) {
    if (!a.IsQuery()) {
     SetRegion(a.GetValue());
    } else {
     return GetRegion(); 
    }
   }
   else if (a.IsNamed("ResponseCacheControl")) {
    if (!a.IsQuery()) {
     responseCacheControlBuffer.Assign(a.GetValue());
    } else {
     return responseCacheControlBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResponseContentDisposition")) {
    if (!a.IsQuery()) {
     responseContentDispositionBuffer.Assign(a.GetValue());
    } else {
     return responseContentDispositionBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResponseContentEncoding")) {
    if (!a.IsQuery()) {
     responseContentEncodingBuffer.Assign(a.GetValue());
    } else {
     return responseContentEncodingBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResponseContentLanguage")) {
    if (!a.IsQuery()) {
     responseContentLanguageBuffer.Assign(a.GetValue());
    } else {
     return responseContentLanguageBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResponseContentType")) {
    if (!a.IsQuery()) {
     responseContentTypeBuffer.Assign(a.GetValue());
    } else {
     return responseContentTypeBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResponseExpires")) {
    if (!a.IsQuery()) {
     responseExpiresBuffer.Assign(a.GetValue());
    } else {
     return responseExpiresBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("ResumableUploadState")) {
    if (!a.IsQuery()) {
     SetResumableUploadState(a.GetValue());
    } else {
     return GetResumableUploadState(); 
    }
   }
   else if (a.IsNamed("SendObjectACLs")) {
    if (!a.IsQuery()) {
     sendObjectAcls = a.GetBoolValue();
    } else {
     return sendObjectAcls ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("SessionToken")) {
    if (!a.IsQuery()) {
     sessionTokenBuffer.Assign(a.GetValue());
    } else {
     return sessionTokenBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("SignCustomRequest")) {
    if (!a.IsQuery()) {
     signCustomRequest = a.GetBoolValue();
    } else {
     return signCustomRequest ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("SigningTime")) {
    // Taken as a long and passed to the signer as its fixed time by ConfigureSigner; 0 is the
    // reset value.
    if (!a.IsQuery()) {
     signingTime = a.GetLongValue();
    } else {
     return Convert.ToString(signingTime); 
    }
   }
   else if (a.IsNamed("SimpleUploadLimit")) {
    if (!a.IsQuery()) {
     SetSimpleUploadLimit(a.GetLongValue());
    } else {
     return Convert.ToString(GetSimpleUploadLimit()); 
    }
   }
   else if (a.IsNamed("StorageClass")) {
    if (!a.IsQuery()) {
     storageClassBuffer.Assign(a.GetValue());
    } else {
     return storageClassBuffer.GetString(); 
    }
   }
   else if (a.IsNamed("StorePrefixList")) {
    if (!a.IsQuery()) {
     SetStorePrefixList(a.GetBoolValue());
    } else {
     return GetStorePrefixList() ? "True" : "False"; 
    }
   }
   else if (a.IsNamed("URL")) {
    if (!a.IsQuery()) {
     SetUrl(a.GetValue());
    } else {
     return GetUrl(); 
    }
   }
   else if (a.IsNamed("UseEC2RoleCreds") || 
    a.IsNamed("UseEC2RoleCredentials")) {
     // Both property names set and read the same flag.
     if (!a.IsQuery()) {
      useEc2RoleCredentials = a.GetBoolValue();
     } else {
      return useEc2RoleCredentials ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("UseFirewallForEC2CredsRetrieval")) {
     if (!a.IsQuery()) {
      useFirewallForEc2Credentials = a.GetBoolValue();
     } else {
      return useFirewallForEc2Credentials ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("UseLegacyListObjectsAPI")) {
     if (!a.IsQuery()) {
      useLegacyListObjectsApi = a.GetBoolValue();
     } else {
      return useLegacyListObjectsApi ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("UseServerSideEncryption")) {
     if (!a.IsQuery()) {
      SetUseServerSideEncryption(a.GetBoolValue());
     } else {
      return GetUseServerSideEncryption() ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("UserToken")) {
     if (!a.IsQuery()) {
      userTokenBuffer.Assign(a.GetValue());
     } else {
      return userTokenBuffer.GetString(); 
     }
    }
    else if (a.IsNamed("UseTransferAcceleration")) {
     if (!a.IsQuery()) {
      SetUseTransferAcceleration(a.GetBoolValue());
     } else {
      return useTransferAcceleration ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("UseVirtualHosting")) {
     if (!a.IsQuery()) {
      SetUseVirtualHosting(a.GetBoolValue());
     } else {
      return GetUseVirtualHosting() ? "True" : "False"; 
     }
    }
    else if (a.IsNamed("EncodeSlashInObjectName")) {
     if (!a.IsQuery()) {
      encodeSlashInObjectName = a.GetBoolValue();
     } else {
      return encodeSlashInObjectName ? "True" : "False"; 
     }
    }
    else {
     return base.GetAttributeValue(a);
    }
    return "";
   }
    /// <summary>
    /// Sends method code 6, the same code DeleteObject uses, to the object URL with the given
    /// uploadId; it throws for provider 2 and needs a bucket and a non-empty upload id.
    /// </summary>
    public void InitiateUpload (string a, string b) {
     CheckProviderSupported(2);
     RequireBucket();
     RequireNonEmpty(b, "UploadId must be specified when calling this method.");
     var url = new TextBuilder();
     BuildObjectUrl(bucketBuffer.GetString(), a, url);
     SetExtraField("uploadId", b);
     SendText(url.GetString(), 6, "");
   }

    /// <summary>
    /// Queues one name and value pair; AddMetadataHeaders later sends it as an x-amz-meta- header
    /// on uploads, copies and multipart starts.
    /// </summary>
    public void AddMetadata (string a, string b) {
      RequireNonEmpty(a, "Name must be specified when calling this method.");
      ObjectMetadataItem item=new ObjectMetadataItem();
      item.SetName(a);
      item.SetValue(b);
      metadataItems.Add(item);
   }

    /// <summary>
    /// Only queues a query parameter in queryParams; AddQueryParams adds it to every later request
    /// until ClearState or ResetFields empties the list.
    /// </summary>
    public void SendRequest (string a, string b) {
      AddEntry(queryParams, a, b, false);
   }

    /// <summary>
    /// Sends method code 3 to the bucket URL and reports whether the status was 200.
    /// </summary>
    public bool CheckBucketExists () {
    RequireBucket();
    var url = new TextBuilder();
    BuildUrl(bucketBuffer.GetString(), "", false, url);
    try {
     SendText(url.GetString(), 3, "");
    }
    catch (ProviderException e) {
     // A HEAD error with a status code is read as a status instead of being thrown again, so a 404
     // returns false.
     if (TextLength(GetStatusLine())== 0) throw e;
    }
    // The status code is parsed from the status line, so only exactly 200 counts as existing; a
    // 404 or 403 gives false.
    return this.ParseInt (DescribeStatus(GetStatusLine())) == 200;
   }

    /// <summary>
    /// Lists every uploaded part, posts a CompleteMultipartUpload document naming them in list
    /// order, and stores the final ETag. keepRequestState stays set throughout so the listing
    /// requests do not reset the shared upload state, and the finally block clears it.
    /// </summary>
    public void CompleteUpload (string a, string b) {
    CheckProviderSupported(2);
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method.");
    RequireNonEmpty(b, "UploadId must be specified when calling this method.");
    try {
     keepRequestState = true;
     base.ResetForNewTransfer();
     var ctx = new EntryList();
     // ScratchBuffer serves as the part-number marker: emptying it makes the first ListPartsPage
     // call clear ctx, and the loop stops when the marker comes back empty.
     ScratchBuffer.Clear();
     // All pages of parts are collected first, because the completion document has to name every
     // uploaded part with its ETag.
     do {
      ListPartsPage(a,b,-1,false,ctx,ScratchBuffer);
     } while (ScratchBuffer.Length()>0);
     var url = new TextBuilder();
     var doc = new TextBuilder();
     BuildObjectUrl(bucketBuffer.GetString(), a, url);
     SetExtraField("uploadId", b);
     doc.Assign("<CompleteMultipartUpload>");
     for(int i=0;i<ctx.Size();i++) {
      var item=(TPart) ctx.ItemAt(i);
      // For example parts 1 and 2 produce two Part elements, each with its number and ETag, inside
      // one CompleteMultipartUpload element.
      doc.AppendFormat("<Part><PartNumber>%d</PartNumber><ETag>%s</ETag></Part>", item.GetPartNumber(), item.GetETag());
     }
     doc.Append("</CompleteMultipartUpload>");
     SendText(url.GetString(), 2, doc.GetString());
     // A completion request can fail and still return 200, so the XML body is checked for an Error
     // element before the ETag is read.
     CheckErrorResponse();
     // The ETag of the assembled object is read from the result document.
     base.Navigator.SetXPath("/CompleteMultipartUploadResult/ETag");
     etagBuffer.Assign(base.Navigator.GetText());
    }
    finally {
     keepRequestState = false;
     this.FinishTransfer();
    }
   }
    /// <summary>
    /// Sends a compose request for object a built from the entries in ComposeObjects, using method
    /// code 5.
    /// </summary>
    public void ComposeObject (string a) {
    // Only Google Storage and Wasabi support compose; any other provider throws the
    // unsupported-method error.
    if (provider!=2 && provider!=3)
     CheckProviderSupported(provider);
    RequireBucket();
    // ComposeObjects is the same list that listings and GetObjectMetadata fill, so it has to hold
    // the wanted components before this call.
    if (this.ComposeObjects().Size()==0)
     throw new ProviderException(700, "You must supply the names of the Objects to compose together when calling this method.");
    var url = new TextBuilder();
    var doc = new RequestXmlBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraField("compose", "");
    // Only provider 2 sends the metadata directive, the ACL header and the object headers with a
    // compose request.
    if (provider==2) {
     if (metadataItems.Size()>0) {
      AddFormField("x-amz-metadata-directive", "REPLACE");
     }
     if (sendObjectAcls) {
      AddAclHeader();
     }
     AddObjectHeaders();
    }
    doc.Assign("<ComposeRequest>");
    for(int i=0;i<ComposeObjects().Size();i++) {
     TEntry item=(TEntry) ComposeObjects().ItemAt(i);
     // Provider 2 names each component with a Name element, provider 3 with a Key element.
     if (provider==2) {
      doc.AppendFormat("<Component><Name>%s</Name></Component>", item.GetKey());
     }
     else {
      doc.AppendFormat("<Component><Key>%s</Key></Component>", item.GetKey());
     }
    }
    doc.Append("</ComposeRequest>");
    SendText(url.GetString(), 5, doc.GetText());
   }
    /// <summary>
    /// The request goes to bucket b (the configured bucket when b is empty) and object c, while the
    /// x-amz-copy-source header names object a in the configured bucket as "/bucket/object" with
    /// each part URL-encoded.
    /// </summary>
    public void CopyObject (string a, string b, string c) {
    RequireBucket();
    RequireNonEmpty(c, "DestObjectName must be specified when calling this method.", true);
    if (TextLength(b)==0) b = bucketBuffer.GetString();
    var src = new TextBuilder();
    var dest = new TextBuilder();
    BuildObjectUrl(b, c, src);
    dest.Assign("/");
    dest.AppendEncoded(bucketBuffer.GetString());
    dest.AppendChar('/');
    dest.AppendEncoded(a);
    // A set version picks the source version: as a versionId query on the copy source, or for
    // provider 2 as the x-goog-copy-source-generation header.
    if (versionIdBuffer.Length()>0) {
     if (provider!=2) {
      dest.Append("?versionId=");
      dest.AppendEncoded(versionIdBuffer.GetString());
     }
     else {
      AddFormField("x-goog-copy-source-generation", versionIdBuffer.GetString());
     }
    }
    if (sendObjectAcls && provider!=4) {
     AddAclHeader();
    }
    AddFormField("x-amz-copy-source", dest.GetString());
    if (storageClassBuffer.Length()>0 && provider!=7) {
     AddFormField("x-amz-storage-class", storageClassBuffer.GetString());
    }
    // Queued metadata makes the copy replace the source metadata instead of keeping it.
    if (metadataItems.Size()>0) {
     AddFormField("x-amz-metadata-directive", "REPLACE");
     AddMetadataHeaders();
    }
    if (useServerSideEncryption && provider==0) {
     AddFormField("x-amz-server-side-encryption", "AES256");
    }
    SendText(src.GetString(), 5, "");
    // A failed copy can come back inside a 200 response, so the body is checked here as well.
    CheckErrorResponse();
   }
    /// <summary>
    /// Copies object a from the configured bucket into part d of upload e for object c in bucket b;
    /// it throws for provider 2.
    /// </summary>
    public void CopyPart (string a, string b, string c, int d, string e) {
    CheckProviderSupported(2);
    RequireBucket();
    RequireNonEmpty(a, "SrcObjectName must be specified when calling this method.", true);
    RequireNonEmpty(b, "DestBucket must be specified when calling this method.", true);
    RequireNonEmpty(c, "DestObjectName must be specified when calling this method.", true);
    RequireNonEmpty(e, "DestUploadId must be specified when calling this method.");
    var url = new TextBuilder();
    var src = new TextBuilder();
    BuildObjectUrl(b, c, url);
    SetExtraField("partNumber", d);
    SetExtraField("uploadId", e);
    src.Assign("/");
    src.AppendEncoded(bucketBuffer.GetString());
    src.AppendChar('/');
    src.AppendEncoded(a);
    AddFormField("x-amz-copy-source", src.GetString());
    // copyPartRangeBuffer holds the range without its unit, so "0-99" is sent as "bytes=0-99".
    if (copyPartRangeBuffer.Length()>0) {
     src.Assign("bytes=");
     src.Append(copyPartRangeBuffer.GetString());
     AddFormField("x-amz-copy-source-range", src.GetString());
    }
    if (metadataItems.Size()>0) {
     AddFormField("x-amz-metadata-directive", "REPLACE");
    }
    SendText(url.GetString(), 5, "");
   }
    /// <summary>
    /// Creates the bucket with the ACL header and, when needed, a CreateBucketConfiguration body
    /// giving the location.
    /// </summary>
    public void CreateBucket () {
    RequireBucket();
    var url = new TextBuilder();
    var doc = new TextBuilder();
    BuildUrl(bucketBuffer.GetString(), "", false, url);
    AddAclHeader();
    if (provider==7) {
     // IBM buckets take the location constraint from the region's last dotted label plus "-" and
     // the storage class, and only when a storage class is set.
     if (storageClassBuffer.Length()>0) {
      ScratchBuffer.Assign(regionBuffer.GetString());
      var d=ScratchBuffer.LastIndexOf('.');
      if (d>=0) { 
       // For example region "us-south" with storage class "standard" gives "us-south-standard"; a
       // dotted region keeps only its last label before the dash.
       ScratchBuffer.RemoveStart(d+1);
      }
      ScratchBuffer.AppendChar('-');
      ScratchBuffer.Append(storageClassBuffer.GetString());
      doc.SetFormat("<CreateBucketConfiguration><LocationConstraint>%s</LocationConstraint></CreateBucketConfiguration>", ScratchBuffer.GetString());
     }
    }
    else if ((provider!=1 && regionBuffer.Length()>0) && !regionBuffer.EqualsText(GetDefaultRegion())) {
     doc.SetFormat("<CreateBucketConfiguration><LocationConstraint>%s</LocationConstraint></CreateBucketConfiguration>", regionBuffer.GetString());
    }
    SendText(url.GetString(), 5, doc.GetString());
   }
    /// <summary>
    /// Uploads object a in one request, or through UploadMultipart when the remaining length is
    /// above simpleUploadLimit.
    /// </summary>
    public void PutObject (string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    // Bodies bigger than the simple limit are sent as a multipart upload instead; Google Storage
    // is always sent in one request.
    if (simpleUploadLimit!=-1 && provider!=2) {
     // The local file is checked before its remaining length is measured.
     base.CheckLocalFileReadable();
     var l = GetRemainingUploadLength(contentBuffer);
     // For example with the default limit of 104857600 bytes, a body of 157286400 bytes (150 MiB)
     // goes to UploadMultipart, while a body up to the limit is sent in one request.
     if (l>simpleUploadLimit) {
      UploadMultipart(a, l);
      return;
     }
    }
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    // Content type and headers are queued before SendPayload, which hashes, signs and sends them
    // together with the body.
    base.SetContentType(contentTypeBuffer.GetString());
    AddObjectHeaders();
    if (sendObjectAcls && provider!=4) {
     AddAclHeader();
    }
    if (storageClassBuffer.Length()>0 && provider!=7) {
     AddFormField("x-amz-storage-class", storageClassBuffer.GetString());
    }
    SendPayload(url.GetString(), 5, includeObjectMd5);
    // The stored object's ETag is read from the response headers.
    etagBuffer.Assign(FindHeaderValue("ETag"));
   }
    public void DeleteBucket () {
    RequireBucket();
    var url = new TextBuilder();
    BuildUrl(bucketBuffer.GetString(), "", false, url);
    // Provider 3 adds force_delete=true while forceDeleteNonEmptyBuckets is on, and ResetFields
    // turns it on by default.
    if (provider==3 && forceDeleteNonEmptyBuckets) {
     SetExtraField("force_delete", "true");
    }
    SendText(url.GetString(), 6, "");
   }
    /// <summary>
    /// Deletes object a, or one version of it when versionIdBuffer is set.
    /// </summary>
    public void DeleteObject(string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraFieldIfSet(this.GetVersionParam(), versionIdBuffer.GetString());
    SendText(url.GetString(), 6, "");
   }
    /// <summary>
    /// Returns the bucket's region in lower case, read from the location subresource or, for
    /// provider 7, from the extended bucket list.
    /// </summary>
    public string GetBucketLocation () {
    RequireBucket();
    if (provider!=7) {
     var url = new TextBuilder();
     BuildObjectUrl(bucketBuffer.GetString(), "", url);
     SetExtraField("location", "");
     SendText(url.GetString(), 1, "");
     // Provider 5 wraps the constraint in CreateBucketConfiguration, while the other providers
     // return it at the root.
     base.SetPath(provider!=5 ?
      "/LocationConstraint" : "/CreateBucketConfiguration/LocationConstraint"
     );
     ScratchBuffer.Assign(GetText());
     // The location is lower-cased, so "EU" comes back as "eu".
     ScratchBuffer.ToLower();
     // For Linode an empty location means the bucket does not exist; otherwise the configured
     // region is returned instead of the one parsed.
     if (provider==9) {
      if (ScratchBuffer.Length()==0)
       throw new ProviderException(600, "NoSuchBucket: The specified bucket does not exist.");
      ScratchBuffer.Assign(regionBuffer.GetString());
     }
     return ScratchBuffer.GetString();
    }
    else {
     // The extended bucket list is fetched from the service endpoint itself and searched by name,
     // with positions counted from 1.
     SetExtraField("extended", "");
     SendText(GetServiceUrl(), 1, "");
     base.SetPath("/ListAllMyBucketsResult/Buckets");
     var owner=GetChildCount();
     for(int i=1;i<=owner;i++) {
      SetIndexedPath("/ListAllMyBucketsResult/Buckets", i, "/Name");
      if (bucketBuffer.EqualsText(GetText())) {
       SetIndexedPath("/ListAllMyBucketsResult/Buckets", i, "/LocationConstraint");
       ScratchBuffer.Assign(GetText());
       // IBM location constraints have the storage class added after a dash; cutting at the last
       // dash gives the region.
       ScratchBuffer.KeepRange(0, ScratchBuffer.LastIndexOf('-'));
       return ScratchBuffer.GetString();
      }
     }
     throw new ProviderException(600, "NoSuchBucket: The specified bucket does not exist.");
    }
   }
    /// <summary>
    /// Builds a presigned GET URL that expires after b and sends nothing. Version and
    /// response-override parameters plus the queued query parameters become query fields, signed
    /// with the UNSIGNED-PAYLOAD hash; providers 2 and 8 throw.
    /// </summary>
    public string GetObjectUrl (string a, int b) {
    CheckProviderSupported(2);
    CheckProviderSupported(8);
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    ScratchBuffer.Clear();
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    try {
     var da = new TextBuilder();
     SetExtraFieldIfSet(this.GetVersionParam(), versionIdBuffer.GetString());
     SetExtraFieldIfSet("response-cache-control", responseCacheControlBuffer.GetString());
     SetExtraFieldIfSet("response-content-disposition", responseContentDispositionBuffer.GetString());
     SetExtraFieldIfSet("response-content-encoding", responseContentEncodingBuffer.GetString());
     SetExtraFieldIfSet("response-content-language", responseContentLanguageBuffer.GetString());
     SetExtraFieldIfSet("response-content-type", responseContentTypeBuffer.GetString());
     SetExtraFieldIfSet("response-expires", responseExpiresBuffer.GetString());
     AddQueryParams(true);
     DetectSigningRegion(url.GetString(), da);
     // The expiry is set after ConfigureSigner, which starts with signer.ResetState.
     ConfigureSigner();
     signer.SetExpires(b);
     signer.Sign(true, "GET", da.GetString(), url.GetString(), base.ExtraFields, FormFields, "UNSIGNED-PAYLOAD", ScratchBuffer);
     BuildRequestUrl(url.GetString(), ScratchBuffer);
    }
    finally {
     this.FinishTransfer();
    }
    return ScratchBuffer.GetString();
   }
    /// <summary>
    /// Downloads object a, or one version of it, with optional If-Match and Range headers, then
    /// records the ETag and the served range.
    /// </summary>
    public void GetObject (string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var url = new TextBuilder();
    var range = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraFieldIfSet(this.GetVersionParam(), versionIdBuffer.GetString());
    AddFormFieldIfSet("If-Match", ifMatchBuffer.GetString());
    // An empty result from BuildRangeHeader leaves out the Range header.
    BuildRangeHeader(range);
    AddFormFieldIfSet("Range", range.GetString());
    try {
     // The download target is prepared before the request, and the finally block resets the
     // transfer state even when the request fails.
     CheckResumeDownload(true);
     StartDownload(true);
     this.SendText(url.GetString(), 1, "", false);
    }
    finally {
     base.ResetForNewTransfer();
    }
    // CompleteDownload runs only when the request returned normally; the ETag and Content-Range
    // are then read from the response headers.
    this.CompleteDownload(contentBuffer, true);
    etagBuffer.Assign(FindHeaderValue("ETag"));
    contentRangeBuffer.Assign(FindHeaderValue("Content-Range"));
    if (contentRangeBuffer.Length()>0) {
     // Keeps only the range part of the header, e.g. "bytes 0-99/200" becomes "0-99/200".
     var idx=contentRangeBuffer.IndexOf("bytes ");
     if (idx>=0) {
      contentRangeBuffer.RemoveStart(idx+6);
     }
    }
   }
    /// <summary>
    /// Fetches one object's headers, makes its entry the only item in ComposeObjects, and raises
    /// one object event plus one metadata event per user metadata header.
    /// </summary>
    public void GetObjectMetadata (string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var entry=this.CreateObjectInfoFromListing();
    this.FetchObjectHead(a, versionIdBuffer.GetString(), entry);
    this.ComposeObjects().Clear();
    this.ComposeObjects().Add(entry);
    // metadataItems is shared with uploads, so reading metadata replaces whatever AddMetadata had
    // queued.
    metadataItems.Clear();
    this.ReadMetadataHeaders();
    FireObjectListEntry(bucketBuffer.GetString(), entry.GetKey(), entry.GetETag(), entry.GetSize(), entry.GetLastModified(), entry.GetStorageClass(), entry.GetOwnerName(), entry.GetKey(), entry.GetVersionId(), entry.IsIsLatest(), entry.IsDeleteMarker());
    for (int i=0;i<metadataItems.Size();i++) {
     var meta=(ObjectMetadataItem)metadataItems.ItemAt(i);
     this.FireMetadataList(meta.GetName(), meta.GetValue());
    }
   }
    /// <summary>
    /// Downloads the torrent subresource of object a.
    /// </summary>
    public void GetTorrent (string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    try {
     SetExtraField("torrent", "");
     StartDownload(false);
     SendText(url.GetString(), 1, "");
    }
    finally {
     base.ResetForNewTransfer();
    }
    // Torrent content is copied into the buffer only when no output file or stream is set.
    if (base.LocalFile.GetLength()==0&&DownloadStream==null)
     WriteTransferData(contentBuffer);
   }
    /// <summary>
    /// Checks the provider's required settings, requests the bucket list from the service endpoint
    /// (a fixed host for provider 10), and replaces ObjectListing with the parsed buckets, raising
    /// one event per bucket.
    /// </summary>
    public void ConfigureServiceProvider () {
    // These are the checks BuildUrl makes, repeated because this request does not go through
    // BuildUrl.
    if (provider==255 && serviceUrlBuffer.Length()==0) {
     throw new ProviderException(202, "The URL config must be set when the custom service provider is selected.");
    }
    if (provider==8 && oracleNamespaceBuffer.Length()==0) {
     throw new ProviderException(202, "OracleNamespace must be set before any requests can be made.");
    }
    var host=new TextBuilder();
    if (provider==10) {
     host.Assign("service.cos.myqcloud.com");
    }
    else {
     host.Assign(this.GetServiceUrl());
    }
    SendText(host.GetString(), 1, "");
    this.ObjectListing().Clear();
    this.ParseBucketList();
   }
    /// <summary>
    /// Throws for provider 2, then runs ListItems with type 1, the multipart uploads listing.
    /// </summary>
    public void AbortUploads () {
    CheckProviderSupported(2);
    RequireBucket();
    ListItems(1);
   }
    /// <summary>
    /// Runs ListItems with type 0, the object listing.
    /// </summary>
    public void ListUploads () {
    RequireBucket();
    ListItems(0);
   }
    /// <summary>
    /// Fetches one page of parts, at most maxParts when it is above zero, raising FirePartList per
    /// part; partNumberMarkerBuffer is the starting marker and afterward holds the next page's
    /// marker or is empty at the end.
    /// </summary>
    public void ListParts (string a, string b) {
    CheckProviderSupported(2);
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    RequireNonEmpty(b, "UploadId must be specified when calling this method");
    ListPartsPage(a, b, maxParts, true, DefaultObjectList(), partNumberMarkerBuffer);
   }

    /// <summary>
    /// Runs ListItems with type 2, the version listing.
    /// </summary>
    public void ListVersions () {
    RequireBucket();
    ListItems(2);
   }
    /// <summary>
    /// Sends a request with method name a to object b, or to the bucket or service endpoint when b
    /// or the bucket is empty, with body c, then records ETag and Content-Range like GetObject.
    /// </summary>
    public void PutObjectRequest (string a, string b, string c) {
    int no;
    // An object name needs a bucket; with no bucket the request goes to the service endpoint
    // itself.
    if (bucketBuffer.Length()==0 && TextLength(b)>0)
     throw new ProviderException(202, "The Bucket property must be set if ObjectName is non-empty.");
    // ParseHttpMethod turns the name into a method code, and only codes 1, 2, 3, 5 and 6 are
    // allowed.
    no=base.ParseHttpMethod(a,1);
    switch (no) {
    case 1: case 3: case 2: case 5: case 6: break;
    default: throw new ProviderException(202, "HttpMethod must be GET, HEAD, POST, PUT, or DELETE.");
    }
    var url = new TextBuilder();
    try {
     if (bucketBuffer.Length()==0) {
      url.Assign(this.GetServiceUrl());
     }
     else {
      BuildObjectUrl(bucketBuffer.GetString(), b, url);
     }
     if (TextLength(b)>0) {
      SetExtraFieldIfSet(this.GetVersionParam(), versionIdBuffer.GetString());
     }
     AddFormFieldIfSet("Content-Disposition", contentDispositionBuffer.GetString());
     base.SetContentType(contentTypeBuffer.GetString());
     // An unsigned custom request sets skipSigning, and the finally block clears it so that later
     // requests are signed again.
     if (signCustomRequest) {
      // With signing on, includeContentMd5 enables the Content-MD5 header for this request only,
      // since FinishTransfer clears includePayloadMd5 afterward.
      if (includeContentMd5) includePayloadMd5 = true;
     } else skipSigning = true;
     StartDownload(true, -1, false);
     SendText(url.GetString(), no, c);
    }
    finally {
     skipSigning = false;
     this.FinishTransfer();
    }
    this.CompleteDownload(contentBuffer, true);
    etagBuffer.Assign(FindHeaderValue("ETag"));
    contentRangeBuffer.Assign(FindHeaderValue("Content-Range"));
    if (contentRangeBuffer.Length()>0) {
     var idx=contentRangeBuffer.IndexOf("bytes ");
     if (idx>=0) {
      contentRangeBuffer.RemoveStart(idx+6);
     }
    }
    if (base.IsXmlContent()) {
     var response = new TextBuilder();
     GetResponseText(response);
     this.WriteResponseLog(response);
    }
   }
    /// <summary>
    /// Starts a multipart upload with the content type, object headers, ACL and storage class, and
    /// returns the UploadId from the response, which is also kept in uploadIdBuffer;
    /// UploadMultipart uses it as the resume id.
    /// </summary>
    public string InitiateMultipartUpload (string a) {
    CheckProviderSupported(2);
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraField("uploads", "");
    base.SetContentType(contentTypeBuffer.GetString());
    AddObjectHeaders();
    if (sendObjectAcls && provider!=4) {
     AddAclHeader();
    }
    if (storageClassBuffer.Length()>0 && provider!=7) {
     AddFormField ("x-amz-storage-class", storageClassBuffer.GetString());
    }
    SendText(url.GetString(), 2, "");
    base.SetPath("/InitiateMultipartUploadResult/UploadId");
    uploadIdBuffer.Assign(GetText());
    return uploadIdBuffer.GetString();
   }
    /// <summary>
    /// Sends method code 5 with the acl subresource and the current ACL header to the bucket URL.
    /// </summary>
    public void GetBucketAcl () {
    RequireBucket();
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), "", url);
    SetExtraField("acl", "");
    AddAclHeader();
    SendText(url.GetString(), 5, "");
   }
    /// <summary>
    /// Sends the ACL header chosen by aclLevel for one object, or for one version of it when
    /// versionIdBuffer is set.
    /// </summary>
    public void SetObjectAcl (string a) {
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraFieldIfSet(this.GetVersionParam(), versionIdBuffer.GetString());
    SetExtraField("acl", "");
    AddAclHeader();
    SendText(url.GetString(), 5, "");
   }
    /// <summary>
    /// Sends the body as part b of upload c for object a, with Content-MD5 when includePartMd5 is
    /// set; it throws for provider 2.
    /// </summary>
    public void UploadPart (string a, int b, string c) {
    CheckProviderSupported(2);
    RequireBucket();
    RequireNonEmpty(a, "ObjectName must be specified when calling this method", true);
    RequireNonEmpty(c, "UploadId must be specified when calling this method");
    // Encrypted input is refused here, while UploadMultipart encrypts the whole input before
    // splitting it into parts.
    if (base.HasEncryptionInput()) throw new ProviderException(601, "Encryption is not supported for multipart uploads.");
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraField("partNumber", b);
    SetExtraField("uploadId", c);
    SendPayload(url.GetString(), 5, includePartMd5);
   }
   /// <summary>
   /// Default region per provider code; 255 gives an empty region, which leaves DetectSigningRegion
   /// to find one in the URL or throw.
   /// </summary>
   private string GetDefaultRegion() {
    switch (provider) {
    case 6: return "oss-cn-beijing";
    case 4: return "us-west-000";
    case 1: return "nyc3";
    case 2: case 7: return "us";
    case 5: return "cn-north-1";
    case 8: return "us-ashburn-1";
    case 10: return "ap-beijing";
    case 255: return "";
    case 3: case 9: default: 
     return "us-east-1";
    }
   }
    /// <summary>
    /// Used for error text; any code not listed reads as "AmazonS3".
    /// </summary>
    public static string GetProviderName (int a) {
    switch (a) {
    case 6: return "Alibaba";
    case 4: return "BackblazeB2";
    case 1: return "DigitalOcean";
    case 2: return "GoogleStorage";
    case 5: return "Huawei";
    case 7: return "IBM";
    case 9: return "Linode";
    case 8: return "Oracle";
    case 10: return "Tencent";
    case 255: return "Custom";
    default: return "AmazonS3";
    }
   }
   /// <summary>
   /// Host suffix per provider; UpdateServiceUrl appends it after the region and
   /// DetectSigningRegion cuts the region off in front of it. Provider 2's value is the whole host,
   /// since its prefix and region are left empty.
   /// </summary>
   private string GetProviderHostSuffix(int a) {
    switch (a) {
    case 6:
     return ".aliyuncs.com";
    case 4:
     return ".backblazeb2.com";
    case 1:
     return ".digitaloceanspaces.com";
    case 2:
     return "storage.googleapis.com";
    case 5:
     return ".myhuaweicloud.com";
    case 7: return ".cloud-object-storage.appdomain.cloud";
    case 9: return ".linodeobjects.com";
    case 8: return ".oraclecloud.com";
    case 3: return ".wasabisys.com";
    case 10: return ".myqcloud.com";
    case 255: return "";
    case 0: default:
     return ".amazonaws.com";
    }
   }
   /// <summary>
   /// Host label placed before the region; provider 8's starts with a dot because its namespace
   /// comes first.
   /// </summary>
   private string GetServicePrefix() {
    switch (provider) {
    case 0: case 3: case 4: case 7: return "s3.";
    case 5: return "obs.";
    case 8: return ".compat.objectstorage.";
    case 10: return "cos.";
    default: return "";
    }
   }
   private bool RequiresHttps() {
    return provider==1 || provider==4 || provider==8;
   }
   /// <summary>
   /// Providers whose default listing is the legacy marker-based API rather than list-type 2.
   /// </summary>
   private bool UsesLegacyListing() {
    return provider==6 || provider==1 || provider==2 || provider==5 || provider==10;
   }
   /// <summary>
   /// Throws error 601 when the current provider equals a, so callers pass the provider that cannot
   /// run the operation.
   /// </summary>
   private void CheckProviderSupported(int a) {
    if (provider==a) {
     var message=ScratchBuffer;
     message.SetFormat("This method is not supported by the %s provider.", GetProviderName(a));
     throw new ProviderException(601, ScratchBuffer.GetString());
    }
   }
   private bool UseBucketInHost() {
    // Alibaba always puts the bucket in the host, and Oracle never does, whatever the setting.
    return (useVirtualHosting || provider==6) && provider!=8;
   }
   private bool DefaultVirtualHosting() {
    // DigitalOcean, Google and Wasabi default to path-style URLs unless a custom URL template is
    // used.
    return useCustomUrlTemplate || !(provider==1 || provider==2 || provider==3);
   }
   private void AddAclHeader() {
    // A negative level or one of 6 and above means no x-amz-acl header is sent, which leaves the
    // provider's default ACL in place.
    if (aclLevel<0 || aclLevel>=6) return;
    switch (aclLevel) {
    case 1:
     AddFormField("x-amz-acl", "public-read");
     break;
    case 2:
     AddFormField("x-amz-acl", "public-read-write");
     break;
    case 3:
     AddFormField("x-amz-acl", "authenticated-read");
     break;
    // Header values for the ACL levels 1 to 5; level 0 and anything outside 0 to 5 falls through
    // to "private", though values below 0 or above 5 return earlier and send no header at all.
    case 4:
     AddFormField("x-amz-acl", "bucket-owner-read");
     break;
    case 5:
     AddFormField("x-amz-acl", "bucket-owner-full-control");
     break;
    default:
     AddFormField("x-amz-acl", "private");
     break;
    }
   }
   /// <summary>
   /// Queues Content-Disposition when set, one header per metadata item, and for provider 0 with
   /// server-side encryption on the AES256 header.
   /// </summary>
   private void AddObjectHeaders () {
    if (contentDispositionBuffer.Length()>0) {
     AddFormField("Content-Disposition", contentDispositionBuffer.GetString());
    }
    AddMetadataHeaders();
    if (useServerSideEncryption && provider==0) {
     AddFormField("x-amz-server-side-encryption", "AES256");
    }
   }
   /// <summary>
   /// Each item becomes one header, e.g. name "color" gives "x-amz-meta-color"; for provider 2 with
   /// project credentials, AddRequestHeaders renames it to x-goog-meta-color.
   /// </summary>
   private void AddMetadataHeaders () {
    var header=new TextBuilder();
    for(int i=0;i<metadataItems.Size();i++) {
     var item=(ObjectMetadataItem) metadataItems.ItemAt(i);
     header.Assign("x-amz-meta-");
     header.Append(item.GetName());
     AddFormField(header.GetString(), item.GetValue());
    }
   }
   /// <summary>
   /// Object URLs follow the transfer-acceleration flag, while callers that pass false to BuildUrl
   /// directly always use the normal endpoint.
   /// </summary>
   protected internal void BuildObjectUrl(string a, string b, TextBuilder c){
    BuildUrl(a, b, useTransferAcceleration, c);
   }
   /// <summary>
   /// Builds the URL for bucket a and object b into d, with the bucket in the host or as the first
   /// path segment; c asks for the accelerate host.
   /// </summary>
   private void BuildUrl(string a, string b, bool c, TextBuilder d){
    if (provider==255 && serviceUrlBuffer.Length()==0) {
     throw new ProviderException(202, "The URL config must be set when the custom service provider is selected.");
    }
    if (provider==8 && oracleNamespaceBuffer.Length()==0) {
     throw new ProviderException(202, "OracleNamespace must be set before any requests can be made.");
    }
    if (TextLength(a)==0) {
     throw new ProviderException(508, "Virtual hosting is enabled, but no bucket name provided!");
    }
    var serviceUrl = new TextBuilder();
    serviceUrl.Assign(this.GetServiceUrl());
    if (UseBucketInHost()) {
     var bucket=new TextBuilder();
     int pos=serviceUrl.IndexOf("://")+3;
     bucket.Append(a);
     bucket.AppendChar('.');
     // The accelerate host is used only for Amazon and only when the URL is for the configured
     // bucket; any other bucket keeps the normal endpoint.
     if (provider==0 && c && bucketBuffer.Length()>0 && bucketBuffer.EqualsText(a)) {
      bucket.ToLower();
      bucket.Append("s3-accelerate.amazonaws.com");
     }
     else {
      bucket.Append(serviceUrl.SubstringFrom(pos));
     }
     serviceUrl.KeepRange(0, pos);
     serviceUrl.Append(bucket.GetString());
    }
    else {
     // In path-style URLs the bucket becomes the first path segment, with exactly one slash before
     // it.
     if (!serviceUrl.EndsWith("/")) {
      serviceUrl.AppendChar('/');
     }
     serviceUrl.AppendEncoded(a);
    }
    if (!serviceUrl.EndsWith("/")) {
     serviceUrl.AppendChar('/');
    }
    d.Assign(serviceUrl.GetString());
    if (TextLength(b)>0) {
     // For these providers, or when slash encoding is off, "%2F" is turned back into "/" after
     // encoding so that object names keep their path separators.
     if (provider==5 || provider==10 || provider==1 || !encodeSlashInObjectName) {
      var url=new TextBuilder();
      url.AppendEncoded(b);
      url.Replace("%2F","/");
      d.AppendBytes(url.ToBytes());
     }
     else {
      d.AppendEncoded(b);
     }
    }
   }
   /// <summary>
   /// Recomputes the endpoint stored through SetServiceUrl; SetUrl, SetRegion, SetOracleNamespace
   /// and SetUseHttps call it. A non-empty template wins over the built-in host layout.
   /// </summary>
   private void UpdateServiceUrl () {
    var url=new TextBuilder();
    if (serviceUrlBuffer.Length()>0) {
     int pos=0;
     // With a custom template the scheme is replaced to follow useHttps; "%region%" is then
     // swapped for the current region.
     if (useCustomUrlTemplate) {
      pos=serviceUrlBuffer.IndexOf("://");
      if (pos>=0) pos+=3;
      url.Assign(useHttps ? "https://" : "http://");
     }
     // Without the template flag the whole template is kept, scheme included, so useHttps does not
     // change it.
     url.Append(serviceUrlBuffer.SubstringFrom(pos));
     url.Replace("%region%", regionBuffer.GetString());
     SetServiceUrl(url.GetString());
    }
    else {
     // Joins scheme, provider 8's namespace, service prefix, region (left out for provider 2) and
     // host suffix; provider 0 in "us-west-2" gives the host "s3." + "us-west-2" +
     // ".amazonaws.com".
     url.SetFormat("http%s://%s%s%s%s",
      useHttps ? "s" : "",
      provider==8 ? oracleNamespaceBuffer.GetString() : "",
      GetServicePrefix(),
      provider!=2 ? (regionBuffer.Length()>0 ? regionBuffer.GetString() : GetDefaultRegion()) : "",
      GetProviderHostSuffix(provider)
     );
     // Amazon China regions use a ".cn" domain, e.g. "s3.cn-north-1.amazonaws.com.cn".
     if (provider==0 && regionBuffer.StartsWith("cn-"))
      url.Append(".cn");
     SetServiceUrl(url.GetString());
    }
   }
   /// <summary>
   /// Sends method code 3 to object a, or to version b when it is set, and fills entry c from the
   /// response headers.
   /// </summary>
   private void FetchObjectHead (string a, string b, TEntry c) {
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraFieldIfSet(this.GetVersionParam(), b);
    SendText(url.GetString(), 3, "");
    this.FillEntryFromHeaders(a, b, c);
   }
   /// <summary>
   /// a is an algorithm id from GetAlgorithmName (7 is md5, 2 is sha256). The input is the first
   /// one present: buffer c, file path b, UploadStream, LocalFile, then contentBuffer.
   /// </summary>
   private void ComputeDigest(int a, string b, ByteBuffer c, bool d, TextBuilder e) {
    // Without base.L the hash is computed locally; with it, the digest context is used and the
    // stream position is put back afterward.
    if (!base.UsePlatformHash) {
     ComputeLocalDigest(a, b, c, d, e);
     return;
    }
    digestContext.Reset();
    digestContext.SetUsePlatformHash(base.UsePlatformHash);
    digestContext.Configure(a);
    digestContext.SetHexOutput(!d);
    // The stream stays open so it can be moved back and sent after hashing.
    digestContext.Configure("CloseInputStreamAfterProcessing=False");
    // len records the stream position only when UploadStream is the input, and SeekUploadStream
    // receives it after Compute.
    long len=-1;
    if (c!=null) {
     digestContext.SetInputData(c.ToArray());
    }
    else if (TextLength(b)>0) {
     digestContext.SetInputFile(b);
    }
    else if (UploadStream!=null) {
     len=base.GetUploadPosition();
     digestContext.SetInputStream(UploadStream);
    }
    else if (base.LocalFile.GetLength()>0) {
     digestContext.SetInputFile(base.GetLocalFilePath());
    }
    else {
     digestContext.SetInputData(contentBuffer.ToArray());
    }
    digestContext.Compute();
    SeekUploadStream(len);
    // d selects a base64-encoded digest, as Content-MD5 needs; otherwise a lower-case hex string,
    // as x-amz-content-sha256 needs.
    if (d) e.Assign(Codec.FromLatin1(Codec.Base64(digestContext.GetResult(), false))); else {
     e.SetBytes(digestContext.GetResult());
     e.ToLower();
    }
    digestContext.Reset();
   }
   /// <summary>
   /// Hashes with a cached HashAlgorithm in the same input order as ComputeDigest; file inputs are
   /// opened through EncryptStream and closed in finally, ignoring close errors.
   /// </summary>
   private void ComputeLocalDigest(int a, string b, ByteBuffer c, bool d, TextBuilder e) {
    try {
     // The hash object is reused only for the same algorithm and reset before use; a different id
     // makes a new one.
     if (!(hashAlgorithm != null && a==hashAlgorithmId)) {
      hashAlgorithm=RandomSource.CreateHash(GetAlgorithmName(a), 3);
      hashAlgorithmId=a;
     }
     else {
      hashAlgorithm.Initialize();
     }
    }
    catch (System.Security.Cryptography.CryptographicException ce) {
     // Failures to create the hash become a ProviderException carrying the crypto message.
     throw new ProviderException(ce.Message);
    }
    byte[] digest=null;
    TransferStream stream=null;
    try {
     if (c!=null) {
      digest=hashAlgorithm.ComputeHash(c.GetStorage(), 0, c.GetLength());
     }
     else if (b.Length>0) {
      stream=new EncryptStream(b);
      digest=hashAlgorithm.ComputeHash(stream);
     }
     else if (UploadStream!=null) {
      var offset=base.GetUploadPosition();
      digest=hashAlgorithm.ComputeHash(UploadStream);
      SeekUploadStream(offset);
     }
     else if (base.LocalFile.GetLength()>0) {
      stream=new EncryptStream(base.GetLocalFilePath());
      digest=hashAlgorithm.ComputeHash(stream);
     }
     else {
      digest=hashAlgorithm.ComputeHash(contentBuffer.GetStorage(), 0, contentBuffer.GetLength());
     }
    }
    catch (System.Exception e1) {
     throw new ProviderException(e1);
    }
    finally {
     if (stream!=null) {
      try {
       stream.Close();
      }
      catch(System.Exception) { }
     }
    }
    if (d) {
     e.Assign(Codec.FromLatin1(Codec.Base64(digest, false)));
    }
    else {
     e.Clear();
     e.SetHex(digest);
     e.ToLower();
    }
   }
   /// <summary>
   /// Maps algorithm ids to the names RandomSource.CreateHash takes; any other id throws.
   /// </summary>
   private string GetAlgorithmName(int a) {
    switch (a) {
    case 0: return "sha1";
    case 1: return "sha224";
    case 2: return "sha256";
    case 3: return "sha384";
    case 4: return "sha512";
    case 21: return "sha512/224";
    case 22: return "sha512/256";
    case 5: return "md2";
    case 6: return "md4";
    case 7: return "md5";
    case 8: return "ripemd160";
    case 9: return "md5sha1";
    case 10: return "hmacmd5";
    case 16: return "hmacripemd160";
    case 11: return "hmacsha1";
    case 12: return "hmacsha224";
    case 13: return "hmacsha256";
    case 14: return "hmacsha384";
    case 15: return "hmacsha512";
    case 17: return "sha3_224";
    case 18: return "sha3_256";
    case 19: return "sha3_384";
    case 20: return "sha3_512";
    }
    throw new ProviderException("Unsupported algorithm");
   }
   /// <summary>
   /// Resets the signer and gives it the access key, the GetSessionToken value (signingKeyBuffer)
   /// and service "s3". Providers 1 and 2 keep slashes in the signed path, provider 2 turns strict
   /// encoding off, and signingTime is passed as the fixed time.
   /// </summary>
   private void ConfigureSigner() {
    signer.ResetState();
    signer.SetCredentials(GetAccessKey(), GetSessionToken(), "s3");
    signer.SetKeepPathSlashes(provider==1 || provider==2);
    signer.SetStrictEncoding(provider!=2);
    signer.SetFixedTime(signingTime);
   }
   /// <summary>
   /// acl, versions and versioning are added for every provider; providers 7, 8, 3, 5, 6 and 10 add
   /// their own extra names.
   /// </summary>
   private void InitSubresources () {
    subresourceNames.RemoveAll();
    subresourceNames.Append("acl");
    subresourceNames.Append("versions");
    subresourceNames.Append("versioning");
    switch (provider) {
    case 7:
     subresourceNames.Append("extended");
     break;
    case 8:
     subresourceNames.Append("delete");
     subresourceNames.Append("location");
     subresourceNames.Append("restore");
     subresourceNames.Append("tagging");
     subresourceNames.Append("uploads");
     break;
    case 3:
     subresourceNames.Append("append");
     subresourceNames.Append("compliance");
     subresourceNames.Append("compose");
     break;
    case 5: case 6: case 10:
     subresourceNames.Append("location");
     break;
    }
   }
   /// <summary>
   /// True only for exactly four dot-separated labels of one to three digits each; empty labels are
   /// kept and fail IsNumeric, so "1..2.3" gives false.
   /// </summary>
   private bool IsIpAddress(string s) {
    var label=new LineReader();
    label.SetSkipEmpty(false);
    label.Load(s, ".");
    string item;
    if (!label.MoveNext()) return false;
    item=label.Current();
    if (!(IsNumeric(item) && TextLength(item)<=3)) return false;
    if (!label.MoveNext()) return false;
    item=label.Current();
    if (!(IsNumeric(item) && TextLength(item)<=3)) return false;
    if (!label.MoveNext()) return false;
    item=label.Current();
    if (!(IsNumeric(item) && TextLength(item)<=3)) return false;
    if (!label.MoveNext()) return false;
    item=label.Current();
    if (!(IsNumeric(item) && TextLength(item)<=3)) return false;
    if (label.MoveNext()) return false;
    return true;
   }
   /// <summary>
   /// An empty string is not numeric, and only the ASCII digits 0 to 9 count.
   /// </summary>
   private bool IsNumeric (string s) {
    if (TextLength(s)==0) return false;
    for(int i=0;i<TextLength(s);i++) {
     char c=s[i];
     if (!(c>='0' && c<='9')) return false;
    }
    return true;
   }
    /// <summary>
    /// Sends one listing request of type a (0 objects, 1 multipart uploads, 2 versions) with
    /// delimiter, prefix and page limit. Entries go to ComposeObjects with events, and the
    /// next-page marker goes to markerBuffer or versionMarkerBuffer, which is cleared when the
    /// result is not truncated.
    /// </summary>
    private void ListItems (int a) {
    var url=new TextBuilder();
    // The stored marker is sent only when the same kind of listing is repeated; switching list
    // type starts again from the first page.
    bool doSimple = lastListType==a && (
     (a==2 && versionMarkerBuffer.Length()>0) ||
     markerBuffer.Length()>0 );
    BuildObjectUrl(bucketBuffer.GetString(), "", url);
    SetExtraFieldIfSet("delimiter", prefixBuffer.GetString());
    SetExtraFieldIfSet("prefix", listPrefixBuffer.GetString());
    StringList temp;
    TEntry item;
    switch (a) {
     case 0:
     if (doSimple) {
      // The legacy API pages with marker, and list-type 2 with continuation-token.
      SetExtraField(useLegacyListObjectsApi ? "marker" : "continuation-token", markerBuffer.GetString());
     }
     if (!useLegacyListObjectsApi) {
      // fetch-owner=true asks list-type 2 for owner data, which FillListEntry reads when present.
      SetExtraField("fetch-owner", "true");
      SetExtraField("list-type", 2);
     }
     SetExtraFieldIf(maxObjects>0, "max-keys", maxObjects);
     break;
    case 1:
     if (doSimple) {
      temp=new StringList();
      // If the marker holds no separator, the whole value is sent as the key marker alone.
      SplitList(markerBuffer.GetString(), "<#[|]#>", temp);
      if (temp.Size()>1) {
       SetExtraField("key-marker", temp.ItemAt(0));
       SetExtraField("upload-id-marker", temp.ItemAt(1));
      }
      else {
       SetExtraField("key-marker", markerBuffer.GetString());
      }
     }
     // Upload listings limit pages with max-uploads, objects and versions with max-keys.
     SetExtraFieldIf(maxObjects>0, "max-uploads", maxObjects);
     SetExtraField("uploads", "");
     break;
    case 2:
     if (doSimple) {
      temp=new StringList();
      SplitList(versionMarkerBuffer.GetString(), "<#[|]#>", temp);
      if (temp.Size()>1) {
       // Google Storage uses marker and generation-marker for version paging, where the other
       // providers use key-marker and version-id-marker.
       SetExtraField(provider!=2 ? "key-marker" : "marker", temp.ItemAt(0));
       SetExtraField(provider!=2 ? "version-id-marker" : "generation-marker", temp.ItemAt(1));
      }
      else {
       SetExtraField(provider!=2 ? "key-marker" : "marker", versionMarkerBuffer.GetString());
      }
     }
     SetExtraFieldIf(maxObjects>0, "max-keys", maxObjects);
     SetExtraField("versions", "");
     break;
    }
    SendText(url.GetString(), 1, "");
    // Entries from the previous page are kept only for a continued listing of the same type, so
    // repeated calls add up the results instead of replacing them.
    if (!(base.AccumulatePages && lastListType==a && doSimple)) {
     this.ComposeObjects().Clear();
    }
    switch (a) {
    case 0:
     // The prefix list is emptied on each object page while StorePrefixList is on, so it holds the
     // latest page's prefixes.
     if (storePrefixList) prefixList.RemoveAll();
     ParseListResult("/ListBucketResult", true);
     if (TryMoveTo("/ListBucketResult/IsTruncated") && IsTrueValue()) {
      // The legacy API may leave out NextMarker, and in that case the last key returned becomes
      // the marker for the next page.
      if (useLegacyListObjectsApi) {
       if (TryMoveTo("/ListBucketResult/NextMarker")) {
        markerBuffer.Assign(GetText());
       }
       else {
        if (this.ComposeObjects().Size()>0) {
         item=(TEntry) this.ComposeObjects().ItemAt(this.ComposeObjects().Size()-1);
         markerBuffer.Assign(item.GetKey());
        }
        else
         markerBuffer.Clear();
       }
      }
      else {
       base.SetPath("/ListBucketResult/NextContinuationToken");
       markerBuffer.Assign(GetText());
      }
     }
     else
      markerBuffer.Clear();
     break;
    case 1:
     ParseListResult("/ListMultipartUploadsResult", false);
     if (TryMoveTo("/ListMultipartUploadsResult/IsTruncated") && IsTrueValue()) {
      base.SetPath("/ListMultipartUploadsResult/NextKeyMarker");
      markerBuffer.Assign(GetText());
      // Key marker and upload id marker are kept in one string, split by the "<#[|]#>" separator;
      // the next call splits them back apart.
      markerBuffer.Append("<#[|]#>");
      base.SetPath("/ListMultipartUploadsResult/NextUploadIdMarker");
      markerBuffer.Append(GetText());
     }
     else
      markerBuffer.Clear();
     break;
    case 2:
     // Provider 2 returns versions inside a ListBucketResult with NextMarker and
     // NextGenerationMarker.
     ParseListResult(provider!=2 ? "/ListVersionsResult" : "/ListBucketResult", true);
     if (TryMoveTo(provider!=2 ? "/ListVersionsResult/IsTruncated" : "/ListBucketResult/IsTruncated")
      && IsTrueValue()) {
      base.SetPath(provider!=2 ? "/ListVersionsResult/NextKeyMarker" : "/ListBucketResult/NextMarker");
      versionMarkerBuffer.Assign(GetText());
      versionMarkerBuffer.Append("<#[|]#>");
      base.SetPath(provider!=2 ? "/ListVersionsResult/NextVersionIdMarker" : "/ListBucketResult/NextGenerationMarker");
      versionMarkerBuffer.Append(GetText());
     }
     else
      versionMarkerBuffer.Clear();
     break;
    }
    // Recorded last, so a failed request leaves the previous type in place.
    lastListType = a;
   }
   /// <summary>
   /// Fetches one page of parts for upload b of object a into e, at most c parts when c is above
   /// zero, after marker f; d decides whether part events fire.
   /// </summary>
   private void ListPartsPage (string a, string b, int c, bool d, EntryList e, TextBuilder f) {
    var url = new TextBuilder();
    BuildObjectUrl(bucketBuffer.GetString(), a, url);
    SetExtraField("uploadId", b);
    SetExtraFieldIf(c>0, "max-parts", c);
    SetExtraFieldIfSet("part-number-marker", f.GetString());
    SendText(url.GetString(), 1, "");
    if (f.Length()==0) {
     e.Clear();
    }
    // ParseParts is run on every page, and the list is cleared only when the marker is empty, so
    // pages add up in order across calls.
    this.ParseParts(e, d);
    // The marker is cleared whenever the result is not truncated or carries no next marker, which
    // ends the do-while loops that page through parts.
    if (!TryMoveTo("/ListPartsResult/IsTruncated") || !IsTrueValue() ||
     !TryReadValue("/ListPartsResult/NextPartNumberMarker", f)
    ) {
     f.Clear();
    }
   }
   /// <summary>
   /// Loads profile a from the profileDirBuffer directory through the signer. A profile access key
   /// replaces the access key and its secret key goes to SetSessionToken (signingKeyBuffer); a
   /// profile session token goes to sessionTokenBuffer and a profile region to SetRegion.
   /// </summary>
   private void LoadProfile(string a) {
    signer.LoadProfile(a, profileDirBuffer.GetString());
    // Profile credentials count as loaded only when the profile gives an access key; this decides
    // whether EC2 instance credentials are used instead.
    profileCredentialsLoaded = TextLength(signer.GetProfileAccessKey())>0;
    if (profileCredentialsLoaded) {
     SetAccessKey(signer.GetProfileAccessKey());
     SetSessionToken(signer.GetProfileSecretKey());
     if (TextLength(signer.GetSessionToken())>0) {
      sessionTokenBuffer.Assign(signer.GetSessionToken());
     }
    }
    if (TextLength(signer.GetRegion())>0) {
     SetRegion(signer.GetRegion());
    }
   }
   /// <summary>
   /// Reads temporary credentials from the EC2 instance metadata service in two GETs: the first
   /// returns the role name, which is appended to the same path for the second, whose JSON holds
   /// the keys. Proxy and firewall settings are applied only when useFirewallForEc2Credentials is
   /// on.
   /// </summary>
   private void LoadInstanceCredentials () {
    var url=new TextBuilder();
    HttpTransport http=new HttpTransport(null, this);
    JsonPathReader json=new JsonPathReader(null, this);
    if (useFirewallForEc2Credentials) {
     http.SetProxy(this.GetProxy());
     http.SetFirewall(this.GetFirewall());
    }
    try {
     json.SetOption(true);
     json.SetOption(3);
     url.Assign("http://169.254.169.254/latest/meta-data/iam/security-credentials/");
     http.Get(url.GetString());
     url.AppendBytes(http.GetResponseBody());
     http.Get(url.GetString());
     // The second response replaces the URL text and is parsed as JSON.
     url.SetBytes(http.GetResponseBody());
     json.Parse(url.GetString());
     json.SetXPath("/json/AccessKeyId");
     SetAccessKey(json.GetValue());
     json.SetXPath("/json/SecretAccessKey");
     // The secret key goes to signingKeyBuffer through SetSessionToken, and Token goes to
     // sessionTokenBuffer, which AddRequestHeaders sends as x-amz-security-token.
     SetSessionToken(json.GetValue());
     json.SetXPath("/json/Token");
     sessionTokenBuffer.Assign(json.GetValue());
    }
    catch (System.Exception) {
     throw new ProviderException(202, "Failed to retrieve temporary security credentials from EC2 instance.");
    }
   }
   /// <summary>
   /// Builds one bucket object per Buckets child, all with the owner id and display name read once
   /// from the result root, and raises FireBucketList for each.
   /// </summary>
   private void ParseBucketList () {
    var owner=TryMoveTo("/ListAllMyBucketsResult/Owner/ID") ? GetText() : "";
    var dispName=TryMoveTo("/ListAllMyBucketsResult/Owner/DisplayName") ? GetText() : "";
    var ctx=new TextBuilder();
    base.SetPath("/ListAllMyBucketsResult/Buckets");
    // Children are counted from 1; ThrowIfInterrupted after each bucket lets a cancel stop the
    // loop, keeping the buckets already added.
    for(int i=1, l=GetChildCount();i<=l;i++) {
     TBucket item=CreateObjectInfo();
     ctx.SetFormat("/ListAllMyBucketsResult/Buckets/[%d]", i);
     FillBucket(ctx.GetString(), owner, dispName, item);
     this.ObjectListing().Add(item);
     this.FireBucketList(item.GetName(), item.GetCreationDate(), item.GetOwnerName(), item.GetOwnerId());
     base.ThrowIfInterrupted();
    }
   }
   /// <summary>
   /// A missing CreationDate or Name leaves that field as the factory created it.
   /// </summary>
   private void FillBucket(string a, string b, string c, TBucket d){
    if (TryMoveToJoined(a, "/CreationDate")) {
     d.SetCreationDate(GetText());
    }
    if (TryMoveToJoined(a, "/Name")) {
     d.SetName(GetText());
    }
    d.SetOwnerName(c);
    d.SetOwnerId(b);
   }
   private void ReadMetadataHeaders() {
    var ctx = GetResponseHeaderList();
    for(int i=0;i<ctx.Size();i++) {
     var pair=(KeyValueItem) ctx.ItemAt(i);
     var key = pair.GetKey();
     // Only x-amz-meta- and x-goog-meta- response headers are collected as user metadata.
     if (ComparePrefix("x-amz-meta-", key, 11)==0 || ComparePrefix("x-goog-meta-", key, 12)==0) {
      // The full header name, prefix included, becomes the metadata name, e.g. "x-amz-meta-color".
      AddMetadata(key, pair.GetValue());
     }
    }
   }
   /// <summary>
   /// Walks the children of result root a; children with a Key become entries with events, and with
   /// b set CommonPrefixes children raise prefix events.
   /// </summary>
   private void ParseListResult(string a, bool b) {
    var url=new TextBuilder();
    base.SetPath(a);
    for(int idx=1, l=GetChildCount();idx<=l;idx++) {
     url.SetFormat("%s/[%d]", a, idx);
     base.SetPath(url.GetString());
     // Each prefix goes through RenameFile to FirePrefixList and, when storePrefixList is on, into
     // prefixList.
     if (MoveToJoinedPath(url.GetString(), "/Key")) {
      TEntry entry=CreateObjectInfoFromListing();
      FillListEntry(url.GetString(), entry);
      this.ComposeObjects().Add(entry);
      FireObjectListEntry(bucketBuffer.GetString(), entry.GetKey(), entry.GetETag(), entry.GetSize(), entry.GetLastModified(), entry.GetStorageClass(), entry.GetOwnerName(), entry.GetKey(), entry.GetVersionId(), entry.IsIsLatest(), entry.IsDeleteMarker());
      base.ThrowIfInterrupted();
     }
     else if (b && CompareStrings("CommonPrefixes", GetName())==0) {
      for(int kdx=GetChildCount(), pdx=1;pdx<=kdx;pdx++) {
       this.SetIndexed(url.GetString(), pdx);
       RenameFile(bucketBuffer.GetString(), GetText());
       if (storePrefixList) prefixList.Append(GetText());
      }
     }
    }
   }
   /// <summary>
   /// Fills entry b from the node at path a, deciding first whether it carries version data and
   /// whether it is a delete marker.
   /// </summary>
   private void FillListEntry(string a, TEntry b) {
    base.SetPath(a);
    // A Version node always carries version data; for other nodes the x-amz-version-id response
    // header is the fallback and also switches version handling on.
    var doVersion = CompareStrings("Version", GetName())==0;
    var version = "";
    if (!doVersion) {
     version=FindHeaderValue("x-amz-version-id");
     if (TextLength(version)>0) doVersion = true;
    }
    bool notDeleted;
    // An entry is marked deleted when it carries no version data and is not a DeleteMarker, or
    // when it has a non-empty DeletedTime.
    if (doVersion || CompareStrings("DeleteMarker", GetName())!=0) {
     if (doVersion && TryMoveToJoined(a, "/DeletedTime")) {
      notDeleted = TextLength(GetText())<=0;
     }
     else {
      notDeleted = true;
     }
    }
    else {
     notDeleted = false;
    }
    // Delete markers always get version handling, so their IsLatest and version id are read too.
    if (!notDeleted) {
     doVersion = true;
     b.SetDeleteMarker(true);
    }
    if (TryMoveToJoined(a, "/ETag")) {
     b.SetETag(GetText());
    }
    if (TryMoveToJoined(a, "/LastModified")) {
     b.SetLastModified(GetText());
    }
    if (TryMoveToJoined(a, "/Key")) {
     b.SetKey(GetText());
    }
    if (TryMoveToJoined(a, "/Owner/DisplayName")) {
     b.SetOwnerName(GetText());
    }
    if (TryMoveToJoined(a, "/Owner/ID")) {
     b.SetOwnerId(GetText());
    }
    if (TryMoveToJoined(a, "/Size")) {
     b.SetSize(GetLongSize());
    }
    if (TryMoveToJoined(a, "/StorageClass")) {
     b.SetStorageClass(GetText());
    }
    if (TryMoveToJoined(a, "/UploadId")) {
     b.SetUploadId(GetText());
    }
    if (doVersion) {
     if (TryMoveToJoined(a, "/IsLatest")) {
      b.SetIsLatest(IsTrueValue());
     }
     // Provider 2 keeps the version in Generation, the others in VersionId.
     if (TryMoveToJoined(a, provider==2 ? "/Generation" : "/VersionId")) {
      b.SetVersionId(GetText());
     }
     // When the XML has no version id, the x-amz-version-id response header is used instead.
     if (TextLength(b.GetVersionId())==0) {
      b.SetVersionId(version);
     }
    }
   }
   /// <summary>
   /// Fills entry c for object a from response headers; an explicit version b wins over the
   /// x-amz-version-id header, and Content-Length gives the size.
   /// </summary>
   private void FillEntryFromHeaders(string a, string b, TEntry c){
    // x-amz-delete-marker counts only when it equals "true", ignoring case.
    c.SetDeleteMarker(CompareIgnoreCase("true", FindHeaderValue("x-amz-delete-marker"))==0);
    c.SetETag(FindHeaderValue("ETag"));
    c.SetLastModified(FindHeaderValue("Last-Modified"));
    c.SetKey(a);
    c.SetSize(base.ParseLong(FindHeaderValue("Content-Length")));
    c.SetStorageClass(FindHeaderValue(provider==2 ? "x-goog-storage-class" : "x-amz-storage-class"));
    c.SetVersionId(TextLength(b)!=0 ? b : FindHeaderValue("x-amz-version-id"));
    // An object with no storage-class header is reported as STANDARD.
    if (TextLength(c.GetStorageClass())==0) {
     c.SetStorageClass("STANDARD");
    }
   }
   /// <summary>
   /// Adds each Part child of ListPartsResult to a, with key and owner read once from the result
   /// root; other children are skipped.
   /// </summary>
   private void ParseParts(EntryList a, bool b) {
    // owner here holds the upload's Key, which FillPart stores as each part's key.
    var owner=TryMoveTo("/ListPartsResult/Key") ? GetText() : "";
    var id=TryMoveTo("/ListPartsResult/Owner/ID") ? GetText() : "";
    var dispName=TryMoveTo("/ListPartsResult/Owner/DisplayName") ? GetText() : "";
    var ctx=new TextBuilder();
    base.SetPath("/ListPartsResult");
    for(int idx=1, l=GetChildCount();idx<=l;idx++) {
     ctx.SetFormat("/ListPartsResult/[%d]", idx);
     base.SetPath(ctx.GetString());
     if (CompareStrings("Part", GetName())!=0) {
      continue;
     }
     TPart p=CreatePartInfo();
     FillPart(ctx.GetString(), owner, id, dispName, p);
     a.Add(p);
     if (b) FirePartList(p.GetPartNumber(), p.GetKey(), p.GetLastModified(), p.GetSize(), p.GetETag(), p.GetETag(), p.GetOwnerName());
    }
   }
   /// <summary>
   /// b is the key, c the owner id and d the owner name, in the order ParseParts passes them.
   /// </summary>
   private void FillPart(string a, string b, string c, string d, TPart e) {
    if (TryMoveToJoined(a, "/ETag")) {
     e.SetETag(GetText());
    }
    if (TryMoveToJoined(a, "/LastModified")) {
     e.SetLastModified(GetText());
    }
    e.SetKey(b);
    e.SetOwnerName(d);
    e.SetOwnerId(c);
    if (TryMoveToJoined(a, "/PartNumber")) {
     e.SetPartNumber(CountNodes());
    }
    if (TryMoveToJoined(a, "/Size")) {
     e.SetSize(GetLongSize());
    }
   }
   /// <summary>
   /// Starts a multipart upload unless a resume id is set, sends the remaining bytes part by part,
   /// then completes it and clears the resume state. keepRequestState stops part requests from
   /// resetting the shared transfer, and a temporary encrypted store is deleted in finally.
   /// </summary>
   private void UploadMultipart(string a, long b) {
    var id = new TextBuilder();
    bool mustAbort = false;
    try {
     keepRequestState = true;
     base.ResetForNewTransfer();
     // An empty resume id starts a new multipart upload at part 1; a non-empty one, from
     // SetResumableUploadState, carries on the existing upload from resumePartNumber.
     if (resumeUploadIdBuffer.Length()==0) {
      resumeUploadIdBuffer.Assign(InitiateMultipartUpload(a));
      resumePartNumber = 1;
     }
     // bej counts the bytes already sent in earlier parts, so a resumed upload only sends the
     // rest; when every byte has gone it goes straight to completion.
     if (StartByte<b) {
      // Encrypted input is written to a temporary store first, and its size replaces b so the
      // parts cover the encrypted bytes.
      if ((b>0 || UploadStream!=null) && base.HasEncryptionInput()) {
       LoadTempFileText(id);
       ProcessEncryption(id.GetString(), true, contentBuffer, UploadStream);
       mustAbort = true;
       b=GetRemoteFileSize(id.GetString());
      }
      // partObjectNameBuffer gives OnFragmentWritten the object name for each part URL, and
      // finally clears it.
      partObjectNameBuffer.Assign(a);
      UploadFragments(b, contentBuffer, id.GetString());
     }
     // The counters are cleared only after completion succeeds, so if an exception is thrown,
     // GetResumableUploadState still returns a state that can resume the upload.
     CompleteUpload(a, resumeUploadIdBuffer.GetString());
     StartByte = 0;
     resumePartNumber = 0;
     resumeUploadIdBuffer.Clear();
    }
    finally {
     keepRequestState = false;
     partObjectNameBuffer.Clear();
     if (mustAbort) DeleteLocalFile(id.GetString());
     this.FinishTransfer();
    }
   }
   /// <summary>
   /// Sends an upload to URL a with method code b: Content-MD5 when c is set, a precomputed SHA-256
   /// payload hash, and contentBuffer as the body when TryReadLocalFile reports data, otherwise an
   /// empty body.
   /// </summary>
   protected internal void SendPayload (string a, int b, bool c) {
    base.CheckLocalFileReadable();
    var id = new TextBuilder();
    bool mustAbort = false;
    var l = GetRemainingUploadLength(contentBuffer);
    // For encrypted content the payload is written to a temporary store first, so its length and
    // hashes match the bytes actually sent; the store is dropped in finally.
    if ((l>0 || UploadStream!=null) && base.HasEncryptionInput()) {
     LoadTempFileText(id);
     ProcessEncryption (id.GetString(), true, contentBuffer, UploadStream);
     mustAbort = true;
     l = GetRemoteFileSize(id.GetString());
    }
    try {
     BeginProgress(l);
     if (c) {
      var s = new TextBuilder();
      // Algorithm 7 is md5, encoded as base64 for the Content-MD5 header.
      ComputeDigest(7, id.GetString(), null, true, s);
      AddFormField("Content-MD5", s.GetString());
     }
     // The SHA-256 payload hash is computed before sending because signing needs it;
     // AddContentHashHeaders computes it only when it is still empty.
     ComputeDigest(2, id.GetString(), null, false, payloadHashBuffer);
     var hasData = TryReadLocalFile(id.GetString());
     if (hasData) {
      SendData(a, b, contentBuffer.GetStorage(), contentBuffer.GetLength(), true);
     }
     else {
      SendText(a, b, "");
     }
    }
    finally {
     base.EndProgressScope();
     if (mustAbort) DeleteLocalFile(id.GetString());
     keepRequestState = false;
     this.FinishTransfer();
    }
   }
   /// <summary>
   /// Throws error 604 when no bucket is set; bucket and object operations call it before building
   /// a URL.
   /// </summary>
   protected internal void RequireBucket() {
    if (bucketBuffer.Length()==0)
     throw new ProviderException(604, "Bucket must be set before attempting this action.");
   }
   /// <summary>
   /// Called once per fragment during a multipart upload; it sends the buffer as the current part
   /// number, then moves on the byte count and the part number so the next fragment becomes the
   /// next part.
   /// </summary>
   protected internal override void OnFragmentWritten(ByteBuffer a, long b) {
    try {
     var url = new TextBuilder();
     BuildObjectUrl(bucketBuffer.GetString(), partObjectNameBuffer.GetString(), url);
     // The part number comes from resumePartNumber, so numbering continues from the resume state.
     SetExtraField("partNumber", resumePartNumber);
     SetExtraField("uploadId", resumeUploadIdBuffer.GetString());
     // Each part gets Content-MD5 when includeObjectMd5 is set.
     if (includeObjectMd5) {
      var s = new TextBuilder();
      ComputeDigest(7, "", a, true, s);
      AddFormField("Content-MD5", s.GetString());
     }
     ComputeDigest(2, "", a, false, payloadHashBuffer);
     SendData(url.GetString(), 5, a.ToArray(), a.GetLength(), true);
     // Both counters advance only after the part request returns, so a failed part is not counted
     // and gets resent on resume.
     StartByte += a.GetLength();
     resumePartNumber++;
    }
    finally {
     this.FinishTransfer();
    }
   }
   /// <summary>
   /// Provider 2 names the version query parameter generation, the others versionId.
   /// </summary>
   private string GetVersionParam() {
    return provider!=2 ? "versionId" : "generation";
   }
   /// <summary>
   /// Copies queued pairs into ExtraFields before a request; with a set, names already present are
   /// left as they are.
   /// </summary>
   private void AddQueryParams(bool a) {
    for(int i=0;i<queryParams.Size();i++) {
     HeaderEntry pair=(HeaderEntry) queryParams.ItemAt(i);
     // For presigned URLs, query parameters already added are not added twice.
     if (a && ContainsEntry(base.ExtraFields, pair.GetName())) continue;
     SetExtraField (pair.GetName(), pair.GetValue());
    }
   }
   /// <summary>
   /// Writes URL a into b with a query string rebuilt from ExtraFields. A query already in a is
   /// split into ExtraFields first, e.g. "?x=1&amp;y" gives x=1 and y with an empty value, then all
   /// fields are written again in list order.
   /// </summary>
   private void BuildRequestUrl (string a, TextBuilder b) {
    b.Assign(a);
    b.Trim();
    int pos=b.IndexOf('?');
    if (pos>-1) {
     var e1=new StringList();
     SplitList(b.SubstringFrom(pos+1), "&", e1);
     b.KeepRange(0, pos);
     var item=new TextBuilder();
     var data=new TextBuilder();
     for(int j=0;j<e1.Size();j++) {
      item.Assign(e1.ItemAt(j));
      int k=item.IndexOf('=');
      // "key" and "key=" get an empty value; "=value" with no key is dropped.
      if (k<0 || k>=(item.Length()-1)) {
       data.Clear();
      }
      else if (k>0) {
       data.Assign(item.SubstringFrom(k+1));
       item.KeepRange(0, k);
      }
      else
       continue;
      SetExtraField(item.GetString(), data.GetString());
     }
    }

    // DigitalOcean upload ids are sent with "~" unescaped so the query string matches the one that
    // was signed.
    if (provider==1) {
     int i=IndexOfEntry(base.ExtraFields, "uploadId");
     if (i>-1) {
      var field=(HeaderEntry) base.ExtraFields.ItemAt(i);
      var n=new TextBuilder();
      n.Assign(field.GetValue());
      n.Replace("%7E","~");
      field.SetValue(n.GetString());
     }
    }

    // The first field gets '?', the rest '&', with names and values URL-encoded.
    for(int i=0;i<base.ExtraFields.Size();i++) {
     var field=(HeaderEntry) base.ExtraFields.ItemAt(i);
     b.AppendChar ( i>0 ? '&' : '?' );
     b.AppendEncoded(field.GetName());
     // Subresource names such as "acl" are written without "=value".
     if(subresourceNames.IndexOf(field.GetName())<0) {
      b.AppendChar('=');
      b.AppendEncoded(field.GetValue());
     }
    }
   }
   /// <summary>
   /// Adds Content-MD5 over the first b bytes of a when includePayloadMd5 is set, and always adds
   /// x-amz-content-sha256.
   /// </summary>
   private void AddContentHashHeaders (byte[] a, int b) {
    if (includePayloadMd5) {
     var stream=new ByteBuffer();
     stream.Set(a, b);
     ComputeDigest(7, "", stream, true, ScratchBuffer);
     AddFormField("Content-MD5", ScratchBuffer.GetString());
    }
    // FinishTransfer empties payloadHashBuffer after each request, so each request either reuses a hash
    // computed earlier or hashes its own body here.
    if (payloadHashBuffer.Length()==0) {
     var payload = new TextBuilder();
     payload.SetBytes(a, b);
     SignatureBuilder.HashSha256Hex(payload, payloadHashBuffer);
    }
    AddFormField("x-amz-content-sha256", payloadHashBuffer.GetString());
   }
   /// <summary>
   /// Adds credentials and headers for every request: reloads the named profile, fetches EC2
   /// credentials when set up, adds token headers, parses the extraHeadersBuffer lines, and renames
   /// x-amz- headers for provider 2 project credentials.
   /// </summary>
   private void AddRequestHeaders () {
    var v = new TextBuilder();
    if (this.profileBuffer.Length()>0) {
     LoadProfile(profileBuffer.GetString());
    }
    // EC2 instance credentials are used only for Amazon and only when no profile supplied
    // credentials.
    if (useEc2RoleCredentials && provider==0 && !profileCredentialsLoaded) {
     LoadInstanceCredentials();
    }
    // x-amz-s3-version is added to every request.
    AddFormField("x-amz-s3-version", "2009-02-01");
    if (userTokenBuffer.Length()>0 && provider==0) {
     v.SetFormat("{UserToken}%s", userTokenBuffer.GetString());
     AddFormField("x-amz-security-token", v.GetString());
    }
    if (productTokenBuffer.Length()>0 && provider==0) {
     v.SetFormat("{ProductToken}%s", productTokenBuffer.GetString());
     AddFormField("x-amz-security-token", v.GetString());
    }
    // A session token replaces any user or product token header set above, because t is called for
    // the same header name again.
    if (sessionTokenBuffer.Length()>0 && provider!=2) {
     AddFormField("x-amz-security-token", sessionTokenBuffer.GetString());
    }
    var lines = new LineReader();
    HeaderEntry item = null;
    lines.Load(extraHeadersBuffer.GetString(), "\r\n");
    lines.SetSkipEmpty(true);
    // A line without a colon is a folded continuation of the previous header and is joined with a
    // space.
    while (lines.MoveNext()) {
     v.Assign(lines.Current());
     int pos=v.IndexOf(':');
     if (pos>=0) {
      item=new HeaderEntry();
      // The text before the colon becomes the name and the trimmed text after it the value, e.g.
      // "X-Tag: a" gives X-Tag with value "a".
      item.SetNameFromPrefix(v.GetString(), pos);
      v.RemoveStart(pos+1);
      v.Trim();
      item.SetValue(v.GetString());
      this.FormFields.Add(item);
     }
     else if (item!=null) {
      v.Trim();
      item.AppendValue(" ");
      item.AppendValue(v.GetString());
     }
    }
    // For Google Storage with HMAC project credentials, x-amz- headers are renamed to x-goog-.
    if(provider==2 && secretKeyBuffer.Length()>0 && projectIdBuffer.Length()>0) {
     for(int i=0;i<this.FormFields.Size();i++) {
      item=(HeaderEntry) this.FormFields.ItemAt(i);
      item.ReplaceNamePrefix("x-amz-", "x-goog-");
     }
    }
   }
   /// <summary>
   /// Finds the signing region for URL a and writes it to b: the configured region when
   /// auto-detection is off, the configured region for provider 2 and region templates, fixed
   /// regions for global hosts, otherwise the region parsed from the host, then the configured or
   /// default region.
   /// </summary>
   private void DetectSigningRegion (string a, TextBuilder b) {
    TextBuilder h;
    int pos;
    // With auto-detection off, a configured region is used directly; an empty region still falls
    // through to detection.
    if (!autoDetectSigningRegion && regionBuffer.Length()>0) {
     b.Assign(regionBuffer.GetString());
     return;
    }
    h=new TextBuilder();
    // When the region is set in the URL template, or the provider is Google Storage, the
    // configured region is signed as is instead of being parsed from the host.
    if (provider==2 || (provider==255 && serviceUrlBuffer.Contains("%region%"))) {
     b.Assign(regionBuffer.GetString());
     return;
    }
    // Only the text after the scheme is inspected, in lower case.
    h.Assign(a);
    h.ToLower();
    pos=h.IndexOf("://");
    if (pos>=0) {
     h.RemoveStart(pos+3);
    }
    b.Clear();
    // Accelerate and global hosts carry no region, so the configured region or the provider
    // default is used.
    if (h.Contains("s3-accelerate.amazonaws.com")) {
     b.Assign(regionBuffer.Length()>0 ? regionBuffer.GetString() : "us-east-1");
    }
    else if (h.Contains("s3.amazonaws.com")||h.Contains("s3.wasabisys.com")) {
     b.Assign(GetDefaultRegion());
    }
    else {
     // The bucket label is cut off the front only when it is followed by a dot, so a bucket name
     // that appears elsewhere in the host is left alone.
     if (UseBucketInHost() && bucketBuffer.Length()>0 && (pos=h.IndexOf(bucketBuffer.GetString()))>=0 && h.CharAt(pos+bucketBuffer.Length())=='.') {
      h.RemoveStart(pos+bucketBuffer.Length()+1);
     }
     // Amazon host forms are trimmed to begin at the region, e.g.
     // "bucket.s3-fips.us-west-2.amazonaws.com" becomes "us-west-2.amazonaws.com".
     if (provider==0) {
      if ((pos=h.IndexOf("s3.dualstack."))>=0) {
       h.RemoveStart(pos+13);
      }
      else if ((pos=h.IndexOf("s3-accesspoint."))>=0) {
       h.RemoveStart(pos+15);
      }
      else if ((pos=h.IndexOf("s3-website-"))>=0) {
       h.RemoveStart(pos+11);
      }
      else if ((pos=h.IndexOf("s3-website."))>=0) {
       h.RemoveStart(pos+11);
      }
      else if ((pos=h.IndexOf("s3-fips-"))>=0) {
       h.RemoveStart(pos+8);
      }
      else if ((pos=h.IndexOf("s3-fips."))>=0) {
       h.RemoveStart(pos+8);
      }
      else if ((pos=h.IndexOf("s3-"))>=0) {
       h.RemoveStart(pos+3);
      }
     }
     // The provider's service prefix is then cut, e.g. "s3." before "eu-west-1.amazonaws.com".
     if (TextLength(GetServicePrefix())>0 && (pos=h.IndexOf(GetServicePrefix()))>=0) {
      h.RemoveStart(pos+TextLength(GetServicePrefix()));
     }
     // The region is whatever lies before the provider suffix, e.g. "us-west-2.amazonaws.com"
     // gives "us-west-2"; "external-1" is mapped to us-east-1.
     if(TextLength(GetProviderHostSuffix(provider))>0&&((pos=h.IndexOf(GetProviderHostSuffix(provider)))>0)) {
      h.KeepRange(0, pos);
      b.Assign(h.GetString());
      if (provider==0&&b.EqualsText("external-1")) {
       b.Assign("us-east-1");
      }
     }
     else {
      if ((pos=h.IndexOf("s3."))>=0) {
       h.RemoveStart(pos+3);
      }
      pos=h.IndexOf('.');
      // For an unknown host the first label is used only when the host has more than one dot, so
      // "region.host.com" gives "region" but "host.com" gives nothing.
      if ((pos>=0) && pos!=h.LastIndexOf('.')) {
       h.KeepRange(0, pos);
       b.Assign(h.GetString());
      }
     }
     // Falls back to the configured region or the provider default, and throws only when both are
     // empty, as with the custom provider.
     if (b.Length()==0) b.Assign(regionBuffer.Length()>0 ? regionBuffer.GetString() : GetDefaultRegion());
     if (b.Length()==0) throw new ProviderException(202, "Unable to detect region string to use for signature calculation; please set the Region property.");
    }
   }
   /// <summary>
   /// Sets the Authorization value for method code a and URL b, either the project secret for
   /// provider 2 or a signature from the signer.
   /// </summary>
   private void SignRequest (int a, string b) {
    // Google project credentials skip SigV4 and pass the secret directly; skipSigning only affects
    // the SigV4 path.
    if(provider==2 && secretKeyBuffer.Length()>0 && projectIdBuffer.Length()>0) {
     AddFormField("x-goog-project-id", projectIdBuffer.GetString());
     SetAuthorization(secretKeyBuffer.GetString());
    }
    else {
     if (skipSigning) return;
     var doc = new TextBuilder();
     var host = new TextBuilder();
     var signature = new TextBuilder();
     // The method name, region and URL go to the signer with the query fields, headers and
     // payloadHashBuffer, so AddContentHashHeaders must already have filled the hash.
     GetHttpMethodName(a, doc);
     DetectSigningRegion(b, host);
     ConfigureSigner();
     signer.Sign(false, doc.GetString(), host.GetString(), b, base.ExtraFields, FormFields, payloadHashBuffer.GetString(), signature);
     SetAuthorization(signature.GetString());
    }
   }
   /// <summary>
   /// Writes each queued header as "Name: value\r\n" into the base's other-headers text; SendData
   /// calls it after signing.
   /// </summary>
   private void ApplyHeaders () {
    var doc = new TextBuilder();
    HeaderEntry item = null;
    for (int i=0;i<this.FormFields.Size();i++) {
     item=(HeaderEntry) this.FormFields.ItemAt(i);
     doc.Append(item.GetName());
     doc.Append(": ");
     doc.Append(item.GetValue());
     doc.Append("\r\n");
    }
    base.SetOtherHeaders(doc.GetString());
   }
   /// <summary>
   /// Sends d bytes of c (all of c when d is negative) to URL a with method code b; g goes on to
   /// the base SendRequest.
   /// </summary>
   protected internal override void SendData(string a, int b, byte[] c, int d, bool g) {
    if (d<0) d=c.Length;
    try {
     var doc = new TextBuilder();
     // Order matters: the query and hash headers must be in place before signing, and the signed
     // headers must be applied before the request is sent.
     this.AddQueryParams(false);
     this.BuildRequestUrl(a, doc);
     this.AddContentHashHeaders(c, d);
     this.AddRequestHeaders();
     this.SignRequest(b, doc.GetString());
     this.ApplyHeaders();
     base.SetUrl(doc.GetString());
     // A zero length sends the shared empty body.
     if (d>0) {
      this.SetBody(new BodyRange(c,0,d));
     }
     else {
      this.SetBody(StorageParser.EmptyBytes);
     }
     this.SendRequest(b, g);
    }
    finally {
     // During multipart work keepRequestState is set so that per-part requests do not reset the shared upload
     // state.
     if (!keepRequestState) base.ResetForNewTransfer();
     base.LogExchange();
     this.FinishTransfer();
    }
   }
   /// <summary>
   /// Clears per-request state after each request: payload hash, the one-request Content-MD5 flag,
   /// authorization, content type, extra headers and upload file.
   /// </summary>
   protected internal override void FinishTransfer() {
    base.FinishTransfer();
    payloadHashBuffer.Clear();
    includePayloadMd5 = false;
    SetAuthorization("");
    base.SetContentType("");
    base.SetOtherHeaders("");
    base.SetUploadFile("");
   }
   /// <summary>
   /// Always throws error 600. The message is built from the error XML in a: Code, then ":
   /// Message", " (Details: ...)" and " (Endpoint: ...)" when present, so Code NoSuchKey with
   /// Message "Missing" gives "NoSuchKey: Missing"; if parsing fails, the raw text is used.
   /// </summary>
   protected internal override void WriteRequestLog (TextBuilder a) {
    var msg = new TextBuilder();
    this.ConfigureOptions();
    try {
     base.Navigator.SetInput(a.GetString());
     base.Navigator.Parse();
     base.SetPath("/Error/Code");
     msg.Assign(this.GetText());
     if (base.TryMoveTo("/Error/Message")) {
      msg.Append(": ");
      msg.Append(this.GetText());
     }
     if (base.TryMoveTo("/Error/Details")) {
      msg.Append(" (Details: ");
      msg.Append(this.GetText());
      msg.AppendChar(')');
     }
     if (base.TryMoveTo("/Error/Endpoint")) {
      msg.AppendFormat(" (Endpoint: %s)", this.GetText());
     }
    }
    catch(System.Exception) {
     msg.SetBytes(a.ToBytes());
    }
    throw new ProviderException(600, msg.GetString());
   }
   private void CheckErrorResponse () {
   // AWS can return a 200 status code, even if the request failed. It will send the
   // error in XML though.
    if (base.MoveToPath("/Error/Code")) {
     // The whole trimmed response text goes to ThrowResponseError.
     ScratchBuffer.Clear();
     this.GetResponseText(ScratchBuffer);
     ScratchBuffer.Trim();
     this.ThrowResponseError(ScratchBuffer);
    }
   }
    /// <summary>
    /// With masking on and an access key set, every occurrence of the key in a becomes "******".
    /// </summary>
    protected internal override string MaskAccessKey (string a) {
     if (this.IsMaskingSecrets() && TextLength(this.accessKeyBuffer.GetString())>0) return a.Replace(this.accessKeyBuffer.GetString(), "******");
     else return a;
    }
   /// <summary>
   /// The Fire methods forward to the listener given to the constructor and do nothing when there
   /// is none; subclasses can override them.
   /// </summary>
   public virtual void FireBucketList (string a, string b, string c, string d) {
    if (listener != null) {
     listener.FireBucketList (a, b, c, d);
    }
 }
   public virtual void FireMetadataList (string a, string b) {
    if (listener != null) {
     listener.FireMetadataList (a, b);
    }
   }
   /// <summary>
   /// Passes every argument except the third, a, on to FireObjectList.
   /// </summary>
   public virtual void FireObjectListEntry (string Bucket, string Key, string a, long b,
    string c, string d, string e, string f, string g,
    bool h, bool ij) {
     this.FireObjectList(Bucket, Key, b, c, d, e, f, g, h, ij);
    }
   public virtual void FireObjectList (string Bucket, string Key, long a, string b,
    string c, string d, string e, string f,
    bool g, bool h) {
      if (listener != null) {
       listener.FireObjectList (Bucket, Key, a, b, c, d, e, f, g, h);
      }
   }
   /// <summary>
   /// Called by ParseListResult for each common prefix; forwards only the prefix b to
   /// FirePrefixList, not the bucket name a.
   /// </summary>
   public virtual void RenameFile (string a, string b) {
    this.FirePrefixList(b);
   }
   public virtual void FirePrefixList (string a) {
    if (listener != null) {
     listener.FirePrefixList (a);
    }
   }
  }
}
