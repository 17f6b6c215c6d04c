/*
 * Implements a client for the Azure Blob storage REST interface. Each public operation checks its
 * arguments, builds an account URL with BuildUrl, queues query parameters and x-ms headers, and
 * hands off to Execute, Transfer or UploadData. Those calls end in SendData, where the URL is
 * rebuilt, the extra header text is merged in, and the request is signed and transmitted. Settings
 * such as container, lease id, If-Match, snapshot and metadata live in fields that the operations
 * read, and ResetState restores their defaults. Responses are parsed from headers or XML into the
 * blobs, blocks, containers, metadata and pageRanges lists, and each parsed item is also forwarded
 * to the owner when the owner implements IBlobListener.
 */
using System;

namespace App.Uploads{
/// <summary>
/// Implements IBlobListener itself only to forward each event to the owner's listener, so parsing
/// code can call the Fire methods whether or not a listener exists.
/// </summary>
internal class BlobClient : ClientBase, IBlobListener, IApiParameters, IFileTransferClient{
/// <summary>
/// Stays -1 until GetBlobMetadata parses x-ms-blob-committed-block-count, and is readable only
/// through the AppendedBlockCount property.
/// </summary>
private long appendedBlockCount;
private bool autoAddBlocks;
private bool encodeBlockIds;
private bool includeSnapshots;
private bool includeSoftDeleted;
private bool includeUncommittedBlobs;
/// <summary>
/// Written after every ExecuteLeaseAction: the x-ms-lease-time value for a break (action 4),
/// otherwise -1.
/// </summary>
private int leaseBreakPeriod;
private bool listWithMetadata;
/// <summary>
/// A value of -1 leaves the maxresults query parameter out; SetMaxResults accepts only -1 or 1 to
/// 5000.
/// </summary>
private int maxResults;
private bool sendMetadata;
private bool sendMetadataOnCopy;
private bool sendMetadataOnPutBlockList;
private bool sendMetadataOnSnapshot;
/// <summary>
/// PutBlob sends block-blob bodies longer than this many bytes as separate blocks plus a commit; -1
/// turns the split off.
/// </summary>
private long simpleUploadLimit;
/// <summary>
/// When true, ListBlobs keeps BlobPrefix names in prefixList across pages instead of only firing
/// them as events.
/// </summary>
private bool storePrefixList;
private bool useHttps;
/// <summary>
/// Produces the Authorization signature for each request and the sig value for shared access
/// signatures, using the account name and access key set just before each use.
/// </summary>
private RequestSigner signer;
/// <summary>
/// Holds ObjectLocation entries whose fields carry Id, Start, Expiry and Permission, as mapped in
/// ParseSignedIdentifiers and SetContainerAccessPolicy.
/// </summary>
private EntryList signedIdentifiers = new EntryList();
/// <summary>
/// ListingItem entries filled by ListBlobs or GetBlobMetadata; SetBlobProperties looks blobs up
/// here.
/// </summary>
private EntryList blobs = new EntryList();
private EntryList blocks = new EntryList();
private EntryList containers = new EntryList();
private EntryList metadata = new EntryList();
/// <summary>
/// Progress entries filled by ParsePageList, one per Start/End range.
/// </summary>
private EntryList pageRanges = new EntryList();
/// <summary>
/// Entries here become query parameters through AddCustomQueryParams, and
/// CreateSharedAccessSignature looks up the "si" entry here.
/// </summary>
private EntryList customHeaders = new EntryList();
private TextBuilder accessKey = new TextBuilder();
private TextBuilder accountName = new TextBuilder();
/// <summary>
/// Holds the upload body for put operations and also receives the response body from DownloadBlob
/// and ExecuteRequest, so GetRequestBody returns downloaded data after those calls.
/// </summary>
private ByteBuffer requestBody = new ByteBuffer();
private TextBuilder delimiter = new TextBuilder();
private TextBuilder marker = new TextBuilder();
/// <summary>
/// Splits the string given to CommitBlockList into block items; ResetState sets it to a comma.
/// </summary>
private TextBuilder blockListSeparator = new TextBuilder();
private TextBuilder containerName = new TextBuilder();
private TextBuilder containerMarker = new TextBuilder();
private TextBuilder copyId = new TextBuilder();
private TextBuilder copyProgress = new TextBuilder();
private TextBuilder copySourceUrl = new TextBuilder();
private TextBuilder copyStatus = new TextBuilder();
private TextBuilder copyStatusDesc = new TextBuilder();
private TextBuilder endpointSuffix = new TextBuilder();
private TextBuilder ifMatch = new TextBuilder();
private TextBuilder leaseId = new TextBuilder();
private TextBuilder prefix = new TextBuilder();
private StringList prefixList = new StringList();
private TextBuilder previousSnapshot = new TextBuilder();
private TextBuilder sharedAccessSignature = new TextBuilder();
private TextBuilder snapshot = new TextBuilder();
private TextBuilder clientRequestId = new TextBuilder();
/// <summary>
/// Despite its name, AddRequestHeaders parses this text as extra request header lines (one "Name:
/// value" per CRLF line), and CommitBlockList checks it for x-ms-blob- headers.
/// </summary>
private TextBuilder responseHeaders = new TextBuilder();
/// <summary>
/// Null unless the owner implements IBlobListener, and every Fire method checks for that.
/// </summary>
private IBlobListener listener = null;
/// <summary>
/// Set only while UploadInBlocks runs, because OnFragmentWritten has no blob name argument and
/// reads it from here.
/// </summary>
private TextBuilder uploadBlobName = new TextBuilder();
/// <summary>
/// The owner becomes the event listener when it implements IBlobListener; the signer shares the
/// config, and ResetState must run last so every field starts at its default.
/// </summary>
public BlobClient(object owner,object config) : base(owner,config){
if(owner is IBlobListener)listener=(IBlobListener)owner;
signer=new RequestSigner(config);
this.ResetState();}
/// <summary>
/// Restores every client setting and result list to its default; ResetTransfer calls it after the
/// base reset.
/// </summary>
private void ResetState(){
appendedBlockCount=-1;
autoAddBlocks=true;
encodeBlockIds=true;
// Block size for fragmented uploads: 104857600 is 100 × 1024 × 1024 bytes.
blockSize=104857600;
includeSnapshots=false;
includeSoftDeleted=false;
includeUncommittedBlobs=false;
leaseBreakPeriod=-1;
listWithMetadata=false;
maxResults=-1;
prefixList.RemoveAll();
defaultEnabled=true;
sendMetadata=false;
sendMetadataOnCopy=false;
sendMetadataOnPutBlockList=false;
sendMetadataOnSnapshot=false;
// 268435456 is 256 × 1024 × 1024 bytes, the same upper bound SetSimpleUploadLimit enforces and the
// "256 MB" figure PutBlob reports.
simpleUploadLimit=268435456;
storePrefixList=false;
useHttps=true;
accessKey.Clear();
signedIdentifiers.Clear();
accountName.Clear();
blobs.Clear();
requestBody.Clear();
delimiter.Clear();
marker.Clear();
blocks.Clear();
blockListSeparator.Set(",");
containerName.Clear();
containers.Clear();
containerMarker.Clear();
copyId.Clear();
copyProgress.Clear();
copySourceUrl.Clear();
copyStatus.Clear();
copyStatusDesc.Clear();
// Default endpoint suffix; BuildUrl places it after "<account>.blob".
endpointSuffix.Set(".core.windows.net");
ifMatch.Clear();
leaseId.Clear();
metadata.Clear();
uploadBlobName.Clear();
prefix.Clear();
previousSnapshot.Clear();
pageRanges.Clear();
customHeaders.Clear();
sharedAccessSignature.Clear();
snapshot.Clear();
clientRequestId.Clear();
responseHeaders.Clear();
}
public string GetAccessKey(){
return accessKey.Value();}
public void SetAccessKey(string value){
accessKey.Set(value);}
public EntryList GetSignedIdentifiers(){
return signedIdentifiers;}
public string GetAccountName(){
return accountName.Value();}
public void SetAccountName(string value){
accountName.Set(value);}
public string GetClientRequestId(){
return clientRequestId.Value();}
public void SetClientRequestId(string value){
clientRequestId.Set(value);}
public EntryList GetBlobItems(){
return blobs;}
public byte[] GetRequestBody(){
return requestBody.ToArray();}
public void SetRequestBody(byte[] value){
requestBody.Set(value);}
public string GetDelimiter(){
return delimiter.Value();}
public void SetDelimiter(string value){
delimiter.Set(value);}
public string GetMarker(){
return marker.Value();}
public void SetMarker(string value){
marker.Set(value);}
public EntryList GetBlockItems(){
return blocks;}
public string GetContainerName(){
return containerName.Value();}
public void SetContainerName(string value){
// Slashes are replaced with nothing before NormalizeName runs, so a value such as "/logs/" is
// treated as "logs" and cannot add a path segment in BuildUrl.
containerName.Set(value);
containerName.Replace("/","");
containerName.NormalizeName();}
public EntryList GetContainerItems(){
return containers;}
public string GetContainerMarker(){
return containerMarker.Value();}
public void SetContainerMarker(string value){
containerMarker.Set(value);}
public string GetEndpointSuffix(){
return endpointSuffix.Value();}
public void SetEndpointSuffix(string value){
// Trims the value, falls back to the default suffix when it becomes empty, and drops one trailing
// slash because BuildUrl appends its own. For example, " .example.net/ " becomes ".example.net".
endpointSuffix.Set(value);
endpointSuffix.Trim();
if(!(endpointSuffix.Length()!=0)){
endpointSuffix.Set(".core.windows.net");
return;}
if(endpointSuffix.EndsWith("/")){
endpointSuffix.Keep(0,endpointSuffix.Length()-1);}}
public string GetLeaseId(){
return leaseId.Value();}
public void SetLeaseId(string value){
leaseId.Set(value);}
private int GetMaxResults(){
return maxResults;}
private void SetMaxResults(int value){
// Accepts -1 or 1 through 5000; 0, -2 and 5001 all fail with error 202.
if(!(value==-1||value>=1)||!(value<=5000))throw new ProviderException(202,"Valid values for MaxResults are -1 or 1-5000 (inclusive).");
maxResults=value;}
public EntryList GetMetadataItems(){
return metadata;}
public string GetResponseHeaders(){
return responseHeaders.Value();}
public void SetResponseHeaders(string value){
responseHeaders.Set(value);}
public EntryList GetPageRanges(){
return pageRanges;}
public string GetPrefix(){
return prefix.Value();}
public void SetPrefix(string value){
prefix.Set(value);}
public EntryList GetCustomHeaders(){
return customHeaders;}
public string GetPageRange(){
return pageRange.Value();}
public void SetPageRange(string value){
pageRange.Set(value);}
public string GetSharedAccessSignature(){
return sharedAccessSignature.Value();}
public long GetSimpleUploadLimit(){
return simpleUploadLimit;}
public void SetSimpleUploadLimit(long value){
// Accepts -1 through 268435456. A value of 0 is allowed, and then PutBlob sends any block-blob
// body longer than zero bytes in blocks.
if(value<-1||value>268435456)throw new ProviderException(202,"Invalid SimpleUploadLimit value.");
simpleUploadLimit=value;}
public string GetSnapshot(){
return snapshot.Value();}
public void SetSnapshot(string value){
snapshot.Set(value);}
public bool GetStorePrefixList(){
return storePrefixList;}
public void SetStorePrefixList(bool value){
storePrefixList=value;}
public bool GetUseHttps(){
return useHttps;}
public void SetUseHttps(bool value){
// Runs the base reset first, then ResetState, so a reset transfer also returns all blob-specific
// settings and result lists to their defaults.
useHttps=value;}public override void ResetTransfer(){
base.ResetTransfer();
this.ResetState();}
/// <summary>
/// Maps property names to fields. A get returns the value as text, with booleans as "True"/"False".
/// A set stores the value and returns "". Names tested together with IsGet are read-only, so
/// setting them falls through to the base call at the end. Indexed blob properties check the index
/// against blobs and throw 605 when it is out of range.
/// </summary>
protected internal override string GetAttributeValue(ConfigProperty property){
int index;ListingItem item;
if(property.NameIs("APIVersion")&&property.IsGet()){
return "2019-02-02";}
if(property.NameIs("AppendedBlockCount")&&property.IsGet()){
return string.Concat(appendedBlockCount);}
if((property.NameIs("AutoAddBlocks"))){
if((property.IsGet()))return autoAddBlocks ? "True" : "False";
autoAddBlocks=property.GetBool();
return "";}
if(property.NameIs("BlobAccessTier")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return ((ListingItem)blobs.ItemAt(index)).GetAccessTier();}
if(property.NameIs("BlobAccessTierChanged")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return ((ListingItem)blobs.ItemAt(index)).GetAccessTierChangeTime();}
if(property.NameIs("BlobAccessTierInferred")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return ((ListingItem)blobs.ItemAt(index)).GetAccessTierInferred()? "True" : "False";}
if(property.NameIs("BlobArchiveStatus")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return ((ListingItem)blobs.ItemAt(index)).GetArchiveStatus();}
// A set changes the ListingItem in the blobs list in place; SetBlobProperties later sends these
// values for the matching blob.
if((property.NameIs("BlobCacheControl"))){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
item=(ListingItem)blobs.ItemAt(index);
if((property.IsGet()))return item.GetCacheControl();
item.SetCacheControl(property.GetString());
return "";}
if((property.NameIs("BlobContentLanguage"))){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
item=(ListingItem)blobs.ItemAt(index);
if((property.IsGet()))return item.GetContentLanguage();
item.SetContentLanguage(property.GetString());
return "";}
if(property.NameIs("BlobRetentionDaysLeft")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return string.Concat(((ListingItem)blobs.ItemAt(index)).GetRetentionDaysLeft());}
if(property.NameIs("BlobSoftDeleteTime")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<blobs.Size()))throw new ProviderException(605,"Invalid index.");
return ((ListingItem)blobs.ItemAt(index)).GetSoftDeleteTime();}
if((property.NameIs("BlockListStringSeparator"))){
if((property.IsGet()))return blockListSeparator.Value();
blockListSeparator.Set(property.GetString());
return "";}
if(property.NameIs("CopyId")&&property.IsGet()){
return copyId.Value();}
if(property.NameIs("CopyProgress")&&property.IsGet()){
return copyProgress.Value();}
if(property.NameIs("CopyStatus")&&property.IsGet()){
return copyStatus.Value();}
if((property.NameIs("CopySourceURL"))){
if((property.IsGet()))return copySourceUrl.Value();
copySourceUrl.Set(property.GetString());
return "";}
if(property.NameIs("CopyStatusDesc")&&property.IsGet()){
return copyStatusDesc.Value();}
if((property.NameIs("EncodeBlockIds"))){
if((property.IsGet()))return encodeBlockIds? "True" : "False";
encodeBlockIds=property.GetBool();
return "";}
// Routed through SetEndpointSuffix so a set gets the same trimming and default fallback.
if((property.NameIs("Endpoint"))){
if((property.IsGet()))return GetEndpointSuffix();
SetEndpointSuffix(property.GetString());
return "";}
if((property.NameIs("IfMatch"))){
if((property.IsGet()))return ifMatch.Value();
ifMatch.Set(property.GetString());
return "";}
if((property.NameIs("IncludeSnapshots"))){
if((property.IsGet()))return includeSnapshots? "True" : "False";
includeSnapshots=property.GetBool();
return "";}
if((property.NameIs("IncludeSoftDeleted"))){
if((property.IsGet()))return includeSoftDeleted? "True" : "False";
includeSoftDeleted=property.GetBool();
return "";}
if((property.NameIs("IncludeUncommittedBlobs"))){
if((property.IsGet()))return includeUncommittedBlobs? "True" : "False";
includeUncommittedBlobs=property.GetBool();
return "";}
// Exposes the string the signer signed most recently, for diagnosing signature mismatches.
if(property.NameIs("LastStringToSign")&&property.IsGet()){
return signer.GetLastStringToSign();}
if(property.NameIs("LeaseBreakPeriod")&&property.IsGet()){
return string.Concat(leaseBreakPeriod);}
if((property.NameIs("ListWithMetadata"))){
if((property.IsGet()))return listWithMetadata ? "True" : "False";
listWithMetadata=property.GetBool();
return "";}
if((property.NameIs("MaxResults"))){
if((property.IsGet()))return string.Concat(GetMaxResults());
SetMaxResults(property.GetInt());
return "";}
// Progress.GetEnabled holds whether ParsePageList read the range from a ClearRange element.
if(property.NameIs("PageRangeCleared")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<pageRanges.Size()))throw new ProviderException(605,"Invalid index.");
return ((Progress)pageRanges.ItemAt(index)).GetEnabled()? "True" : "False";}
// Indexes into prefixList, which ListBlobs fills only when StorePrefixList is true.
if(property.NameIs("Prefix")&&property.IsGet()){
index=property.GetIndex();
if(!(index>=0&&index<prefixList.Size()))throw new ProviderException(605,"Invalid index.");
return prefixList.ItemAt(index);}
if(property.NameIs("PrefixCount")&&property.IsGet()){
return string.Concat(prefixList.Size());}
if((property.NameIs("PreviousSnapshot"))){
if((property.IsGet()))return previousSnapshot.Value();
previousSnapshot.Set(property.GetString());
return "";}
if((property.NameIs("SendMetadata"))){
if((property.IsGet()))return sendMetadata? "True" : "False";
sendMetadata=property.GetBool();
return "";}
if((property.NameIs("SendMetadataOnCopy"))){
if((property.IsGet()))return sendMetadataOnCopy? "True" : "False";
sendMetadataOnCopy=property.GetBool();
return "";}
if((property.NameIs("SendMetadataOnPutBlockList"))){
if((property.IsGet()))return sendMetadataOnPutBlockList? "True" : "False";
sendMetadataOnPutBlockList=property.GetBool();
return "";}
if((property.NameIs("SendMetadataOnSnapshot"))){
if((property.IsGet()))return sendMetadataOnSnapshot? "True" : "False";
sendMetadataOnSnapshot=property.GetBool();
return "";}
if((property.NameIs("SharedAccessSignature"))){
if((property.IsGet()))return sharedAccessSignature.Value();
sharedAccessSignature.Set(property.GetString());
return "";}
if((property.NameIs("SimpleUploadLimit"))){
if((property.IsGet()))return string.Concat(GetSimpleUploadLimit());
SetSimpleUploadLimit(property.GetLong());
return "";}
if((property.NameIs("StorePrefixList"))){
if((property.IsGet()))return GetStorePrefixList()? "True" : "False";
SetStorePrefixList(property.GetBool());
return "";}
return base.GetAttributeValue(property);}
/// <summary>
/// Sends copy abort with the given copy id to the destination blob in the current container; the
/// lease id is sent only when one is set.
/// </summary>
public void AbortCopyBlob(string destBlob,string copyIdValue){
this.CheckContainer();
ValidateName(destBlob,"DestBlob must be specified when calling this method.",true);
RequireValue(copyIdValue,"CopyId must be specified when calling this method.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),destBlob,url);
AddQueryParam("comp","copy");
AddQueryParam("copyid",copyIdValue);
SetHeader("x-ms-copy-action","abort");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
Execute(url.Value(),5,"");}
/// <summary>
/// Block list types are 0, 1 and 2, which FormatBlockListType writes as Committed, Uncommitted and
/// Latest. Items are appended with no duplicate check, so the same id can be listed twice.
/// </summary>
public void AddBlockListItem(string id,int blockListType){
RequireValue(id,"Id must be specified when calling this method.");
if(blockListType<0||blockListType>2)throw new ProviderException(202,"BlockListType must be 0, 1, or 2.");
BlockItem block=new BlockItem();
block.SetId(id);
block.SetBlockType(blockListType);
blocks.Add(block);}
/// <summary>
/// Appends without checking for duplicates; AddMetadataHeaders adds the x-ms-meta- prefix when the
/// name lacks it.
/// </summary>
public void AddMetadata(string name,string value){
NamePair pair=new NamePair();
pair.SetKey(name);
pair.SetValue(value);
metadata.Add(pair);}
public void AddCustomHeader(string name,string value){
SetEntry(customHeaders,name,value,false);}
/// <summary>
/// Appends the request body to an existing append blob. UploadData is called with allowTempFile
/// false, so the body is always sent from memory.
/// </summary>
public void AppendBlock(string appendBlob){
this.CheckContainer();
ValidateName(appendBlob,"AppendBlob must be specified when calling this method.",true);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),appendBlob,url);
AddQueryParam("comp","appendblock");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
UploadData(url.Value(),false);}
/// <summary>
/// Sends a clear page write for pageCount pages of 512 bytes each, starting at byteOffset; both
/// values are checked first, and the end of the range is computed.
/// </summary>
public void ClearPages(string pageBlob,long byteOffset,long pageCount){
this.CheckContainer();
ValidateName(pageBlob,"PageBlob must be specified when calling this method.",true);
if(!(byteOffset>=0)||!(byteOffset%512==0))throw new ProviderException(202,"ByteOffset must be greater than or equal to 0, and a multiple of 512.");
if(!(pageCount>=1))throw new ProviderException(202,"PageCount must be greater than or equal to 1.");
TextBuilder url=new TextBuilder();
// Inclusive end byte. For example, byteOffset 1024 and pageCount 2 give 1024 + 1024 - 1 = 2047,
// sent as "bytes=1024-2047".
long rangeEnd=byteOffset+pageCount*512-1;
BuildUrl(containerName.Value(),pageBlob,url);
AddQueryParam("comp","page");
SetHeader("x-ms-page-write","clear");
workBuffer.Format("bytes=%lld-%lld",new object[]{byteOffset,rangeEnd});
SetHeader("x-ms-range",workBuffer.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
Execute(url.Value(),5,"");}
/// <summary>
/// Starts a copy to destBlob. The source is either CopySourceURL or srcBlob in the current
/// container, with the snapshot added when one is set. Returns the copy id while the copy status is
/// "pending", and "" otherwise.
/// </summary>
public string CopyBlob(string srcBlob,string destBlob,string destContainer){
TextBuilder url;bool savedUseHttps;
if(copySourceUrl.Length()==0){
this.CheckContainer();
ValidateName(srcBlob,"SrcBlob must be specified when calling this method.",true);}
else{
// With an external source the current container is optional, but some destination container must
// still come from the Container property or destContainer.
if(!(containerName.Length()!=0||this.TextLength(destContainer)!=0))throw new ProviderException(202,"The destination container must be specified using the Container property or DestContainer when CopySourceURL is set.");}
ValidateName(destBlob,"DestBlob must be specified when calling this method.",true);
url=new TextBuilder();
if(copySourceUrl.Length()>0){
SetHeader("x-ms-copy-source",copySourceUrl.Value());}
else{
// The source URL is always built with https; useHttps is restored in finally so the destination
// URL and later calls keep the caller's setting even if BuildUrl throws.
savedUseHttps=useHttps;
useHttps=true;
try{
BuildUrl(containerName.Value(),srcBlob,url);}finally{
useHttps=savedUseHttps;}
if(snapshot.Length()>0){
// BuildUrl may already have appended a shared access signature after '?', so the snapshot is
// joined with '&' in that case.
url.Append(url.IndexOf('?')==-1 ? "?snapshot=" : "&snapshot=");
url.AppendEncoded(snapshot.Value());}
SetHeader("x-ms-copy-source",url.Value());}
// destContainer takes precedence over the Container property and is normalized the same way
// SetContainerName does; url is reused because BuildUrl overwrites it.
workBuffer.Set(this.TextLength(destContainer)>0 ? destContainer : containerName.Value());
workBuffer.NormalizeName();
BuildUrl(workBuffer.Value(),destBlob,url);
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
if(sendMetadataOnCopy){
AddMetadataHeaders(metadata);}
// With overwrite off, If-None-Match "*" asks the service to refuse the copy when the destination
// already exists; with it on, the caller's If-Match is sent when set.
if(overwrite){
SetHeaderIfSet("If-Match",ifMatch.Value());}else{
SetHeader("If-None-Match","*");}
Execute(url.Value(),5,"");
ReadCopyStatus();
return copyStatus.EqualsText("pending") ?  copyId.Value() : "";}
/// <summary>
/// Creates a blob of type 0, 1 or 2 (block, page or append, as FormatBlobType names them). Page
/// blobs need a size that is a multiple of 512. Only block blobs carry the request body, and large
/// ones are sent in blocks.
/// </summary>
public void PutBlob(string blob,int blobType,long pageBlobSize){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
if(!(blobType>=0)||!(blobType<=2))throw new ProviderException(202,"BlobType must be 0, 1, or 2.");
if(blobType==1&&!(pageBlobSize>=0&&pageBlobSize%512==0))throw new ProviderException(202,"When creating a page blob, PageBlobSize must be greater than or equal to 0, and a multiple of 512.");
long length=0;
if(blobType==0){
PrepareBody();
length=GetBodyLength(requestBody);
// Applies when SimpleUploadLimit is -1 and splitting is off: a direct upload over 268435456 bytes
// is refused before anything is sent.
if(!(simpleUploadLimit!=-1)&&length>268435456){
TextBuilder message=new TextBuilder();
message.Set("When performing a direct upload,  upload data size cannot be greater than ");
message.AppendNumber(256);
message.Append(" MB.");
throw new ProviderException(202,message.Value());}
// uploadedBytes above zero means an earlier block upload was interrupted, so this call resumes the
// block path instead of starting over.
if(uploadedBytes>0){
UploadInBlocks(blob,length);
return;}}
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
FormatBlobType(blobType,workBuffer);
SetHeader("x-ms-blob-type",workBuffer.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
if(blobType==1){
SetHeaderLong("x-ms-blob-content-length",pageBlobSize);}
if(sendMetadata){
AddMetadataHeaders(metadata);}
if(overwrite){
SetHeaderIfSet("If-Match",ifMatch.Value());}else{
SetHeader("If-None-Match","*");}
if(blobType==0){
// Example: with the default limit of 268435456, a 300 MB body first sends the blob PUT with no
// body, then uploads blocks and commits them. A 10 MB body goes out in one request through
// UploadData, which may stage it in a temp file.
if(length>simpleUploadLimit&&simpleUploadLimit!=-1){
Execute(url.Value(),5,"");
UploadInBlocks(blob,length);}else{
UploadData(url.Value(),true);}}else{
Execute(url.Value(),5,"");}}
/// <summary>
/// Creates the current container, sending metadata headers only when SendMetadata is true.
/// </summary>
public void CreateContainer(){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
if(sendMetadata){
AddMetadataHeaders(metadata);}
Execute(url.Value(),5,"");}
/// <summary>
/// Returns the new snapshot identifier from the x-ms-snapshot response header; metadata is attached
/// only when SendMetadataOnSnapshot is true.
/// </summary>
public string CreateSnapshot(string blob){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParam("comp","snapshot");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
if(sendMetadataOnSnapshot){
AddMetadataHeaders(metadata);}
Execute(url.Value(),5,"");
return GetResponseHeader("x-ms-snapshot");}
/// <summary>
/// When Snapshot is set, only that snapshot is deleted and deleteAction is neither checked nor
/// used. Otherwise 1 sends x-ms-delete-snapshots "only", 2 sends "include", and 0 sends no header.
/// </summary>
public void DeleteBlob(string blob,int deleteAction){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
if(snapshot.Length()==0&&(deleteAction<0||deleteAction>2))throw new ProviderException(202,"DeleteAction must be 0, 1, or 2.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
if(snapshot.Length()>0){
AddQueryParam("snapshot",snapshot.Value());}else {
if(deleteAction>=1){
SetHeader("x-ms-delete-snapshots",(deleteAction==1 ? "only" : "include"));}}
Execute(url.Value(),6,"");}
public void DeleteContainer(){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
Execute(url.Value(),6,"");}
/// <summary>
/// Downloads the blob, or its snapshot when one is set, into requestBody. A range header is added
/// when GetRangeHeaderValue produces one.
/// </summary>
public void DownloadBlob(string blob){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
TextBuilder url=new TextBuilder();
TextBuilder range=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParamIfSet("snapshot",snapshot.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
GetRangeHeaderValue(range);
SetHeaderIfSet("x-ms-range",range.Value());
// EndTransfer runs in finally so download mode is turned off even when the transfer fails; the
// response body is stored only after a successful transfer.
try{
SetDownloadMode(true);
SetKeepBody(true);
Transfer(url.Value(),1,"",false);}
finally{
EndTransfer();}
StoreResponseBody(requestBody,true);}
/// <summary>
/// Fetches the blob's properties into a single-item blobs list and its metadata into the metadata
/// list, then fires one blob event and one metadata event per pair.
/// </summary>
public void GetBlobMetadata(string blob){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
SetHeaderIfSet("If-Match",ifMatch.Value());
// The lease id is left off when a snapshot is requested and sent otherwise.
if(snapshot.Length()==0){
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());}
ListingItem item=new ListingItem();
FetchBlobProperties(blob,snapshot.Value(),item);
ReadCopyStatus();
// Reads the committed block count header, which GetBlobMetadata records whatever the blob type.
appendedBlockCount=base.ParseLong(GetResponseHeader("x-ms-blob-committed-block-count"));
blobs.Clear();
blobs.Add(item);
metadata.Clear();
ReadMetadataHeaders(metadata);
FireBlobList(item.GetName(),item.GetContainer(),item.GetBlobType(),item.GetSnapshot(),item.GetContentLength(),item.GetContentType(),item.GetCreationTime(),item.GetModifiedDate(),item.GetETag(),item.IsDeleted(),item.IsLeased(),item.GetLeaseState());
NamePair pair=null;
for(int i=0;i<metadata.Size();i++){
pair=(NamePair)metadata.ItemAt(i);
FireMetadataList(containerName.Value(),item.GetName(),item.GetSnapshot(),pair.GetKey(),pair.GetValue());}}
/// <summary>
/// Reads the container ACL. It refills signedIdentifiers from the XML body and returns 0, 1 or 2
/// from x-ms-blob-public-access ("blob" gives 1, "container" gives 2, anything else 0).
/// </summary>
public int GetContainerPublicAccess(){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
AddQueryParam("comp","acl");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
Execute(url.Value(),1,"");
// Cleared first because ParseSignedIdentifiers only appends.
signedIdentifiers.Clear();
ParseSignedIdentifiers();
return ParsePublicAccess(GetResponseHeader("x-ms-blob-public-access"));}
/// <summary>
/// Fetches the properties of the current container only, replacing containers with that one item
/// and metadata with its metadata; ListContainersPage lists the account's containers instead.
/// </summary>
public void ListContainers(){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
Execute(url.Value(),3,"");
ContainerItem container=new ContainerItem();
ApplyContainerHeaders(containerName.Value(),container);
containers.Clear();
metadata.Clear();
containers.Add(container);
ReadMetadataHeaders(metadata);
FireContainerList(container.GetName(),container.GetETag(),container.GetModifiedDate(),container.GetLeased(),container.GetPublicAccess());
NamePair pair=null;
for(int i=0;i<metadata.Size();i++){
pair=(NamePair)metadata.ItemAt(i);
FireMetadataList(container.GetName(),"","",pair.GetKey(),pair.GetValue());}}
/// <summary>
/// Builds and returns a complete signed URL rather than sending a request. Account and access key
/// must be set, and permissions and expiry are required unless a non-empty "si" entry names a
/// stored policy.
/// </summary>
public string CreateSharedAccessSignature(string blob,string permissions,string startTime,string expiryTime){
this.CheckContainer();
RequireValue(accountName.Value(),"The Account property must be set before calling this method.");
RequireValue(accessKey.Value(),"The AccessKey property must be set before calling this method.");
int identifierIndex=IndexOfEntry(customHeaders,"si");
if(identifierIndex<0||TextLength(((HeaderEntry)customHeaders.ItemAt(identifierIndex)).GetValue())==0){
RequireValue(permissions,"Permissions must be specified when calling this method unless a non-empty \"si\" query parameter is present.");
RequireValue(expiryTime,"ExpiryTime must be specified when calling this method unless a non-empty \"si\" query parameter is present.");}
// workBuffer first receives the signature from SignSas and then the final URL from
// BuildRequestUrl, which is why it is read after both calls.
workBuffer.Clear();
try{
TextBuilder resource=new TextBuilder();
AddQueryParam("sv","2019-02-02");
AddQueryParamIfSet("sp",permissions);
AddQueryParamIfSet("st",startTime);
AddQueryParamIfSet("se",expiryTime);
// The signed resource type is "bs" for a blob snapshot, "b" for a blob and "c" for the whole
// container when blob is empty.
if(!(TextLength(blob)<=0)){
if(!(snapshot.Length()<=0)){
AddQueryParam("snapshot",snapshot.Value());
AddQueryParam("sr","bs");}else{
AddQueryParam("sr","b");}}else{
AddQueryParam("sr","c");}
resource.Set(containerName.Value());
if(!(TextLength(blob)<=0)){
resource.AppendChar('/');
resource.Append(blob);}
// Passing true skips custom entries whose names are already queued, so an entry cannot duplicate
// sv, sp, se or sr before signing.
AddCustomQueryParams(true);
signer.SetCredentials(accountName.Value(),accessKey.Value());
signer.SignSas("blob",resource.Value(),base.queryParams,workBuffer);
AddQueryParam("sig",workBuffer.Value());
// resource is reused for the full URL. BuildUrl also appends any SharedAccessSignature property
// text, and BuildRequestUrl then folds that into the query parameters.
BuildUrl(containerName.Value(),blob,resource);
BuildRequestUrl(resource.Value(),workBuffer);}finally{
// ResetRequest in finally discards the queued query parameters so they do not leak into the next
// real request.
ResetRequest();}
return workBuffer.Value();}
/// <summary>
/// Always throws error 601, whatever the arguments.
/// </summary>
public void ReserveForFuture(string first,string second){
throw new ProviderException(601,"This method is not implemented; it is reserved for future use.");}
/// <summary>
/// Acquires (0), renews (1), changes (2), releases (3) or breaks (4) a lease, following
/// FormatLeaseAction. It works on a blob, or on the current container when blob is empty, and
/// afterwards updates LeaseId and LeaseBreakPeriod to match.
/// </summary>
public void ExecuteLeaseAction(string blob,int leaseAction,string newLeaseId,int duration){
if(leaseAction<0||leaseAction>4)throw new ProviderException(202,"LeaseAction must be 0, 1, 2, 3, or 4.");
if(leaseAction>=1&&leaseAction<=3&&leaseId.Length()==0)throw new ProviderException(202,"The LeaseId property must be set before calling this method with a LeaseAction of 1, 2, or 3.");
if(leaseAction==2&&TextLength(newLeaseId)==0)throw new ProviderException(202,"When LeaseAction is 2, NewLeaseId must be specified.");
// Acquire takes -1 or 15 to 60 seconds; break takes -1 or 0 to 60. For example, acquire with 10
// fails, and break with 0 asks for an immediate break.
if(leaseAction==0&&duration!=-1&&(duration<15||duration>60))throw new ProviderException(202,"When LeaseAction is 0, Duration must be -1 (infinite), or a number of seconds in the range 15 to 60.");
if(leaseAction==4&&duration!=-1&&(duration<0||duration>60))throw new ProviderException(202,"When LeaseAction is 4, Duration must be -1 (unspecified), or a number of seconds in the range 0 to 60.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParam("comp","lease");
FormatLeaseAction(leaseAction,workBuffer);
SetHeader("x-ms-lease-action",workBuffer.Value());
// An empty blob targets the container, so restype=container is added and If-Match is sent only for
// blobs. CheckContainer is not called here.
if(!(TextLength(blob)==0)){
SetHeaderIfSet("If-Match",ifMatch.Value());}else{
AddQueryParam("restype","container");}
// Renew, change and release must present the current lease id.
if(!(leaseAction<1||leaseAction>3)){
SetHeader("x-ms-lease-id",leaseId.Value());}
if(leaseAction==0||leaseAction==2){
SetHeaderIfSet("x-ms-proposed-lease-id",newLeaseId);}
if(leaseAction==0){
// Acquire always sends the duration, including -1.
SetHeaderInt("x-ms-lease-duration",duration);}
if(!(leaseAction!=4||duration==-1)){
SetHeaderInt("x-ms-lease-break-period",duration);}
Execute(url.Value(),5,"");
// Acquire and renew take the id the service returns, change adopts newLeaseId, release clears it,
// and break leaves it unchanged.
if(!(leaseAction>1)){
leaseId.Set(GetResponseHeader("x-ms-lease-id"));}else {
if(leaseAction==2){
leaseId.Set(newLeaseId);}else {
if(leaseAction==3){
leaseId.Clear();}}}
leaseBreakPeriod=leaseAction==4 ? this.ParseInt(GetResponseHeader("x-ms-lease-time")) : -1;}
/// <summary>
/// Lists one page of blobs in the current container using Marker, Prefix, Delimiter and MaxResults,
/// then stores the next marker so repeated calls walk all pages until Marker comes back empty.
/// </summary>
public void ListBlobs(){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
AddQueryParam("comp","list");
AddQueryParamIfSet("marker",marker.Value());
AddQueryParamIfSet("prefix",prefix.Value());
AddQueryParamIfSet("delimiter",delimiter.Value());
AddQueryParamIf(maxResults>0,"maxresults",maxResults);
// Builds the include list from the flags; for example, IncludeSoftDeleted with ListWithMetadata
// gives "deleted,metadata", and no flags leaves the parameter out.
StringList includes=new StringList();
if(includeSoftDeleted){
includes.Append("deleted");}
if(listWithMetadata){
includes.Append("metadata");}
if(includeSnapshots){
includes.Append("snapshots");}
if(includeUncommittedBlobs){
includes.Append("uncommittedblobs");}
Join(includes,",",workBuffer);
AddQueryParamIfSet("include",workBuffer.Value());
Execute(url.Value(),1,"");
// A call with an empty marker always starts a fresh list; a continuation keeps earlier pages only
// when the base accumulateResults flag is set.
if(!accumulateResults||marker.Length()==0){
blobs.Clear();}
// Prefixes are kept across pages only when StorePrefixList is on and this call continues from a
// marker.
if(!storePrefixList||marker.Length()==0)prefixList.RemoveAll();
ParseBlobList();
// With no NextMarker element the marker is cleared, which tells the caller the listing is
// complete.
if(!TryReadText("/EnumerationResults/NextMarker",marker)){
marker.Clear();}}
/// <summary>
/// Reads the blob's block list back from the service and replaces blocks with the parsed result. A
/// snapshot query replaces the blocklisttype parameter, and the type check applies only without a
/// snapshot.
/// </summary>
public void PutBlockList(string blockBlob,int blockListType){
this.CheckContainer();
ValidateName(blockBlob,"BlockBlob must be specified when calling this method.",true);
if(snapshot.Length()==0&&(blockListType<0||blockListType>2))throw new ProviderException(202,"BlockListType must be 0, 1, or 2.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blockBlob,url);
AddQueryParam("comp","blocklist");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
if(snapshot.Length()>0){
AddQueryParam("snapshot",snapshot.Value());}else {
FormatBlockListType(blockListType,true,workBuffer);
AddQueryParam("blocklisttype",workBuffer.Value());}
Execute(url.Value(),1,"");
ParseBlockList();}
/// <summary>
/// Lists one page of the account's containers, paging through ContainerMarker the same way
/// ListBlobs uses Marker. It needs no Container property because the URL is built with an empty
/// container.
/// </summary>
public void ListContainersPage(){
TextBuilder url=new TextBuilder();
BuildUrl("","",url);
AddQueryParam("comp","list");
AddQueryParamIfSet("marker",containerMarker.Value());
AddQueryParamIfSet("prefix",prefix.Value());
AddQueryParamIf(maxResults>0,"maxresults",maxResults);
AddQueryParamIf(listWithMetadata,"include","metadata");
Execute(url.Value(),1,"");
if(!accumulateResults||containerMarker.Length()==0){
containers.Clear();}
ParseContainerList();
if(!TryReadText("/EnumerationResults/NextMarker",containerMarker)){
containerMarker.Clear();}}
/// <summary>
/// Lists the page ranges of a page blob, or the changes since PreviousSnapshot when that is set,
/// into pageRanges. A PageRange value such as "0-511" is sent as "bytes=0-511".
/// </summary>
public void ListPageRanges(string pageBlob){
this.CheckContainer();
ValidateName(pageBlob,"PageBlob must be specified when calling this method.",true);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),pageBlob,url);
AddQueryParam("comp","pagelist");
AddQueryParamIfSet("snapshot",snapshot.Value());
AddQueryParamIfSet("prevsnapshot",previousSnapshot.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
if(pageRange.Length()>0){
workBuffer.Set("bytes=");
workBuffer.Append((pageRange.Value()));
SetHeaderIfSet("x-ms-range",workBuffer.Value());}
Execute(url.Value(),1,"");
ParsePageList();}
/// <summary>
/// Uploads the request body as one block and returns the block id exactly as sent: base64 of
/// blockId when EncodeBlockIds is on, unchanged otherwise.
/// </summary>
public string PutBlock(string blockBlob,string blockId){
this.CheckContainer();
ValidateName(blockBlob,"BlockBlob must be specified when calling this method.",true);
RequireValue(blockId,"BlockId must be specified when calling this method.");
UploadBlock(blockBlob,blockId,workBuffer,(ByteBuffer)null);
return workBuffer.Value();}
/// <summary>
/// Commits the blocks list, replaced first by blockListString when one is given. It carries over
/// the existing blob's ETag, metadata, lease need and content properties so the commit does not
/// erase them, and refuses when the blob exists but is not a block blob.
/// </summary>
public void CommitBlockList(string blockBlob,string blockListString){
this.CheckContainer();
ValidateName(blockBlob,"BlockBlob must be specified when calling this method.",true);
try{
// Only the outermost caller sets inBlockUpload and resets progress, so a commit inside
// UploadInBlocks keeps the progress already counted.
if(!inBlockUpload){
inBlockUpload=true;
ResetProgress();}
TextBuilder savedHeaders=new TextBuilder();
ListingItem existing=new ListingItem();
EntryList existingMetadata=new EntryList();
SetHeaderIfSet("If-Match",ifMatch.Value());
// The extra header text is parked while the properties probe runs so those headers are not sent
// with it, then restored for the commit request.
savedHeaders.CopyFrom(responseHeaders);
responseHeaders.Clear();
try{
FetchBlobProperties(blockBlob,"",existing);
// Any failure of the probe, such as a missing blob, is ignored. ApplyBlobHeaders then never runs,
// and existing keeps the values of a new ListingItem, so the checks below treat the blob as new.
ReadMetadataHeaders(existingMetadata);}catch(System.Exception){}
responseHeaders.CopyFrom(savedHeaders);
// Throws 604 only when the probe found a blob (non-empty name) whose type is not 0.
if(!(TextLength(existing.GetName())<=0||existing.GetBlobType()==0)){
throw new ProviderException(604,"The specified blob is not a block blob.");}
ParseBlockListString(blockListString);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blockBlob,url);
AddQueryParam("comp","blocklist");
// Prefers the ETag just read, so the commit fails if the blob changed between the probe and the
// commit.
SetHeaderIfSet("If-Match",(TextLength(existing.GetETag())>0 ? existing.GetETag() : ifMatch.Value()));
// Existing metadata is re-sent unless SendMetadataOnPutBlockList asks for the Metadata collection
// instead.
AddMetadataHeaders((sendMetadataOnPutBlockList ? metadata : existingMetadata));
if(existing.IsLeased()){
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());}
// Content properties from the existing blob are copied only when the caller supplied no x-ms-blob-
// header of their own.
if(!responseHeaders.Contains("x-ms-blob-")){
SetHeaderIfSet("x-ms-blob-cache-control",existing.GetCacheControl());
SetHeaderIfSet("x-ms-blob-content-disposition",existing.GetContentDisposition());
SetHeaderIfSet("x-ms-blob-content-encoding",existing.GetContentEncoding());
SetHeaderIfSet("x-ms-blob-content-language",existing.GetContentLanguage());
SetHeaderIfSet("x-ms-blob-content-md5",existing.GetContentMD5());
SetHeaderIfSet("x-ms-blob-content-type",existing.GetContentType());}
BeginXml();
base.xmlWriter.StartElement("BlockList","");
TextBuilder typeName=new TextBuilder();
for(int i=0;i<blocks.Size();i++){
BlockItem block=(BlockItem)blocks.ItemAt(i);
FormatBlockListType(block.GetBlockType(),false,typeName);
// Ids are stored raw and encoded here, the same way UploadBlock encoded them when uploading, so
// the committed ids match the uploaded ones.
if(encodeBlockIds){
block.GetEncodedId(workBuffer);
WriteElement(typeName.Value(),workBuffer.Value());}else {
WriteElement(typeName.Value(),block.GetId());}}
base.xmlWriter.EndElement();
base.xmlWriter.Finish();
// The finally clears inBlockUpload and queued request data even when a check or the request fails.
Execute(url.Value(),5,base.xmlWriter.GetOutput());}finally{
inBlockUpload=false;
ResetRequest();}}
/// <summary>
/// Writes the request body as pages starting at writeOffset, which must be a multiple of 512; the
/// range end comes from the body length.
/// </summary>
public void UpdatePage(string pageBlob,long writeOffset){
this.CheckContainer();
ValidateName(pageBlob,"PageBlob must be specified when calling this method.",true);
if(writeOffset<0||writeOffset%512!=0)throw new ProviderException(202,"WriteOffset must be greater than or equal to 0, and a multiple of 512.");
PrepareBody();
long length=GetBodyLength(requestBody);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),pageBlob,url);
AddQueryParam("comp","page");
SetHeader("x-ms-page-write","update");
// For example, writeOffset 512 with a 1024-byte body gives "bytes=512-1535".
workBuffer.Format("bytes=%lld-%lld",new object[]{writeOffset,writeOffset+length-1});
SetHeader("x-ms-range",workBuffer.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
UploadData(url.Value(),false);}
/// <summary>
/// Sends an arbitrary request to the account, container or blob chosen by the arguments. It accepts
/// five method codes, stores the response body in requestBody, and passes an XML response on to
/// HandleResponseText.
/// </summary>
public void ExecuteRequest(string httpMethod,string blob,string body){
if(!(containerName.Length()!=0)&&TextLength(blob)>0)throw new ProviderException(202,"The Container property must be set if Blob is non-empty.");
int method=ParseMethod(httpMethod,1);
if(!(method==1||method==3||method==2||method==5||method==6))throw new ProviderException(202,"HttpMethod must be GET, HEAD, POST, PUT, or DELETE.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
// The snapshot parameter is added only when a blob is named, never for container or account
// requests.
if(!(TextLength(blob)<=0)){
AddQueryParamIfSet("snapshot",snapshot.Value());}
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
ConfigureTransfer(false,-1,false);
Transfer(url.Value(),method,body,false);
StoreResponseBody(requestBody,false);
if(base.IsXmlResponse()){
TextBuilder responseText=new TextBuilder();
GetResponseText(responseText);
HandleResponseText(responseText);}}
/// <summary>
/// Sets the container's public access level (0 none, 1 "blob", 2 "container") and replaces its
/// stored access policies with the current signedIdentifiers list in one request.
/// </summary>
public void SetContainerAccessPolicy(int publicAccess){
this.CheckContainer();
if(!(publicAccess>=0)||!(publicAccess<=2))throw new ProviderException(202,"PublicAccess must be 0, 1, or 2.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),"",url);
AddQueryParam("restype","container");
AddQueryParam("comp","acl");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
if(publicAccess>0){
SetHeader("x-ms-blob-public-access",(publicAccess==1 ? "blob" : "container"));}
BeginXml();
base.xmlWriter.StartElement("SignedIdentifiers","");
// Writes each identifier using the same field mapping ParseSignedIdentifiers reads: ObjectKey to
// Id, VersionId to Start, BucketName to Expiry, UploadId to Permission. An empty list sends an
// empty SignedIdentifiers element.
for(int i=0;i<signedIdentifiers.Size();i++){
ObjectLocation identifier=(ObjectLocation)signedIdentifiers.ItemAt(i);
base.xmlWriter.StartElement("SignedIdentifier","");
WriteElement("Id",identifier.GetObjectKey());
base.xmlWriter.StartElement("AccessPolicy","");
WriteElement("Start",identifier.GetVersionId());
WriteElement("Expiry",identifier.GetBucketName());
WriteElement("Permission",identifier.GetUploadId());
base.xmlWriter.EndElement();
base.xmlWriter.EndElement();}
base.xmlWriter.EndElement();
base.xmlWriter.Finish();
Execute(url.Value(),5,base.xmlWriter.GetOutput());}
/// <summary>
/// Restores a soft-deleted blob in the current container.
/// </summary>
public void UndeleteBlob(string blob){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParam("comp","undelete");
Execute(url.Value(),5,"");}
/// <summary>
/// Sends the content properties held in the blobs list for this blob, so ListBlobs or
/// GetBlobMetadata must have loaded it first. A property left empty is not sent.
/// </summary>
public void SetBlobProperties(string blob){
this.CheckContainer();
ValidateName(blob,"Blob must be specified when calling this method.",true);
ListingItem item=FindBlob(blob);
if(item==null){
TextBuilder message=new TextBuilder();
message.Set("Could not find an item in the Blob");
message.Append("s collection property");
message.Append(" with the specified blob name.");
throw new ProviderException(604,message.Value());}
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParam("comp","properties");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
SetHeaderIfSet("x-ms-blob-cache-control",item.GetCacheControl());
SetHeaderIfSet("x-ms-blob-content-disposition",item.GetContentDisposition());
SetHeaderIfSet("x-ms-blob-content-encoding",item.GetContentEncoding());
SetHeaderIfSet("x-ms-blob-content-language",item.GetContentLanguage());
SetHeaderIfSet("x-ms-blob-content-md5",item.GetContentMD5());
SetHeaderIfSet("x-ms-blob-content-type",item.GetContentType());
Execute(url.Value(),5,"");}
/// <summary>
/// Replaces the blob's metadata with the Metadata collection. An empty blob targets the container
/// (restype=container), and no name check is made.
/// </summary>
public void SetBlobMetadata(string blob){
this.CheckContainer();
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParamIf(TextLength(blob)==0,"restype","container");
AddQueryParam("comp","metadata");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
AddMetadataHeaders(metadata);
Execute(url.Value(),5,"");}
/// <summary>
/// newSize -1 keeps the current size. A sequence number action of 0 sends none, 1 increments, 2
/// updates and 3 takes the maximum; the new number is sent only for 2 and 3.
/// </summary>
public void SetPageBlobProperties(string pageBlob,long newSize,int sequenceNumAction,long newSequenceNum){
this.CheckContainer();
ValidateName(pageBlob,"PageBlob must be specified when calling this method.",true);
if(newSize!=-1&&!(newSize>=0&&newSize%512==0))throw new ProviderException(202,"NewSize must be -1, or a value that is greater than or equal to 0 and a multiple of 512.");
if(sequenceNumAction<0||sequenceNumAction>3)throw new ProviderException(202,"SequenceNumAction must be 0, 1, 2, or 3.");
if(sequenceNumAction>=2&&newSequenceNum<0)throw new ProviderException(202,"When SequenceNumAction is 2 or 3, NewSequenceNum must be a value in the range 0 to 2^63 - 1.");
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),pageBlob,url);
AddQueryParam("comp","properties");
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
SetHeaderIfSet("If-Match",ifMatch.Value());
if(!(newSize==-1)){
SetHeaderLong("x-ms-blob-content-length",newSize);}
if(!(sequenceNumAction==0)){
FormatSequenceNumberAction(sequenceNumAction,workBuffer);
SetHeader("x-ms-sequence-number-action",workBuffer.Value());
if(!(sequenceNumAction<2)){
SetHeaderLong("x-ms-blob-sequence-number",newSequenceNum);}}
Execute(url.Value(),5,"");}
/// <summary>
/// Adds one header per pair, prefixing x-ms-meta- when the key lacks it; for example, key "owner"
/// becomes header "x-ms-meta-owner", while "x-ms-meta-owner" is kept as is.
/// </summary>
private void AddMetadataHeaders(EntryList items){
NamePair pair;
TextBuilder name=new TextBuilder();
for(int i=0;i<items.Size();i++){
pair=(NamePair)items.ItemAt(i);
name.Set(pair.GetKey());
if(!name.StartsWith("x-ms-meta-")){
name.Set("x-ms-meta-");
name.Append(pair.GetKey());}
SetHeader(name.Value(),pair.GetValue());}}
private void BuildUrl(string container,string blob,TextBuilder url){
if(!(accountName.Length()!=0))throw new ProviderException(603,"Account must be set.");
url.Set((useHttps ? "https://" : "http://"));
url.Append(accountName.Value());
url.Append(".blob");
url.Append(endpointSuffix.Value());
url.AppendChar('/');
if(!(TextLength(container)<=0)){
url.Append(container);
if(!(TextLength(blob)<=0)){
url.AppendChar('/');
RequestSigner.AppendEncodedPath(blob,url);}}
AppendSharedAccessSignature(url);}
/// <summary>
/// Parses items such as "C:id1,U:id2,L:id3" with the current separator into block types 0, 1 and 2.
/// The blocks list is cleared before adding, and an empty string leaves blocks unchanged so
/// previously added items get committed.
/// </summary>
private void ParseBlockListString(string value){
StringList items;int i;string item;int blockType;
if(this.TextLength(value)==0)return;
items=new StringList();
Split(value,blockListSeparator.Value(),items,false,false,true);
if(items.Size()==0)throw new ProviderException(202,"Malformed block list string.");
blocks.Clear();
for(i=0;i<items.Size();i++){
item=items.ItemAt(i);
if(this.CompareStart("C:",item,2)==0){
blockType=0;
}else if(this.CompareStart("U:",item,2)==0){
blockType=1;
}else if(this.CompareStart("L:",item,2)==0){
blockType=2;
}else throw new ProviderException(202,"Malformed block list string; each item must begin with \"C:\", \"U:\", or \"L:\".");
if(!(this.TextLength(item)>2))throw new ProviderException(202,"Malformed block string; each item must include a block Id.");
AddBlockListItem(item.Substring(2),blockType);}}
/// <summary>
/// Returns the first base blob (no snapshot) whose name matches case-insensitively, or null when
/// none does.
/// </summary>
private ListingItem FindBlob(string blob){
for(int i=0;i<blobs.Size();i++){
ListingItem item=(ListingItem)blobs.ItemAt(i);
if(!(TextLength(item.GetSnapshot())!=0||CompareIgnoreCase(blob,item.GetName())!=0))return item;}
return null;}
/// <summary>
/// Issues the properties request (method code 3) for the blob or snapshot and copies the response
/// headers into item.
/// </summary>
protected internal void FetchBlobProperties(string blob,string snapshotId,ListingItem item){
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParamIfSet("snapshot",snapshotId);
Execute(url.Value(),3,"");
ApplyBlobHeaders(blob,snapshotId,item);}
/// <summary>
/// Anything other than "AppendBlob" or "PageBlob", including an empty header, is treated as a block
/// blob (0).
/// </summary>
private int ParseBlobType(string value){
if(CompareIgnoreCase(value,"AppendBlob")==0){
return 2;}
if(CompareIgnoreCase(value,"PageBlob")==0){
return 1;}
return 0;}
private void FormatBlobType(int blobType,TextBuilder result){
switch(blobType){
case 2:result.Set("AppendBlob");break;
case 1:result.Set("PageBlob");break;
default:result.Set("BlockBlob");break;}}
/// <summary>
/// The query form uses "committed"/"uncommitted"/"all", while the commit XML uses element names
/// "Committed"/"Uncommitted"/"Latest" for the same codes.
/// </summary>
private void FormatBlockListType(int blockListType,bool forQuery,TextBuilder result){
switch(blockListType){
case 2:result.Set((forQuery ? "all" : "Latest"));break;
case 1:result.Set((forQuery ? "uncommitted" : "Uncommitted"));break;
default:result.Set((forQuery ? "committed" : "Committed"));break;}}
private void FormatLeaseAction(int leaseAction,TextBuilder result){
switch(leaseAction){
case 4:result.Set("break");break;
case 3:result.Set("release");break;
case 2:result.Set("change");break;
case 1:result.Set("renew");break;
default:result.Set("acquire");break;}}
/// <summary>
/// Maps lease states to 1 through 4, and an unknown or empty value to 0.
/// </summary>
private int ParseLeaseState(string value){
if(CompareIgnoreCase(value,"broken")==0){
return 4;}
if(CompareIgnoreCase(value,"breaking")==0){
return 3;}
if(CompareIgnoreCase(value,"expired")==0){
return 2;}
if(CompareIgnoreCase(value,"leased")==0){
return 1;}
return 0;}
private int ParsePublicAccess(string value){
if(CompareIgnoreCase(value,"container")==0){
return 2;}
if(CompareIgnoreCase(value,"blob")==0){
return 1;}
return 0;}
/// <summary>
/// Code 0 and out-of-range codes clear the result; callers send the header only for codes 1 to 3.
/// </summary>
private void FormatSequenceNumberAction(int action,TextBuilder result){
switch(action){
case 3:result.Set("max");break;
case 2:result.Set("update");break;
case 1:result.Set("increment");break;
default:result.Clear();break;}}
/// <summary>
/// Reads each SignedIdentifier child by 1-based position. Id is always read, while Expiry,
/// Permission and Start are optional and left unset when absent.
/// </summary>
private void ParseSignedIdentifiers(){
if(base.TrySelect("/SignedIdentifiers")){
int count=base.ChildCount();
for(int i=1;i<=count;i++){
ObjectLocation identifier=new ObjectLocation();
SelectElement("/SignedIdentifiers",i,"/Id");
identifier.SetObjectKey(ElementText());
if(TrySelectElement("/SignedIdentifiers",i,"/AccessPolicy/Expiry")){
identifier.SetBucketName(ElementText());}
if(TrySelectElement("/SignedIdentifiers",i,"/AccessPolicy/Permission")){
identifier.SetUploadId(ElementText());}
if(TrySelectElement("/SignedIdentifiers",i,"/AccessPolicy/Start")){
identifier.SetVersionId(ElementText());}
signedIdentifiers.Add(identifier);}}}
/// <summary>
/// Resets item so no values from earlier use survive, then fills it from the current response
/// headers. Name and snapshot come from the arguments, and the sequence number is read only for
/// page blobs (type 1).
/// </summary>
private void ApplyBlobHeaders(string blob,string snapshotId,ListingItem item){
item.Reset();
item.SetAccessTier(GetResponseHeader("x-ms-access-tier"));
item.SetAccessTierChangeTime(GetResponseHeader("x-ms-access-tier-change-time"));
item.SetAccessTierInferred(CompareText("true",GetResponseHeader("x-ms-access-tier-inferred"))==0);
item.SetArchiveStatus(GetResponseHeader("x-ms-archive-status"));
item.SetCacheControl(GetResponseHeader("Cache-Control"));
item.SetContainer(containerName.Value());
item.SetContentDisposition(GetResponseHeader("Content-Disposition"));
item.SetContentEncoding(GetResponseHeader("Content-Encoding"));
item.SetContentLanguage(GetResponseHeader("Content-Language"));
item.SetContentLength(base.ParseLong(GetResponseHeader("Content-Length")));
item.SetContentMD5(GetResponseHeader("Content-MD5"));
item.SetContentType(GetResponseHeader("Content-Type"));
item.SetCreationTime(GetResponseHeader("x-ms-creation-time"));
item.SetETag(GetResponseHeader("ETag"));
item.SetLeased(CompareText("locked",GetResponseHeader("x-ms-lease-status"))==0);
item.SetInfiniteLease(CompareText("infinite",GetResponseHeader("x-ms-lease-duration"))==0);
item.SetLeaseState(ParseLeaseState(GetResponseHeader("x-ms-lease-state")));
item.SetModifiedDate(GetResponseHeader("Last-Modified"));
item.SetName(blob);
item.SetSnapshot(snapshotId);
item.SetBlobType(ParseBlobType(GetResponseHeader("x-ms-blob-type")));
if(item.GetBlobType()==1){
item.SetSequenceNumber(base.ParseLong(GetResponseHeader("x-ms-blob-sequence-number")));}}
/// <summary>
/// Walks the Blobs element of a listing response. Blob children become ListingItem entries, each
/// fired as an event along with its metadata, and BlobPrefix children are reported as prefixes.
/// </summary>
private void ParseBlobList(){
TextBuilder listContainer=new TextBuilder();
// The container name comes from the response attribute, or from the current Container property
// when the attribute is missing.
if(!TryReadAttribute("/EnumerationResults","ContainerName",listContainer)){
listContainer.CopyFrom(containerName);}
base.SelectPath("/EnumerationResults/Blobs");
int count=base.ChildCount();
TextBuilder path=new TextBuilder();
for(int i=1;i<=count;i++){
SelectChild("/EnumerationResults/Blobs",i);
if(CompareIgnoreCase("Blob",ElementName())==0){
// The current element's path is captured because each TrySelectRelative call moves the selection.
path.Set(CurrentPath());
ListingItem item=new ListingItem();
item.SetContainer((listContainer.Value()));
if(TrySelectRelative(path.Value(),"/Properties/AccessTier")){
item.SetAccessTier(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/AccessTierChangeTime")){
item.SetAccessTierChangeTime(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/AccessTierInferred")){
item.SetAccessTierInferred(ElementBool());}
if(TrySelectRelative(path.Value(),"/Properties/ArchiveStatus")){
item.SetArchiveStatus(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Cache-Control")){
item.SetCacheControl(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Content-Disposition")){
item.SetContentDisposition(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Content-Encoding")){
item.SetContentEncoding(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Content-Language")){
item.SetContentLanguage(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Content-Length")){
item.SetContentLength(ElementLong());}
if(TrySelectRelative(path.Value(),"/Properties/Content-MD5")){
item.SetContentMD5(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Content-Type")){
item.SetContentType(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Creation-Time")){
item.SetCreationTime(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/Etag")){
item.SetETag(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/LeaseStatus")){
item.SetLeased(CompareIgnoreCase("locked",ElementText())==0);}
if(TrySelectRelative(path.Value(),"/Properties/LeaseDuration")){
item.SetInfiniteLease(CompareIgnoreCase("infinite",ElementText())==0);}
if(TrySelectRelative(path.Value(),"/Properties/LeaseState")){
item.SetLeaseState(ParseLeaseState(ElementText()));}
if(TrySelectRelative(path.Value(),"/Properties/RemainingRetentionDays")){
item.SetRetentionDaysLeft(ElementInt());}
if(TrySelectRelative(path.Value(),"/Properties/Last-Modified")){
item.SetModifiedDate(ElementText());}
if(TrySelectRelative(path.Value(),"/Name")){
item.SetName(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/x-ms-blob-sequence-number")){
item.SetSequenceNumber(ElementLong());}
if(TrySelectRelative(path.Value(),"/Snapshot")){
item.SetSnapshot(ElementText());}
if(TrySelectRelative(path.Value(),"/Deleted")){
item.SetDeleted(ElementBool());}
if(TrySelectRelative(path.Value(),"/Properties/DeletedTime")){
item.SetSoftDeleteTime(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/BlobType")){
item.SetBlobType(ParseBlobType(ElementText()));}
blobs.Add(item);
FireBlobList(item.GetName(),item.GetContainer(),item.GetBlobType(),item.GetSnapshot(),item.GetContentLength(),item.GetContentType(),item.GetCreationTime(),item.GetModifiedDate(),item.GetETag(),item.IsDeleted(),item.IsLeased(),item.GetLeaseState());
// Metadata is only fired as events, not stored in the metadata list. path is overwritten here,
// which is harmless because the next iteration sets it again.
if(listWithMetadata&&TrySelectRelative(path.Value(),"/Metadata")&&base.ChildCount()>0){
path.Set(CurrentPath());
int metadataCount=base.ChildCount();
for(int j=1;j<=metadataCount;j++){
SelectChild(path.Value(),j);
// Entries named x-ms-invalid-name are skipped.
if(CompareIgnoreCase("x-ms-invalid-name",ElementName())!=0){
FireMetadataList(item.GetContainer(),item.GetName(),item.GetSnapshot(),ElementName(),ElementText());}}}}else{
if(CompareIgnoreCase("BlobPrefix",ElementName())==0){
SelectElement("/EnumerationResults/Blobs",i,"/Name");
if(storePrefixList){
prefixList.Append(ElementText());}
FirePrefixList(ElementText());}}}}
/// <summary>
/// Committed blocks are added before uncommitted ones, with types 0 and 1.
/// </summary>
private void ParseBlockList(){
blocks.Clear();
ParseBlocks("/BlockList/CommittedBlocks",0);
ParseBlocks("/BlockList/UncommittedBlocks",1);}
/// <summary>
/// When EncodeBlockIds is on, names are base64-decoded back to the raw ids that UploadBlock
/// encoded, so ids round-trip between listing and commit.
/// </summary>
private void ParseBlocks(string path,int blockType){
if(base.TrySelect(path)){
int count=base.ChildCount();
for(int i=1;i<=count;i++){
BlockItem block=new BlockItem();
SelectElement(path,i,"/Name");
if(encodeBlockIds){
workBuffer.Set(ElementText());
workBuffer.DecodeBase64();
block.SetId(workBuffer.Value());}else {
block.SetId(ElementText());}
SelectElement(path,i,"/Size");
block.SetSize(ElementInt());
block.SetBlockType(blockType);
blocks.Add(block);
FireBlockList(block.GetId(),block.GetBlockType(),block.GetSize());}}}
/// <summary>
/// Fills a container item from the current response headers; the name comes from the argument
/// because the headers do not carry it.
/// </summary>
private void ApplyContainerHeaders(string name,ContainerItem container){
container.Reset();
container.SetETag(GetResponseHeader("ETag"));
container.SetHasImmutabilityPolicy(CompareText("true",GetResponseHeader("x-ms-has-immutability-policy"))==0);
container.SetHasLegalHold(CompareText("true",GetResponseHeader("x-ms-has-legal-hold"))==0);
container.SetLeased(CompareText("locked",GetResponseHeader("x-ms-lease-status"))==0);
container.SetInfiniteLease(CompareText("infinite",GetResponseHeader("x-ms-lease-duration"))==0);
container.SetLeaseState(ParseLeaseState(GetResponseHeader("x-ms-lease-state")));
container.SetModifiedDate(GetResponseHeader("Last-Modified"));
container.SetName(name);
container.SetPublicAccess(ParsePublicAccess(GetResponseHeader("x-ms-blob-public-access")));}
/// <summary>
/// Parses each container child into the containers list and fires container and metadata events,
/// using the same relative-path pattern as ParseBlobList.
/// </summary>
private void ParseContainerList(){
base.SelectPath("/EnumerationResults/Containers");
int count=base.ChildCount();
TextBuilder path=new TextBuilder();
for(int i=1;i<=count;i++){
SelectChild("/EnumerationResults/Containers",i);
path.Set(CurrentPath());
ContainerItem container=new ContainerItem();
if(TrySelectRelative(path.Value(),"/Properties/Etag")){
container.SetETag(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/HasImmutabilityPolicy")){
container.SetHasImmutabilityPolicy(ElementBool());}
if(TrySelectRelative(path.Value(),"/Properties/HasLegalHold")){
container.SetHasLegalHold(ElementBool());}
if(TrySelectRelative(path.Value(),"/Properties/LeaseStatus")){
container.SetLeased(CompareIgnoreCase("locked",ElementText())==0);}
if(TrySelectRelative(path.Value(),"/Properties/LeaseDuration")){
container.SetInfiniteLease(CompareIgnoreCase("infinite",ElementText())==0);}
if(TrySelectRelative(path.Value(),"/Properties/LeaseState")){
container.SetLeaseState(ParseLeaseState(ElementText()));}
if(TrySelectRelative(path.Value(),"/Properties/Last-Modified")){
container.SetModifiedDate(ElementText());}
if(TrySelectRelative(path.Value(),"/Name")){
container.SetName(ElementText());}
if(TrySelectRelative(path.Value(),"/Properties/PublicAccess")){
container.SetPublicAccess(ParsePublicAccess(ElementText()));}
containers.Add(container);
FireContainerList(container.GetName(),container.GetETag(),container.GetModifiedDate(),container.GetLeased(),container.GetPublicAccess());
if(listWithMetadata&&TrySelectRelative(path.Value(),"/Metadata")&&base.ChildCount()>0){
path.Set(CurrentPath());
int metadataCount=base.ChildCount();
for(int j=1;j<=metadataCount;j++){
SelectChild(path.Value(),j);
if(CompareIgnoreCase("x-ms-invalid-name",ElementName())!=0){
FireMetadataList(container.GetName(),"","",ElementName(),ElementText());}}}}}
/// <summary>
/// Every field is overwritten from the latest response, so headers missing from it leave the value
/// the header lookup returns for absent headers.
/// </summary>
private void ReadCopyStatus(){
copyId.Set(GetResponseHeader("x-ms-copy-id"));
copyProgress.Set(GetResponseHeader("x-ms-copy-progress"));
copyStatus.Set(GetResponseHeader("x-ms-copy-status"));
copyStatusDesc.Set(GetResponseHeader("x-ms-copy-status-description"));}
/// <summary>
/// Copies every x-ms-meta- response header into target without its 10-character prefix; for
/// example, "x-ms-meta-owner: a" becomes pair ("owner", "a").
/// </summary>
private void ReadMetadataHeaders(EntryList target){
TextBuilder name=new TextBuilder();EntryList headers=this.GetResponseHeaderList();
for(int i=0;i<headers.Size();i++){
KeyValueItem header=(KeyValueItem)headers.ItemAt(i);
name.Set(header.GetKey());
if(name.StartsWith("x-ms-meta-")){
name.SkipStart(10);
NamePair pair=new NamePair();
pair.SetKey(name.Value());
pair.SetValue(header.GetValue());
target.Add(pair);}}}
/// <summary>
/// Each child becomes a Progress whose enabled flag marks a ClearRange. Start is stored with
/// SetOffset and End with SetSize, so the size field holds the inclusive end byte, not a length.
/// </summary>
private void ParsePageList(){
pageRanges.Clear();
base.SelectPath("/PageList");
int count=base.ChildCount();
for(int i=1;i<=count;i++){
Progress range=new Progress();
SelectChild("/PageList",i);
range.SetEnabled(CompareIgnoreCase("ClearRange",ElementName())==0);
SelectElement("/PageList",i,"/Start");
range.SetOffset(ElementLong());
SelectElement("/PageList",i,"/End");
range.SetSize(ElementLong());
pageRanges.Add(range);}}
/// <summary>
/// Uploads one block, either from the given data buffer or, when data is null, from the request
/// body. The id actually sent is written to encodedId.
/// </summary>
private void UploadBlock(string blob,string blockId,TextBuilder encodedId,ByteBuffer data){
TextBuilder url=new TextBuilder();
BuildUrl(containerName.Value(),blob,url);
AddQueryParam("comp","block");
encodedId.Clear();
if(encodeBlockIds){
encodedId.SetBase64(blockId,TextLength(blockId));}else {
encodedId.Set(blockId);}
AddQueryParam("blockid",encodedId.Value());
SetHeaderIfSet("x-ms-lease-id",leaseId.Value());
if(!(data==null)){
SendRequest(url.Value(),5,data.ToArray(),data.Length(),false);}else {
UploadData(url.Value(),false);}
// The raw id is added with type 1 (uncommitted), so a later commit with AutoAddBlocks on includes
// every block uploaded since the list was last cleared.
if(autoAddBlocks){
AddBlockListItem(blockId,1);}}
/// <summary>
/// Sends the request body, or upload source, in one request. When allowed and ShouldUseTempFile
/// agrees, the data is staged in a temp file whose size replaces the length. Cleanup and temp-file
/// deletion run in finally.
/// </summary>
private void UploadData(string url,bool allowTempFile){
PrepareBody();
TextBuilder tempFile=new TextBuilder();
bool usedTempFile=false;
long length=GetBodyLength(requestBody);
if(allowTempFile&&(length>0||uploadSource!=null)&&ShouldUseTempFile()){
GetTempFileName(tempFile);
WriteTempFile(tempFile.Value(),true,requestBody,uploadSource);
usedTempFile=true;
length=GetFileSize(tempFile.Value());}
// The temp file path decides the route: an empty path sends the in-memory bytes, otherwise the
// signer gets the file length and Execute is called without a body.
bool fromMemory=IsPathEmpty(tempFile.Value());
try{
SetContentLength(length);
if(fromMemory){
SendRequest(url,5,requestBody.ToArray(),requestBody.Length(),false);}else {
signer.SetContentLength(length);
Execute(url,5,"");}}finally{
CleanupBody();
if(usedTempFile)DeleteTempFile(tempFile.Value());}}
/// <summary>
/// Uploads a block blob as fragments and commits them. Fragmenting is skipped when uploadedBytes
/// already covers length, and blocks are kept when resuming. SendMetadataOnPutBlockList and
/// EncodeBlockIds are forced for the commit and restored in finally.
/// </summary>
private void UploadInBlocks(string blob,long length){
TextBuilder tempFile=new TextBuilder();
bool usedTempFile=false;
bool savedSendMetadata=sendMetadataOnPutBlockList;
bool savedEncode=encodeBlockIds;
try{
inBlockUpload=true;
ResetProgress();
if(!(uploadedBytes>=length)){
if(uploadedBytes==0){
// A fresh upload (uploadedBytes 0) drops stale blocks; a resumed one keeps the ids already
// uploaded.
blocks.Clear();}
if((length>0||uploadSource!=null)&&ShouldUseTempFile()){
GetTempFileName(tempFile);
WriteTempFile(tempFile.Value(),true,requestBody,uploadSource);
usedTempFile=true;
length=GetFileSize(tempFile.Value());}
// Must be set before UploadFragments, because OnFragmentWritten reads it for each block.
uploadBlobName.Set(blob);
UploadFragments(length,requestBody,tempFile.Value());}
sendMetadataOnPutBlockList=sendMetadata;
encodeBlockIds=true;
CommitBlockList(blob,"");
// Reset only after a successful commit, so a failure leaves uploadedBytes for a later PutBlob to
// resume from.
uploadedBytes=0;}finally{
sendMetadataOnPutBlockList=savedSendMetadata;
encodeBlockIds=savedEncode;
inBlockUpload=false;
uploadBlobName.Clear();
if(usedTempFile)DeleteTempFile(tempFile.Value());
ResetRequest();}}
/// <summary>
/// Throws 604 when no container is set; almost every container or blob operation calls this first.
/// </summary>
private void CheckContainer(){
if(containerName.Length()==0)throw new ProviderException(604,"The Container property must be set before calling this method.");}
/// <summary>
/// Called for each fragment during UploadInBlocks. It uploads the fragment as a new block with an
/// id from NextBlockId and counts its bytes. Auto-add and encoding are forced on so the commit can
/// list the block, then restored in finally.
/// </summary>
protected internal override void OnFragmentWritten(ByteBuffer data,long offset){
bool savedAutoAdd=autoAddBlocks;
bool savedEncode=encodeBlockIds;
autoAddBlocks=encodeBlockIds=true;
try{
TextBuilder blockId=new TextBuilder();
NextBlockId(blockId);
UploadBlock(uploadBlobName.Value(),blockId.Value(),workBuffer,data);
uploadedBytes+=data.Length();}finally{
autoAddBlocks=savedAutoAdd;
encodeBlockIds=savedEncode;}}
/// <summary>
/// Adds each custom entry as a query parameter; with skipExisting true, names already queued are
/// left alone.
/// </summary>
private void AddCustomQueryParams(bool skipExisting){
for(int i=0;i<customHeaders.Size();i++){
HeaderEntry entry=(HeaderEntry)customHeaders.ItemAt(i);
if(!(skipExisting&&ContainsEntry(base.queryParams,entry.GetName()))){
AddQueryParam(entry.GetName(),entry.GetValue());}}}
/// <summary>
/// Appends the stored signature to url after cutting everything up to and including its first '?';
/// for example, "?sv=x&amp;sig=y" is appended as "sv=x&amp;sig=y", after '?' or '&amp;' depending
/// on url.
/// </summary>
private void AppendSharedAccessSignature(TextBuilder url){
if(!(TextLength(GetSharedAccessSignature())<=0)){
TextBuilder signature=new TextBuilder();
signature.Set(GetSharedAccessSignature());
int index=signature.IndexOf('?');
if(!(index<=-1)){
signature.SkipStart(index+1);}
index=url.IndexOf('?');
if(index==-1){
url.Append("?");
}else {
url.Append("&");}
url.Append(signature.Value());}}
/// <summary>
/// Moves any query string already in url into the queued query parameters, then rebuilds one query
/// from the full queue. For example, "…/c?a=1&amp;=x&amp;b" queues a="1" and b="" and drops "=x",
/// before the queue is written back encoded.
/// </summary>
private void BuildRequestUrl(string url,TextBuilder result){
result.Set(url);
result.NormalizeUrl();
int index=result.IndexOf('?');
if(!(index<=-1)){
StringList pairs=new StringList();
SplitInto(result.SubstringFrom(index+1),"&",pairs);
result.Keep(0,index);
TextBuilder name=new TextBuilder();
TextBuilder value=new TextBuilder();
for(int i=0;i<pairs.Size();i++){
name.Set(pairs.ItemAt(i));
int equalsIndex=name.IndexOf('=');
if(!(equalsIndex>=0&&equalsIndex<name.Length()-1)){
value.Clear();}else {
if(!(equalsIndex<=0)){
value.Set(name.SubstringFrom(equalsIndex+1));
value.UrlDecode();
name.Keep(0,equalsIndex);}else continue;}
AddQueryParam(name.Value(),value.Value());}}
for(int i=0;i<base.queryParams.Size();i++){
HeaderEntry entry=(HeaderEntry)base.queryParams.ItemAt(i);
result.AppendChar((i>0 ? '&' : '?'));
result.AppendEncoded(entry.GetName());
result.AppendChar('=');
result.AppendEncoded(entry.GetValue());}}
/// <summary>
/// Adds the version header, then parses the extra header text line by line. A line without a colon
/// continues the previous header, joined with a space, and such lines before any header are
/// ignored.
/// </summary>
private void AddRequestHeaders(){
TextBuilder line=new TextBuilder();
SetHeader("x-ms-version","2019-02-02");
LineReader reader=new LineReader();
HeaderEntry entry=null;
reader.Load(responseHeaders.Value(),"\r\n");
reader.SetSkipEmpty(true);
while(reader.MoveNext()){
line.Set(reader.Current());
int colon=line.IndexOf(':');
if(!(colon<0)){
entry=new HeaderEntry();
entry.SetNameFromPrefix(line.Value(),colon);
line.RemoveStart(colon+1);
line.Trim();
entry.SetValue(line.Value());
requestHeaders.Add(entry);}else {
if(!(entry==null)){
line.Trim();
entry.AppendValue(" ");
entry.AppendValue(line.Value());}}}}
/// <summary>
/// Without a client request id, a signature is computed over the method, final URL, query
/// parameters and headers; when one is set, its value is used as the Authorization value unchanged.
/// </summary>
private void SignRequest(int method,string url){
if(clientRequestId.Length()==0){
TextBuilder methodName=new TextBuilder();
TextBuilder authorization=new TextBuilder();
GetMethodName(method,methodName);
signer.SetCredentials(accountName.Value(),accessKey.Value());
signer.Sign(methodName.Value(),url,base.queryParams,requestHeaders,authorization);
SetAuthorization(authorization.Value());}else {
SetAuthorization(clientRequestId.Value());}}
private void WriteRequestHeaders(){
TextBuilder text=new TextBuilder();
HeaderEntry entry=null;
for(int i=0;i<requestHeaders.Size();i++){
entry=(HeaderEntry)requestHeaders.ItemAt(i);
text.Append(entry.GetName());
text.Append(": ");
text.Append(entry.GetValue());
text.Append("\r\n");}
base.SetRequestHeaderText(text.Value());}
/// <summary>
/// Common path for every request. Custom query parameters are merged and the URL is rebuilt before
/// headers are gathered, and signing comes after both because the signature covers the final URL
/// and headers. A negative length means the whole body.
/// </summary>
protected internal override void SendData(string url,int method,byte[] body,int length,bool flag){
if(!(length>=0))length=body.Length;
try{
TextBuilder requestUrl=new TextBuilder();
AddCustomQueryParams(false);
BuildRequestUrl(url,requestUrl);
AddRequestHeaders();
if(!(length<=0)){
signer.SetContentLength((long)length);}
SignRequest(method,requestUrl.Value());
this.WriteRequestHeaders();
base.SetRequestUrl(requestUrl.Value());
SetBody(body,0,length);
Transmit(method,flag);}finally{
// Progress is kept during block uploads so it accumulates across blocks; queued request data is
// always cleared so the next call starts empty.
if(!(inBlockUpload))ResetProgress();
ClearRequestData();
ResetRequest();}}
/// <summary>
/// Clears the authorization, status, header text and operation left from the finished request.
/// </summary>
protected internal override void FinishTransfer(){
base.FinishTransfer();
SetAuthorization("");
base.SetResponseStatus("");
base.SetRequestHeaderText("");
this.SetOperation("");}
/// <summary>
/// Throws only when the response carries x-ms-error-code. The message combines that code with the
/// status description, and AuthenticationFailed maps to 603, any other code to 600.
/// </summary>
protected internal override void OnErrorResponse(){
string errorCode=GetResponseHeader("x-ms-error-code");
if(TextLength(errorCode)<=0)return;
TextBuilder message=new TextBuilder();
try{
message.Format("Server Error [%s]: ",new object[]{errorCode});
// A failure while formatting is swallowed; if that leaves the message empty, no exception is
// raised here.
message.Append(DescribeStatus(GetStatusCode()));}catch(System.Exception){}
if(!(message.Length()<=0)){
if(message.Contains("AuthenticationFailed")){
throw new ProviderException(603,message.Value());}
throw new ProviderException(600,message.Value());}}
/// <summary>
/// Always throws. It builds the message from the Error XML body (Code, plus Message, Reason,
/// HeaderName and QueryParameterName when present) and falls back to the raw response text when
/// parsing fails.
/// </summary>
protected internal override void WriteRequestLog(TextBuilder response){
TextBuilder message=new TextBuilder();
ResetXmlReader();
try{
base.xmlReader.SetInput(response.Value());
base.xmlReader.Parse();
base.SelectPath("/Error/Code");
message.Format("Server Error [%s]",new object[]{ElementText()});
if(base.TrySelect("/Error/Message")){
message.Append(": ");
message.Append(ElementText());}
if(base.TrySelect("/Error/Reason")){
message.Append(" (Reason: ");
message.Append(ElementText());
message.AppendChar(')');}
if(base.TrySelect("/Error/HeaderName")){
message.Append(" (HeaderName: ");
message.Append(ElementText());
message.AppendChar(')');}
if(base.TrySelect("/Error/QueryParameterName")){
message.Append(" (QueryParameterName: ");
message.Append(ElementText());
message.AppendChar(')');}}catch(System.Exception){
message.Assign(response.RawValue());}
if(message.Contains("AuthenticationFailed")){
throw new ProviderException(603,message.Value());}
throw new ProviderException(600,message.Value());}
/// <summary>
/// Each Fire method forwards its arguments to the owner's listener and does nothing when there is
/// none.
/// </summary>
public void FireBlobList(string name,string container,int blobType,string snapshotId,long contentLength,string contentType,string creationTime,string modifiedDate,string etag,bool deleted,bool leased,int leaseState){
if(!(listener==null)){
listener.FireBlobList(name,container,blobType,snapshotId,contentLength,contentType,creationTime,modifiedDate,etag,deleted,leased,leaseState);}}
public void FireBlockList(string id,int blockType,int size){
if(!(listener==null)){
listener.FireBlockList(id,blockType,size);}}
public void FireContainerList(string name,string etag,string modifiedDate,bool leased,int publicAccess){
if(!(listener==null)){
listener.FireContainerList(name,etag,modifiedDate,leased,publicAccess);}}
public override void FireFragmentComplete(int fragment,int fragmentCount,bool[] cancel){
if(!(listener==null)){
listener.FireFragmentComplete(fragment,fragmentCount,cancel);}}
public void FireMetadataList(string container,string blob,string snapshotId,string name,string value){
if(!(listener==null)){
listener.FireMetadataList(container,blob,snapshotId,name,value);}}
public void FirePrefixList(string value){
if(!(listener==null)){
listener.FirePrefixList(value);}}}}
