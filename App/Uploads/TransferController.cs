/*
 * Routes remote file operations (upload, download, delete, rename, listing, and directory create
 * and remove) to one of fourteen provider clients, chosen by a numeric provider code. Each public
 * action goes to RunAction, which refuses to start while another action runs and marks the
 * controller busy. It then lets PrepareProvider create or reuse the client and push the stored
 * settings into it, and calls the private method for that action. Those methods resolve names
 * against the directory kept by ChangeRemoteDirectory and, for codes 0, 7 and 8, split bucket from
 * key. Client events return through the Notify methods and AddDirListItem, and are forwarded to
 * the owner's sink.
 */
using System;

namespace App.Uploads {
  /// <summary>
  /// Single front end over every storage provider. Each action goes through one provider client
  /// chosen by the serviceProvider code. Client events come back through the Notify* methods and
  /// are passed on to the owner's ITransferEvents sink.
  /// </summary>
  internal sealed class TransferController:HttpClientBase,ITransferEvents,IFileTransferClient {
    /// <summary>
    /// When true, a download may run with no local file and no download stream, and every
    /// NotifyTransfer call also calls DiscardChunk on the active client.
    /// </summary>
    private bool allowTransferEventOnly=false;
    /// <summary>
    /// Handed unchanged to the client's SetEncryptionAlgorithm during PrepareProvider. This class
    /// only stores the number and never tests it, and no configuration name reads or writes it.
    /// </summary>
    private int encryptionAlgorithm=0;
    /// <summary>
    /// Passed as the ignoreCase argument of MatchesMask when AddDirListItem filters listing entries
    /// by RemoteFile. It can only be changed through the IgnoreFileMaskCasing configuration name,
    /// and ResetState puts it back to true.
    /// </summary>
    private bool ignoreFileMaskCasing=true;
    /// <summary>
    /// Read only by the code 1 branch of UploadRemoteFile, and there only when the target already
    /// exists and Overwrite is true. In that case it chooses UploadNewVersion on the existing path
    /// over deleting the item and uploading it anew.
    /// </summary>
    private bool newVersionOnOverwrite=false;
    /// <summary>
    /// Pushed into the client by PrepareProvider and also tested here directly: by
    /// DownloadRemoteFile for an existing local file, and by UploadRemoteFile for codes that probe
    /// for an existing remote item. Codes 9, 12, 13 and 14 instead receive it as an argument of
    /// their upload call.
    /// </summary>
    private bool overwrite=false;
    /// <summary>
    /// Read by AddDirListItem indirectly through the listing calls. For the bucket-style providers,
    /// non-recursive listing is the only case where SetIfMatch gets the "/" value.
    /// </summary>
    protected internal bool recursiveDirList=false;
    /// <summary>
    /// Provider code. SetServiceProvider accepts 0 to 14, excluding 5. Each accepted value has a
    /// client field below and a case in every switch of this class.
    /// </summary>
    private int serviceProvider=0;
    /// <summary>
    /// Only passed to the client in PrepareProvider. UploadRemoteFile overrides it with SetStartByte(0) for
    /// every provider, so a nonzero StartByte takes effect on the download path only.
    /// </summary>
    private long startByte=0;
    /// <summary>
    /// Credential holder read again by PrepareProvider on each action. Which getters are used
    /// depends on the code: for instance access and secret key for 0, 7, 8, 13 and 14, access key
    /// and account for 6 and 11, and an application key pair for 12. SetSettings swaps the
    /// reference, and ResetState clears whichever object is current at that moment.
    /// </summary>
    private NativeCloudStorageAccount settings=new NativeCloudStorageAccount();
    /// <summary>
    /// Holds the entries of the most recent listing only. The field is never reassigned, only
    /// cleared, so the instance returned by GetDirList keeps reflecting later listings and resets.
    /// </summary>
    private EntryList dirList=new EntryList();
    /// <summary>
    /// Read by PrepareProvider as the authorization text for codes 1, 2, 3 and 4, as the secret key
    /// buffer for code 9, and as the argument of ContainsName for code 10. The remaining codes
    /// never read it.
    /// </summary>
    private TextBuilder localPath=new TextBuilder();
    /// <summary>
    /// Output pattern that FormatDate applies to each listing time. It is reachable only through
    /// the DateFormat configuration name, and ResetState restores the default pattern.
    /// </summary>
    private TextBuilder dateFormat=new TextBuilder();
    /// <summary>
    /// The three encryption texts (password, IV and key) are copied into the active client on every
    /// action. Any one of them being non-empty also lifts DownloadRemoteFile's rule that the local
    /// file must exist before a resumed download.
    /// </summary>
    private TextBuilder encryptionPassword=new TextBuilder();
    private TextBuilder encryptionIv=new TextBuilder();
    private TextBuilder encryptionKey=new TextBuilder();
    /// <summary>
    /// Never reassigned: SetLocalFile copies into it, SetLocalFilePath changes its path, and
    /// PrepareProvider hands this same object to the client's SetLocalFile. Its length is what the
    /// download and upload checks test for "no local file".
    /// </summary>
    private LocalFileInfo localFile=new LocalFileInfo();
    /// <summary>
    /// Compared with the client's own localHost value in ApplyLocalHost, and sent only when the two
    /// differ.
    /// </summary>
    private TextBuilder localHost=new TextBuilder();
    /// <summary>
    /// Names the remote item for download, upload and rename, and is also the name mask
    /// AddDirListItem uses during listings. SetRemoteFile stores it with backslashes turned into
    /// slashes.
    /// </summary>
    private TextBuilder remoteFile=new TextBuilder();
    /// <summary>
    /// Joined form of remotePathParts. Parts a and b give "/a/b", and no parts give the empty
    /// string, which stands for the root. Each segment is added after its own "/", so the text
    /// never ends in a slash.
    /// </summary>
    private TextBuilder remoteDirectory=new TextBuilder();
    /// <summary>
    /// Segment list behind remoteDirectory. ChangeRemoteDirectory edits it and then rebuilds
    /// remoteDirectory from it, and ResetState empties both.
    /// </summary>
    private StringList remotePathParts=new StringList();
    /// <summary>
    /// proxy and firewall are created in the constructor and left alone by ResetState. Both reach
    /// the client before each action, proxy through ApplyProxySettings and firewall through
    /// SetFirewall.
    /// </summary>
    private ProxySettings proxy;
    private FirewallSettings firewall;
    /// <summary>
    /// sslSettings and sslProvider start as null, because neither the constructor nor ResetState
    /// assigns them, and are passed to the client as they are. remoteInfo is replaced on each
    /// PrepareProvider with the client's GetServerCert result, read before the action's own request
    /// runs.
    /// </summary>
    private SslSettings sslSettings;
    private SslSettings sslProvider;
    private SslSettings remoteInfo;
    /// <summary>
    /// The provider clients are created lazily, on first use in PrepareProvider or
    /// GetConfigurationValue. After that they are reused across actions until ResetState clears
    /// them.
    /// </summary>
    private PartUploadHandler s3Client=null;
    /// <summary>
    /// The switches map codes to fields as follows: 0 s3Client, 1 cloudDriveClient, 2
    /// cloudSyncClient, 3 googleDriveClient, 4 sessionClient, 6 azureBlobClient, 7
    /// objectStorageClient, 8 digitalOceanClient, 9 googleStorageClient, 10 hdfsClient, 11
    /// azureFileClient, 12 b2Client, 13 ibmClient and 14 linodeClient. A field keeps its client
    /// when the code changes.
    /// </summary>
    private AzureBlobStore azureBlobClient=null;
    private AzureFileStore azureFileClient=null;
    private BucketStore b2Client=null;
    private BoxClient cloudDriveClient=null;
    private DigitalOceanClient digitalOceanClient=null;
    private DropboxAdapter cloudSyncClient=null;
    private RemotePathResolver googleDriveClient=null;
    private GoogleStorageClient googleStorageClient=null;
    private HdfsSyncClient hdfsClient=null;
    private IbmStorageClient ibmClient=null;
    private LinodeStorageClient linodeClient=null;
    private SessionCommand sessionClient=null;
    private WasabiClient objectStorageClient=null;
    /// <summary>
    /// Zero means idle. RunAction sets this to the running action code, and AddDirListItem accepts
    /// entries only while it equals 7.
    /// </summary>
    private int currentAction=0;
    /// <summary>
    /// Forwarded to the client's SetDownloadStream on every download, including when it is null,
    /// and not read anywhere else. ResetState drops it.
    /// </summary>
    private TransferStream downloadStream=null;
    /// <summary>
    /// Passed to the client before every upload. CreateRemoteDirectory sets the client's upload
    /// stream to null for codes that write an object, and the next upload passes this value in
    /// again.
    /// </summary>
    private TransferStream uploadStream=null;
    /// <summary>
    /// Assigned once in the constructor and kept across Reset, so the owner keeps receiving events
    /// after a Reset.
    /// </summary>
    private ITransferEvents eventSink=null;
#pragma warning disable 67
    /// <summary>
    /// The owner gets events only if it implements ITransferEvents. Otherwise eventSink stays null
    /// and every Fire* method returns without doing anything.
    /// </summary>
    public TransferController(object owner,object component):base(component){
      // The owner may be any object. An owner that is not an ITransferEvents raises no error; it
      // only means no events leave this controller.
      if (owner is ITransferEvents) {
        eventSink=(ITransferEvents)owner;
      }
      // Proxy and firewall objects are created here and not in ResetState, so Reset keeps the
      // caller's proxy, firewall and SSL settings.
      proxy=(ProxySettings)new ProxySettings();
      firewall=(FirewallSettings)new FirewallSettings();
      // Running ResetState last initializes the per-action fields through the same code Reset
      // uses, including the default DateFormat pattern.
      this.ResetState();
    }

    /// <summary>
    /// Returns every per-action setting to its default and drops all provider clients. The next
    /// action therefore builds a new client with new event wiring. Proxy, firewall, sslSettings and
    /// sslProvider are left as they are.
    /// </summary>
    private void ResetState(){
      // Configuration-only flags such as AllowTransferEventOnly and IgnoreFileMaskCasing are reset
      // too, so Reset also undoes values set through GetConfigurationValue.
      this.allowTransferEventOnly=false;
      // Reset does not call EnsureIdle, so this marks the controller idle even when it is called
      // while an action is running.
      currentAction=0;
      downloadStream=null;
      encryptionAlgorithm=0;
      ignoreFileMaskCasing=true;
      newVersionOnOverwrite=false;
      overwrite=false;
      recursiveDirList=false;
      remotePathParts.RemoveAll();
      // Back to code 0, so actions after a Reset use provider 0 until SetServiceProvider picks
      // another code.
      serviceProvider=0;
      startByte=0;
      uploadStream=null;
      // The client references are dropped without calling Abort or Disconnect. The next
      // PrepareProvider or configuration call builds a new client and a new bridge.
      s3Client=null;
      azureBlobClient=null;
      azureFileClient=null;
      cloudDriveClient=null;
      b2Client=null;
      digitalOceanClient=null;
      cloudSyncClient=null;
      googleDriveClient=null;
      googleStorageClient=null;
      hdfsClient=null;
      ibmClient=null;
      linodeClient=null;
      sessionClient=null;
      objectStorageClient=null;
      // Clear acts on the current settings object, which may be one that a caller passed to
      // SetSettings and still holds.
      settings.Clear();
      localPath.Clear();
      // Default output pattern for listing times. An empty DateFormat makes FormatDate leave
      // provider times unchanged.
      dateFormat.Assign("yyyy-MM-dd'T'HH:mm:ss");
      dirList.Clear();
      encryptionPassword.Clear();
      encryptionIv.Clear();
      encryptionKey.Clear();
      localFile.Clear();
      this.localHost.Clear();
      remoteFile.Clear();
      remoteDirectory.Clear();
    }
    public string GetLocalPath(){
      return localPath.GetString();
    }
    public void SetLocalPath(string value){
      localPath.Assign(value);
    }
    public int GetEncryptionAlgorithm(){
      return encryptionAlgorithm;
    }
    public void SetEncryptionAlgorithm(int value){
      encryptionAlgorithm=value;
    }
    public string GetEncryptionIv(){
      return encryptionIv.GetString();
    }
    public void SetEncryptionIv(string value){
      encryptionIv.Assign(value);
    }
    public string GetEncryptionKey(){
      return encryptionKey.GetString();
    }
    public void SetEncryptionKey(string value){
      encryptionKey.Assign(value);
    }
    public string GetEncryptionPassword(){
      return encryptionPassword.GetString();
    }
    public void SetEncryptionPassword(string value){
      encryptionPassword.Assign(value);
    }
    /// <summary>
    /// Also false while PrepareProvider runs, because RunAction sets the action code before setup.
    /// An event handler therefore sees busy during every part of an action.
    /// </summary>
    public bool IsIdle(){
      return currentAction==0;
    }
    /// <summary>
    /// Returns the path text, the same value as GetLocalFilePath, and not the LocalFileInfo object
    /// that SetLocalFile accepts.
    /// </summary>
    public string GetLocalFile(){
      return GetLocalFilePath();
    }
    /// <summary>
    /// Changes only the path. A download or upload stream set earlier stays in place and is still
    /// passed to the client.
    /// </summary>
    public void SetLocalFilePath(string value){
      localFile.SetPath(value);
    }
    public string GetLocalFilePath(){
      return localFile.GetPath();
    }
    /// <summary>
    /// Same backing object as SetLocalFilePath. Both setters write through localFile.
    /// </summary>
    public void SetLocalFile(LocalFileInfo value){
      // Writes into the existing instance instead of storing the argument. The object that
      // PrepareProvider hands to clients is therefore the one that changes.
      localFile.CopyFrom(value);
    }
    public string GetLocalHost(){
      return this.localHost.GetString();
    }
    public void SetLocalHost(string value){
      this.localHost.Assign(value);
    }
    public bool GetOverwrite(){
      return overwrite;
    }
    public void SetOverwrite(bool value){
      overwrite=value;
    }
    public string GetRemoteFile(){
      return remoteFile.GetString();
    }
    /// <summary>
    /// For example, "docs\\a.txt" is stored as "docs/a.txt", which ResolveRemotePath later treats
    /// as a relative path with a subfolder. A value starting with "/" is taken as absolute.
    /// </summary>
    public void SetRemoteFile(string value){
      remoteFile.Assign(value);
      remoteFile.Replace("\\","/");
    }
    public string GetRemoteDirectory(){
      return remoteDirectory.GetString();
    }
    /// <summary>
    /// Refuses to run during an action (error 143). The result is kept in two forms: the segment
    /// list remotePathParts and the rebuilt string remoteDirectory. Both are updated together, so
    /// they never disagree after this method returns.
    /// </summary>
    public void ChangeRemoteDirectory(string directory){
      TextBuilder path=new TextBuilder();
      // Checked before any parsing, so the stored directory is left untouched when the controller
      // is busy.
      this.EnsureIdle();
      path.Assign(directory);
      path.Replace("\\","/");
      // Any other input takes the else branch, which resets to the root: empty string and both
      // fields cleared.
      if (path.Length()>0 && !path.EqualsText("/")) {
        StringList parts=new StringList();
        // Tested before splitting, because the parts that SplitPath returns carry no separators
        // and cannot tell "/a" from "a".
        bool isAbsolute=path.StartsWith("/");
        // SplitPath drops empty segments, so repeated separators add no empty parts.
        this.SplitPath(path.GetString(),"/",parts);
        // An absolute path replaces the current segments completely. A relative path is applied on
        // top of them.
        if (isAbsolute) {
          // Example: "/x//y" leaves segments x and y, whatever was stored before, and the
          // directory becomes "/x/y".
          remotePathParts.RemoveAll();
          for (int i=0; i<parts.Size(); i++) {
            remotePathParts.Append(parts.ItemAt(i));
          }
        } else {
          // Example: with segments a and b stored, "../c/./d" gives the parts "..", "c", "." and
          // "d". ".." removes b, c is added, "." is skipped and d is added, so the directory
          // becomes "/a/c/d".
          for (int i=0; i<parts.Size(); i++) {
            // "." leaves the position unchanged. ".." removes the last segment, and at the root it
            // throws 604 without changing the stored directory for the remaining segments.
            if (CompareStrings(".",parts.ItemAt(i))==0) {
            } else if (CompareStrings("..",parts.ItemAt(i))==0) {
              if (remotePathParts.Size()>0) {
                remotePathParts.RemoveAt(remotePathParts.Size() - 1);
              } else {
                throw new ProviderException(604,"Cannot change to parent directory. The current directory is the root.");
              }
            } else {
              remotePathParts.Append(parts.ItemAt(i));
            }
          }
        }
        // Rebuilt from the segment list, so each segment gets a leading "/". With no segments left
        // the directory is empty, meaning the root.
        remoteDirectory.Clear();
        // Example: segments a and c rebuild as "/a/c". After ".." removes the only segment, the
        // loop adds nothing and the directory is empty.
        for (int i=0; i<remotePathParts.Size(); i++) {
          remoteDirectory.Append("/");
          remoteDirectory.Append(remotePathParts.ItemAt(i));
        }
      } else {
        remoteDirectory.Assign("");
        remotePathParts.RemoveAll();
      }
    }
    public int GetServiceProvider(){
      return serviceProvider;
    }
    /// <summary>
    /// No EnsureIdle check runs and no client is dropped. A client made earlier for another code
    /// stays in its field and is reused, with its existing state, if that code is selected again.
    /// </summary>
    public void SetServiceProvider(int value){
      // 5 is rejected along with anything outside 0 to 14 (error 202). Every provider switch in
      // this class has no case for it.
      if (!((value>=0 && value!=5) && value<15)) throw new ProviderException(202,"Invalid service provider.");
      serviceProvider=value;
    }
    public long GetStartByte(){
      return startByte;
    }
    /// <summary>
    /// Stored without a range check. A negative value passes neither the StartByte==0 nor the
    /// StartByte&gt;0 test in DownloadRemoteFile, so neither existence check applies, and the value
    /// reaches the client as is.
    /// </summary>
    public void SetStartByte(long value){
      startByte=value;
    }
    public NativeCloudStorageAccount GetSettings(){
      return settings;
    }
    /// <summary>
    /// Only the reference is stored. PrepareProvider calls the getters on each action, so edits
    /// made to this object between actions reach the client on the next action.
    /// </summary>
    public void SetSettings(NativeCloudStorageAccount value){
      settings=value;
    }
    public EntryList GetDirList(){
      return dirList;
    }
    public ProxySettings GetProxySettings(){
      return proxy;
    }
    /// <summary>
    /// The stored object is what ApplyProxySettings compares the client against on every action,
    /// and ResetState keeps it.
    /// </summary>
    public void SetProxySettings(ProxySettings value){
      proxy=value;
    }
    public FirewallSettings GetFirewallSettings(){
      return firewall;
    }
    public void SetFirewallSettings(FirewallSettings value){
      firewall=value;
    }
    public SslSettings GetSslSettings(){
      return sslSettings;
    }
    /// <summary>
    /// Reaches the client through SetSslCert on the next action; a change has no effect on a client
    /// until then.
    /// </summary>
    public void SetSslSettings(SslSettings value){
      sslSettings=value;
    }
    public SslSettings GetSslProvider(){
      return sslProvider;
    }
    /// <summary>
    /// Reaches the client through SetSslProvider on the next action, and ResetState keeps it.
    /// </summary>
    public void SetSslProvider(SslSettings value){
      sslProvider=value;
    }
    /// <summary>
    /// Stays null until the first PrepareProvider, because neither the constructor nor ResetState
    /// assigns it. After that it holds the last value read from a client.
    /// </summary>
    public SslSettings GetRemoteInfo(){
      return remoteInfo;
    }
    public void Reset(){
      this.ResetState();
    }
    /// <summary>
    /// A "get" or "set" on named configuration values. When property.IsQuery() is true the current value
    /// is returned; otherwise the value is stored and "" returned. Names not handled here go to the
    /// current provider's client.
    /// </summary>
    protected internal override string GetConfigurationValue(ConfigProperty property){
      // Names are tested one after another and the first match returns, so a name handled here
      // never reaches a provider client. Every handled set returns the empty string.
      if (property.IsNamed("AllowTransferEventOnly")) {
        if (property.IsQuery()) {
          // Concatenating a bool with "" gives "True" or "False", the same text the
          // NewVersionOnOverwrite branch returns explicitly.
          return this.allowTransferEventOnly+"";
        }
        this.allowTransferEventOnly=property.GetBoolValue();
        return "";
      }
      if (property.IsNamed("DateFormat")) {
        if (property.IsQuery()) {
          return dateFormat.GetString();
        }
        // An empty value is stored as is and switches reformatting off, because FormatDate checks
        // the pattern length.
        dateFormat.Assign(property.GetValue());
        return "";
      }
      if (property.IsNamed("EncryptionIV")) {
        if (property.IsQuery()) {
          return GetEncryptionIv();
        }
        SetEncryptionIv(property.GetValue());
        return "";
      }
      if (property.IsNamed("EncryptionKey")) {
        if (property.IsQuery()) {
          return this.GetEncryptionKey();
        }
        this.SetEncryptionKey(property.GetValue());
        return "";
      }
      if (property.IsNamed("IgnoreFileMaskCasing")) {
        if (property.IsQuery()) {
          return ignoreFileMaskCasing+"";
        }
        ignoreFileMaskCasing=property.GetBoolValue();
        return "";
      }
      if (property.IsNamed("NewVersionOnOverwrite")) {
        if (property.IsQuery()) {
          return newVersionOnOverwrite?"True":"False";
        }
        newVersionOnOverwrite=property.GetBoolValue();
        return "";
      }
      // Read-only and valid only for provider 3, where it throws 601 otherwise. property.GetIndex() is
      // treated as an index into dirList. An index outside the list returns "" instead of
      // throwing.
      if (property.IsNamed("NormalizedFileName") && property.IsQuery()) {
        // A non-query NormalizedFileName fails the IsQuery test above and so is not handled here;
        // it goes on to the provider switch below.
        if (serviceProvider!=3) throw new ProviderException(601,"NormalizedFileName can only be used with the GoogleDrive provider.");
        // Example: with five listed entries, index 2 returns the file id of the third entry, while
        // 5 or -1 returns the empty string.
        int index=property.GetIndex();
        if (index >= 0 && index < dirList.Size()) {
          return ((DirListItem)dirList.ItemAt(index)).GetFileId();
        }
        return "";
      }
      if (property.IsNamed("RecursiveDirList")) {
        if (property.IsQuery()) {
          return recursiveDirList+"";
        }
        recursiveDirList=property.GetBoolValue();
        return "";
      }
      // Creates the provider client here with the same event wiring as PrepareProvider, so
      // provider-specific values can be set before the first action. The client instance is then
      // reused by PrepareProvider. Unknown provider codes fall back to the base class.
      switch (serviceProvider) {
        // Each case builds the bridge, builds the client around it, and then calls SetClient so
        // that the bridge has the client. PrepareProvider repeats these steps, and whichever of
        // the two runs first creates the instance both then use. A plain query therefore creates
        // the client as a side effect.
        case 0:if (s3Client==null) {S3Bridge events=new S3Bridge(this); s3Client=new PartUploadHandler((ProviderBridge)events,runtimeContext); events.SetClient(s3Client);}
// The method that receives the property differs per client: GetConfigValue, GetPropertyValue,
// GetAttributeValue or EvaluateFunction. Each result is returned to the caller unchanged.
return s3Client.GetConfigValue(property); case 6:if (azureBlobClient==null) {AzureBlobBridge events=new AzureBlobBridge(this); azureBlobClient=new AzureBlobStore((ProviderBridge)events,runtimeContext); events.SetClient(azureBlobClient);}
return azureBlobClient.GetPropertyValue(property); case 11:if (azureFileClient==null) {AzureFilesBridge events=new AzureFilesBridge(this); azureFileClient=new AzureFileStore((ProviderBridge)events,runtimeContext); events.SetClient(azureFileClient);}
return azureFileClient.GetAttributeValue(property); case 12:if (b2Client==null) {B2Bridge events=new B2Bridge(this); b2Client=new BucketStore((ProviderBridge)events,runtimeContext); events.SetClient(b2Client);}
return b2Client.EvaluateFunction(property); case 1:if (cloudDriveClient==null) {BoxBridge events=new BoxBridge(this); cloudDriveClient=new BoxClient((ProviderBridge)events,runtimeContext); events.SetClient(cloudDriveClient);}
return cloudDriveClient.GetAttributeValue(property); case 8:if (digitalOceanClient==null) {DigitalOceanBridge events=new DigitalOceanBridge(this); digitalOceanClient=new DigitalOceanClient((ProviderBridge)events,runtimeContext); events.SetClient(digitalOceanClient);}
return digitalOceanClient.GetConfigValue(property); case 2:if (cloudSyncClient==null) {DropboxBridge events=new DropboxBridge(this); cloudSyncClient=new DropboxAdapter((ProviderBridge)events,runtimeContext,this); events.SetClient(cloudSyncClient);}
return cloudSyncClient.GetAttributeValue(property); case 3:if (googleDriveClient==null) {GoogleDriveBridge events=new GoogleDriveBridge(this); googleDriveClient=new RemotePathResolver((ProviderBridge)events,runtimeContext,this); events.SetClient(googleDriveClient);}
return googleDriveClient.EvaluateFunction(property); case 9:if (googleStorageClient==null) {GoogleStorageBridge events=new GoogleStorageBridge(this); googleStorageClient=new GoogleStorageClient((ProviderBridge)events,runtimeContext,this); events.SetClient(googleStorageClient);}
return googleStorageClient.GetConfigValue(property); case 10:if (hdfsClient==null) {HdfsBridge events=new HdfsBridge(this); hdfsClient=new HdfsSyncClient((ProviderBridge)events,runtimeContext,this); events.SetClient(hdfsClient);}
return hdfsClient.EvaluateFunction(property); case 13:if (ibmClient==null) {IbmBridge events=new IbmBridge(this); ibmClient=new IbmStorageClient((ProviderBridge)events,runtimeContext,this); events.SetClient(ibmClient);}
return ibmClient.GetConfigValue(property); case 14:if (linodeClient==null) {LinodeBridge events=new LinodeBridge(this); linodeClient=new LinodeStorageClient((ProviderBridge)events,runtimeContext,this); events.SetClient(linodeClient);}
return linodeClient.GetConfigValue(property); case 4:if (sessionClient==null) {OneDriveBridge events=new OneDriveBridge(this); sessionClient=new SessionCommand((ProviderBridge)events,runtimeContext,this); events.SetClient(sessionClient);}
return sessionClient.EvaluateFunction(property); case 7:if (objectStorageClient==null) {WasabiBridge events=new WasabiBridge(this); objectStorageClient=new WasabiClient((ProviderBridge)events,runtimeContext); events.SetClient(objectStorageClient);}
return objectStorageClient.GetConfigValue(property); default:return base.GetConfigurationValue(property);}
    }
    /// <summary>
    /// Each public action passes a fixed action code to RunAction: 1 make directory, 2 remove
    /// directory, 3 upload, 4 download, 5 rename, 6 delete and 7 list.
    /// </summary>
    public void DeleteFile(string name){
      RunAction(6,name);
    }
    /// <summary>
    /// Takes no argument. The source comes from RemoteFile and the target from the local file or
    /// the download stream.
    /// </summary>
    public void DownloadFile(){
      RunAction(4,"");
    }
    /// <summary>
    /// Only reaches a client that already exists. Cancel before any action, or after Reset, does
    /// nothing.
    /// </summary>
    public override void Cancel(){
      // Not guarded by EnsureIdle, so it can run while an action is in progress, for example from
      // an event handler. Only the client for the current code is told to abort.
      switch (serviceProvider) {
        case 0:if (s3Client!=null) {s3Client.Abort();} break;
        case 6:if (azureBlobClient!=null) {azureBlobClient.Abort();} break;
        case 11:if (azureFileClient!=null) {azureFileClient.Abort();} break;
        case 12:if (b2Client!=null) {b2Client.Abort();} break;
        case 1:if (cloudDriveClient!=null) {cloudDriveClient.Abort();} break;
        case 8:if (digitalOceanClient!=null) {digitalOceanClient.Abort();} break;
        case 2:if (cloudSyncClient!=null) {cloudSyncClient.Abort();} break;
        case 3:if (googleDriveClient!=null) {googleDriveClient.Abort();} break;
        case 9:if (googleStorageClient!=null) {googleStorageClient.Abort();} break;
        case 10:if (hdfsClient!=null) {hdfsClient.Abort();} break;
        case 13:if (ibmClient!=null) {ibmClient.Abort();} break;
        case 14:if (linodeClient!=null) {linodeClient.Abort();} break;
        case 4:if (sessionClient!=null) {sessionClient.Abort();} break;
        case 7:if (objectStorageClient!=null) {objectStorageClient.Abort();} break;
      }
    }
    /// <summary>
    /// RemoteFile acts as a name filter on the listed entries here, not as a target.
    /// </summary>
    public void ListDirectory(){
      RunAction(7,"");
    }
    public void MakeDirectory(string name){
      RunAction(1,name);
    }
    public void RemoveDirectory(string name){
      RunAction(2,name);
    }
    /// <summary>
    /// The argument is the new name only; the item renamed is the one that RemoteFile names.
    /// </summary>
    public void RenameFile(string name){
      RunAction(5,name);
    }
    /// <summary>
    /// A non-null stream clears the local file path, so the stream is the only download target.
    /// Setting null leaves the path untouched.
    /// </summary>
    public void SetDownloadStream(TransferStream value){
      // Example: setting a stream after SetLocalFilePath("out.bin") empties the path, so the
      // download goes only to the stream. Setting null afterwards does not bring the path back.
      downloadStream=value;
      if (value!=null) SetLocalFilePath("");
    }
    /// <summary>
    /// Same rule as SetDownloadStream: a non-null upload stream clears the local file path.
    /// </summary>
    public void SetUploadStream(TransferStream value){
      uploadStream=value;
      if (value!=null) SetLocalFilePath("");
    }
    public void UploadFile(){
      RunAction(3,"");
    }
    /// <summary>
    /// Throws 143 while another action is running. currentAction is set before PrepareProvider, so
    /// IsIdle is false during client setup. The finally block returns to idle even when setup or
    /// the provider call throws.
    /// </summary>
    private void RunAction(int action,string argument){
      // If this throws, currentAction is untouched, so the action already running keeps its busy
      // state.
      this.EnsureIdle();
      currentAction=action;
      try {
        // Setup errors, such as 601 for an unsupported code, leave through the finally below,
        // which returns the controller to idle.
        this.PrepareProvider();
        // Dispatch is by the action code passed from the public methods. Action 7 is the one
        // AddDirListItem checks for.
        switch (currentAction) {
          case 6:DeleteRemoteFile(argument); break;
          case 4:DownloadRemoteFile(); break;
          case 7:ListRemoteDirectory(); break;
          case 1:CreateRemoteDirectory(argument); break;
          case 2:RemoveRemoteDirectory(argument); break;
          case 5:RenameRemoteFile(argument); break;
          case 3:UploadRemoteFile(); break;
        }} finally {
        // Idle is restored even when the action throws, so a failed action never blocks the next
        // one.
        currentAction=0;
      }
    }
    /// <summary>
    /// Creates the client for the current provider if needed, then re-applies every setting on each
    /// action. Changes made between actions (timeout, keys, overwrite, local file, proxy, local
    /// host) reach the reused client. remoteInfo is refreshed from the client each time.
    /// Unsupported codes throw 601.
    /// </summary>
    private void PrepareProvider(){
      // The cases follow broadly the same sequence: create the client if needed, then set proxy,
      // firewall, SSL provider and certificate, and read the server certificate into remoteInfo.
      // Credentials, encryption values, overwrite, local host, local file, start byte and timeout
      // follow. The cases differ mainly in the credential calls and in a few extra calls for codes
      // 6, 9 and 10.
      switch (serviceProvider) {
        case 0:
          if (s3Client==null) {
            S3Bridge events=new S3Bridge(this);
            s3Client=new PartUploadHandler((ProviderBridge)events,runtimeContext);
            events.SetClient(s3Client);
          }
          // Proxy and local host go through helpers that may drop the client's current connection
          // when the change is refused with code 211.
          ApplyProxySettings((HttpTransport)s3Client);
          s3Client.SetFirewall(firewall);
          s3Client.SetSslProvider(sslProvider);
          s3Client.SetSslCert(sslSettings);
          remoteInfo=s3Client.GetServerCert();
          // Code 0 passes the secret key from settings through SetSessionToken. Codes 7, 8, 13 and
          // 14 do the same, and so does code 9.
          s3Client.SetAccessKey(settings.getAccessKey());
          s3Client.SetSessionToken(settings.getSecretKey());
          s3Client.SetEncryptionAlgorithm(encryptionAlgorithm);
          s3Client.SetEncryptionPassword(encryptionPassword.GetString());
          s3Client.SetEncryptionIV(encryptionIv.GetString());
          s3Client.SetEncryptionKey(encryptionKey.GetString());
          s3Client.SetOverwrite(overwrite);
          ApplyLocalHost(s3Client);
          s3Client.SetLocalFile(localFile);
          s3Client.SetStartByte(startByte);
          // GetTimeout is read on every action, so a timeout changed between actions reaches the
          // reused client.
          s3Client.SetTimeout(GetTimeout());
          break;
        case 6:
          if (azureBlobClient==null) {
            AzureBlobBridge events=new AzureBlobBridge(this);
            azureBlobClient=new AzureBlobStore((ProviderBridge)events,runtimeContext);
            events.SetClient(azureBlobClient);
          }
          ApplyProxySettings((HttpTransport)azureBlobClient);
          azureBlobClient.SetFirewall(firewall);
          azureBlobClient.SetSslProvider(sslProvider);
          azureBlobClient.SetSslCert(sslSettings);
          remoteInfo=azureBlobClient.GetServerCert();
          azureBlobClient.SetAccessKey(settings.getAccessKey());
          azureBlobClient.SetAccountName(settings.getAccount());
          azureBlobClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          azureBlobClient.SetEncryptionPassword(encryptionPassword.GetString());
          azureBlobClient.SetEncryptionIV(encryptionIv.GetString());
          azureBlobClient.SetEncryptionKey(encryptionKey.GetString());
          azureBlobClient.SetOverwrite(overwrite);
          ApplyLocalHost(azureBlobClient);
          azureBlobClient.SetLocalFile(localFile);
          // Only code 6 sets a prefix here, and always to the empty string, each time the client
          // is prepared.
          azureBlobClient.SetPrefix("");
          azureBlobClient.SetStartByte(startByte);
          azureBlobClient.SetTimeout(GetTimeout());
          break;
        case 11:
          if (azureFileClient==null) {
            AzureFilesBridge events=new AzureFilesBridge(this);
            azureFileClient=new AzureFileStore((ProviderBridge)events,runtimeContext);
            events.SetClient(azureFileClient);
          }
          ApplyProxySettings((HttpTransport)azureFileClient);
          azureFileClient.SetFirewall(firewall);
          azureFileClient.SetSslProvider(sslProvider);
          azureFileClient.SetSslCert(sslSettings);
          remoteInfo=azureFileClient.GetServerCert();
          azureFileClient.SetAccountKey(settings.getAccessKey());
          azureFileClient.SetStorageAccount(settings.getAccount());
          azureFileClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          azureFileClient.SetEncryptionPassword(encryptionPassword.GetString());
          azureFileClient.SetEncryptionIV(encryptionIv.GetString());
          azureFileClient.SetEncryptionKey(encryptionKey.GetString());
          azureFileClient.SetOverwrite(overwrite);
          ApplyLocalHost(azureFileClient);
          azureFileClient.SetLocalFile(localFile);
          azureFileClient.SetStartByte(startByte);
          azureFileClient.SetTimeout(GetTimeout());
          break;
        case 12:
          if (b2Client==null) {
            B2Bridge events=new B2Bridge(this);
            b2Client=new BucketStore((ProviderBridge)events,runtimeContext);
            events.SetClient(b2Client);
          }
          ApplyProxySettings((HttpTransport)b2Client);
          b2Client.SetFirewall(firewall);
          b2Client.SetSslProvider(sslProvider);
          b2Client.SetSslCert(sslSettings);
          remoteInfo=b2Client.GetServerCert();
          ((B2Client)b2Client).SetApplicationKeyId(settings.getApplicationKeyId());
          b2Client.SetApplicationKey(settings.getApplicationKey());
          b2Client.SetEncryptionAlgorithm(encryptionAlgorithm);
          b2Client.SetEncryptionPassword(encryptionPassword.GetString());
          b2Client.SetEncryptionIV(encryptionIv.GetString());
          b2Client.SetEncryptionKey(encryptionKey.GetString());
          b2Client.SetOverwrite(overwrite);
          b2Client.SetLocalFile(localFile);
          ApplyLocalHost(b2Client);
          b2Client.SetStartByte(startByte);
          b2Client.SetTimeout(GetTimeout());
          break;
        case 1:
          if (cloudDriveClient==null) {
            BoxBridge events=new BoxBridge(this);
            cloudDriveClient=new BoxClient((ProviderBridge)events,runtimeContext);
            events.SetClient(cloudDriveClient);
          }
          ApplyProxySettings((HttpTransport)cloudDriveClient);
          cloudDriveClient.SetFirewall(firewall);
          cloudDriveClient.SetSslProvider(sslProvider);
          cloudDriveClient.SetSslCert(sslSettings);
          remoteInfo=cloudDriveClient.GetServerCert();
          // Codes 1, 2, 3 and 4 take their authorization text from localPath, not from settings.
          cloudDriveClient.SetAuthorization(localPath.GetString());
          cloudDriveClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          cloudDriveClient.SetEncryptionPassword(encryptionPassword.GetString());
          cloudDriveClient.SetEncryptionIV(encryptionIv.GetString());
          cloudDriveClient.SetEncryptionKey(encryptionKey.GetString());
          cloudDriveClient.SetOverwrite(overwrite);
          cloudDriveClient.SetLocalFile(localFile);
          ApplyLocalHost(cloudDriveClient);
          cloudDriveClient.SetStartByte(startByte);
          cloudDriveClient.SetTimeout(GetTimeout());
          break;
        case 8:
          if (digitalOceanClient==null) {
            DigitalOceanBridge events=new DigitalOceanBridge(this);
            digitalOceanClient=new DigitalOceanClient((ProviderBridge)events,runtimeContext);
            events.SetClient(digitalOceanClient);
          }
          ApplyProxySettings((HttpTransport)digitalOceanClient);
          digitalOceanClient.SetFirewall(firewall);
          digitalOceanClient.SetSslProvider(sslProvider);
          digitalOceanClient.SetSslCert(sslSettings);
          remoteInfo=digitalOceanClient.GetServerCert();
          digitalOceanClient.SetAccessKey(settings.getAccessKey());
          digitalOceanClient.SetSessionToken(settings.getSecretKey());
          digitalOceanClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          digitalOceanClient.SetEncryptionPassword(encryptionPassword.GetString());
          digitalOceanClient.SetEncryptionIV(encryptionIv.GetString());
          digitalOceanClient.SetEncryptionKey(encryptionKey.GetString());
          digitalOceanClient.SetOverwrite(overwrite);
          ApplyLocalHost(digitalOceanClient);
          digitalOceanClient.SetLocalFile(localFile);
          digitalOceanClient.SetStartByte(startByte);
          digitalOceanClient.SetTimeout(GetTimeout());
          break;
        case 2:
          if (cloudSyncClient==null) {
            DropboxBridge events=new DropboxBridge(this);
            cloudSyncClient=new DropboxAdapter((ProviderBridge)events,runtimeContext,this);
            events.SetClient(cloudSyncClient);
          }
          ApplyProxySettings((HttpTransport)cloudSyncClient);
          cloudSyncClient.SetFirewall(firewall);
          cloudSyncClient.SetSslProvider(sslProvider);
          cloudSyncClient.SetSslCert(sslSettings);
          remoteInfo=cloudSyncClient.GetServerCert();
          cloudSyncClient.SetAuthorization(localPath.GetString());
          cloudSyncClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          cloudSyncClient.SetEncryptionPassword(encryptionPassword.GetString());
          cloudSyncClient.SetEncryptionIV(encryptionIv.GetString());
          cloudSyncClient.SetEncryptionKey(encryptionKey.GetString());
          cloudSyncClient.SetLocalFile(localFile);
          ApplyLocalHost(cloudSyncClient);
          cloudSyncClient.SetOverwrite(overwrite);
          cloudSyncClient.SetStartByte(startByte);
          cloudSyncClient.SetTimeout(GetTimeout());
          break;
        case 3:
          if (googleDriveClient==null) {
            GoogleDriveBridge events=new GoogleDriveBridge(this);
            googleDriveClient=new RemotePathResolver((ProviderBridge)events,runtimeContext,this);
            events.SetClient(googleDriveClient);
          }
          ApplyProxySettings((HttpTransport)googleDriveClient);
          googleDriveClient.SetFirewall(firewall);
          googleDriveClient.SetSslProvider(sslProvider);
          googleDriveClient.SetSslCert(sslSettings);
          remoteInfo=googleDriveClient.GetServerCert();
          googleDriveClient.SetAuthorization(localPath.GetString());
          googleDriveClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          googleDriveClient.SetEncryptionPassword(encryptionPassword.GetString());
          googleDriveClient.SetEncryptionIV(encryptionIv.GetString());
          googleDriveClient.SetEncryptionKey(encryptionKey.GetString());
          googleDriveClient.SetLocalFile(localFile);
          ApplyLocalHost(googleDriveClient);
          googleDriveClient.SetOverwrite(overwrite);
          googleDriveClient.SetStartByte(startByte);
          googleDriveClient.SetTimeout(GetTimeout());
          break;
        case 9:
          if (googleStorageClient==null) {
            GoogleStorageBridge events=new GoogleStorageBridge(this);
            googleStorageClient=new GoogleStorageClient((ProviderBridge)events,runtimeContext,this);
            events.SetClient(googleStorageClient);
          }
          ApplyProxySettings((HttpTransport)googleStorageClient);
          googleStorageClient.SetFirewall(firewall);
          googleStorageClient.SetSslProvider(sslProvider);
          googleStorageClient.SetSslCert(sslSettings);
          remoteInfo=googleStorageClient.GetServerCert();
          googleStorageClient.SetAccessKey(settings.getAccessKey());
          // Code 9 reads both sources: access key and secret key come from settings, the localPath
          // text goes through SetSecretKeyBuffer, and the project id goes through
          // SetResponseCacheControl.
          googleStorageClient.SetSecretKeyBuffer(localPath.GetString());
          googleStorageClient.SetSessionToken(settings.getSecretKey());
          googleStorageClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          googleStorageClient.SetEncryptionPassword(encryptionPassword.GetString());
          googleStorageClient.SetEncryptionIV(encryptionIv.GetString());
          googleStorageClient.SetEncryptionKey(encryptionKey.GetString());
          googleStorageClient.SetOverwrite(overwrite);
          ApplyLocalHost(googleStorageClient);
          googleStorageClient.SetLocalFile(localFile);
          googleStorageClient.SetResponseCacheControl(settings.getProjectId());
          googleStorageClient.SetStartByte(startByte);
          googleStorageClient.SetTimeout(GetTimeout());
          break;
        case 10:
          if (hdfsClient==null) {
            HdfsBridge events=new HdfsBridge(this);
            hdfsClient=new HdfsSyncClient((ProviderBridge)events,runtimeContext,this);
            events.SetClient(hdfsClient);
          }
          ApplyProxySettings((HttpTransport)hdfsClient);
          hdfsClient.SetFirewall(firewall);
          hdfsClient.SetSslProvider(sslProvider);
          hdfsClient.SetSslCert(sslSettings);
          remoteInfo=hdfsClient.GetServerCert();
          // Code 10 takes its connection values from settings: auth mechanism, password through
          // SetGroup, the URL getter through SetBasePath and the user through SetAuthUser.
          // localPath goes to ContainsName through the HdfsClientCore cast.
          hdfsClient.SetAuthMechanism(settings.getAuthMechanism());
          ((HdfsClientCore)hdfsClient).ContainsName(localPath.GetString());
          hdfsClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          hdfsClient.SetEncryptionPassword(encryptionPassword.GetString());
          hdfsClient.SetEncryptionIV(encryptionIv.GetString());
          hdfsClient.SetEncryptionKey(encryptionKey.GetString());
          hdfsClient.SetOverwrite(overwrite);
          ApplyLocalHost(hdfsClient);
          hdfsClient.SetLocalFile(localFile);
          hdfsClient.SetGroup(settings.getPassword());
          hdfsClient.SetStartByte(startByte);
          hdfsClient.SetBasePath(settings.getHadoopURL());
          ((HdfsClientCore)hdfsClient).SetAuthUser(settings.getUser());
          hdfsClient.SetTimeout(GetTimeout());
          break;
        case 13:
          if (ibmClient==null) {
            IbmBridge events=new IbmBridge(this);
            ibmClient=new IbmStorageClient((ProviderBridge)events,runtimeContext,this);
            events.SetClient(ibmClient);
          }
          ApplyProxySettings((HttpTransport)ibmClient);
          ibmClient.SetFirewall(firewall);
          ibmClient.SetSslProvider(sslProvider);
          ibmClient.SetSslCert(sslSettings);
          remoteInfo=ibmClient.GetServerCert();
          ((StorageClientBase<RequestOptions,ListEntry,ResponseContext>)ibmClient).SetAccessKey(settings.getAccessKey());
          ibmClient.SetSessionToken(settings.getSecretKey());
          ibmClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          ibmClient.SetEncryptionPassword(encryptionPassword.GetString());
          ibmClient.SetEncryptionIV(encryptionIv.GetString());
          ibmClient.SetEncryptionKey(encryptionKey.GetString());
          ibmClient.SetOverwrite(overwrite);
          ApplyLocalHost(ibmClient);
          ibmClient.SetLocalFile(localFile);
          ibmClient.SetStartByte(startByte);
          ibmClient.SetTimeout(GetTimeout());
          break;
        case 14:
          if (linodeClient==null) {
            LinodeBridge events=new LinodeBridge(this);
            linodeClient=new LinodeStorageClient((ProviderBridge)events,runtimeContext,this);
            events.SetClient(linodeClient);
          }
          ApplyProxySettings((HttpTransport)linodeClient);
          linodeClient.SetFirewall(firewall);
          linodeClient.SetSslProvider(sslProvider);
          linodeClient.SetSslCert(sslSettings);
          remoteInfo=linodeClient.GetServerCert();
          linodeClient.SetAccessKey(settings.getAccessKey());
          linodeClient.SetSessionToken(settings.getSecretKey());
          linodeClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          linodeClient.SetEncryptionPassword(encryptionPassword.GetString());
          linodeClient.SetEncryptionIV(encryptionIv.GetString());
          linodeClient.SetEncryptionKey(encryptionKey.GetString());
          linodeClient.SetOverwrite(overwrite);
          ApplyLocalHost(linodeClient);
          linodeClient.SetLocalFile(localFile);
          linodeClient.SetStartByte(startByte);
          linodeClient.SetTimeout(GetTimeout());
          break;
        case 4:
          if (sessionClient==null) {
            OneDriveBridge events=new OneDriveBridge(this);
            sessionClient=new SessionCommand((ProviderBridge)events,runtimeContext,this);
            events.SetClient(sessionClient);
          }
          ApplyProxySettings((HttpTransport)sessionClient);
          sessionClient.SetFirewall(firewall);
          sessionClient.SetSslProvider(sslProvider);
          sessionClient.SetSslCert(sslSettings);
          remoteInfo=sessionClient.GetServerCert();
          sessionClient.SetAuthorization(localPath.GetString());
          sessionClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          sessionClient.SetEncryptionPassword(encryptionPassword.GetString());
          sessionClient.SetEncryptionIV(encryptionIv.GetString());
          sessionClient.SetEncryptionKey(encryptionKey.GetString());
          sessionClient.SetLocalFile(localFile);
          ApplyLocalHost(sessionClient);
          sessionClient.SetOverwrite(overwrite);
          sessionClient.SetStartByte(startByte);
          sessionClient.SetTimeout(GetTimeout());
          break;
        case 7:
          if (objectStorageClient==null) {
            WasabiBridge events=new WasabiBridge(this);
            objectStorageClient=new WasabiClient((ProviderBridge)events,runtimeContext);
            events.SetClient(objectStorageClient);
          }
          ApplyProxySettings((HttpTransport)objectStorageClient);
          objectStorageClient.SetFirewall(firewall);
          objectStorageClient.SetSslProvider(sslProvider);
          objectStorageClient.SetSslCert(sslSettings);
          remoteInfo=objectStorageClient.GetServerCert();
          objectStorageClient.SetAccessKey(settings.getAccessKey());
          objectStorageClient.SetSessionToken(settings.getSecretKey());
          objectStorageClient.SetEncryptionAlgorithm(encryptionAlgorithm);
          objectStorageClient.SetEncryptionPassword(encryptionPassword.GetString());
          objectStorageClient.SetEncryptionIV(encryptionIv.GetString());
          objectStorageClient.SetEncryptionKey(encryptionKey.GetString());
          objectStorageClient.SetOverwrite(overwrite);
          ApplyLocalHost(objectStorageClient);
          objectStorageClient.SetLocalFile(localFile);
          objectStorageClient.SetStartByte(startByte);
          objectStorageClient.SetTimeout(GetTimeout());
          break;
        // Reached only if serviceProvider holds a value outside the accepted set.
        // SetServiceProvider and ResetState, its only writers besides the initializer, never store
        // one.
        default:throw new ProviderException(601,"The specified ServiceProvider is not supported.");
      }
    }
    /// <summary>
    /// Restores the client's GetProxy() from proxy.Snapshot() first, then compares. SetProxy is called only when the
    /// client's settings still differ from this proxy.
    /// </summary>
    private void ApplyProxySettings(HttpTransport client){
      client.GetProxy().Restore(proxy.Snapshot());
      if (!client.GetProxy().Equals(proxy)) {
        try {
          // Runs only when the comparison finds a difference. If the retry after Disconnect fails,
          // that exception is not caught here; it leaves PrepareProvider and ends the action
          // through RunAction's finally.
          client.SetProxy(proxy);
        } catch (ProviderException ex) {
          // Code 211 triggers a log entry, Disconnect on the client, and one retry of SetProxy. A
          // ProviderException with any other code is caught and not rethrown, so the action
          // continues.
          if (ex.GetCode()==211) {
		    FireLog(1,"Firewall changed, disconnect the current connection","Info");
            client.Disconnect();
            client.SetProxy(proxy);
          }
        }
      }
    }
    /// <summary>
    /// The comparison reads the client's localHost member directly. A match skips the call
    /// entirely, so an unchanged value never leads to a Disconnect.
    /// </summary>
    private void ApplyLocalHost(HttpTransport client){
      // Reads the client's localHost field by casting to LocalHostClient, so every client passed here must be one.
      // Nothing is applied when the value already matches.
      if (!client.localHost.Equals(this.localHost.GetString())) {
        try {
          client.SetLocalHost(this.localHost.GetString());
        } catch (ProviderException ex) {
          // Same 211 handling as ApplyProxySettings: log, Disconnect, then one retry. Other
          // ProviderException codes are caught and not rethrown.
          if (ex.GetCode()==211) {
		    FireLog(1,"LocalHost changed, disconnect the current connection","Info");
            client.Disconnect();
            // As in ApplyProxySettings, a failure of this retry propagates out of PrepareProvider.
            client.SetLocalHost(this.localHost.GetString());
          }
        }
      }
    }
    /// <summary>
    /// The name is resolved against the current remote directory. For bucket-style providers (0, 8,
    /// 7), the result is split by PathParser.SplitPath into bucket and key, and an empty bucket throws 604.
    /// </summary>
    private void DeleteRemoteFile(string fileName){
      // Example: with remoteDirectory "/docs" and the name "a.txt", path becomes "/docs/a.txt". A
      // name such as "/other/a.txt" is used as given.
      TextBuilder path=new TextBuilder();
      ResolveRemotePath(fileName,remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        case 0:
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Key=new TextBuilder();
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Key,true);
          // The bucket check runs before SetBucketName, so an empty bucket part stops the delete
          // before the client is touched.
          RequireRemotePath(s3Bucket);
          s3Client.SetBucketName(s3Bucket.GetString());
          s3Client.DeleteObject(s3Key.GetString());
          break;
        case 6:
          // Codes other than 0, 7 and 8 receive the whole resolved path in one client call, with
          // no bucket check at this level.
          azureBlobClient.SetClientRequestId(path.GetString());
          break;
        case 11:
          azureFileClient.DeleteFileObject(path.GetString());
          break;
        case 12:
          b2Client.IsDefined(path.GetString());
          break;
        case 1:
          cloudDriveClient.DeleteFileItem(path.GetString());
          break;
        case 8:
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanKey,true);
          RequireRemotePath(oceanBucket);
          digitalOceanClient.SetBucketName(oceanBucket.GetString());
          digitalOceanClient.DeleteObject(oceanKey.GetString());
          break;
        case 2:
          cloudSyncClient.DeleteResource(path.GetString());
          break;
        case 3:
          googleDriveClient.Delete(path.GetString());
          break;
        case 9:
          googleStorageClient.DeleteFile(path.GetString());
          break;
        case 10:
          hdfsClient.AppendFile(path.GetString());
          break;
        case 13:
          ibmClient.SetIfMatch(path.GetString());
          break;
        case 14:
          linodeClient.RemoveItem(path.GetString());
          break;
        case 4:
          sessionClient.WriteEmptyValue(path.GetString());
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          RequireRemotePath(storeBucket);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          objectStorageClient.DeleteObject(storeKey.GetString());
          break;
      }
    }
    /// <summary>
    /// Checks run before any network call. The order fixes which error a caller sees first: remote
    /// file (604), then target (611), then overwrite (608), then resume (611).
    /// </summary>
    private void DownloadRemoteFile(){
      TextBuilder path=new TextBuilder();
      // Thrown before ResolveRemotePath or any client call, so a missing name never reaches the
      // network.
      if (remoteFile.Length()==0) throw new ProviderException(604,"Please specify a remote file for download.");
      // A target is required unless AllowTransferEventOnly is set or a download stream is given.
      if ((!this.allowTransferEventOnly && localFile.GetLength()==0) && downloadStream==null) throw new ProviderException(611,"Please specify a local file for download");
      // An existing local file blocks only a download from byte 0 with Overwrite false. With
      // StartByte above 0 the existing file is expected.
      if ((startByte==0 && localFile.GetLength()>0 && LocalFileExists(localFile)) && !overwrite) throw new ProviderException(608,"LocalFile already exists and Overwrite is False.");
      // Resuming requires the local file to exist, unless any of EncryptionPassword, EncryptionKey or
      // EncryptionIV is set. In that case this check is skipped.
      if ((startByte>0 && ((encryptionPassword.Length()==0 && encryptionKey.Length()==0) && encryptionIv.Length()==0)) && !LocalFileExists(localFile)) throw new ProviderException(611,"Local file does not exist and StartByte > 0.");
      // Example of the checks above: StartByte 0, Overwrite false and an existing LocalFile stop
      // with 608. StartByte 1000, all three encryption texts empty and a missing LocalFile stop
      // with 611. The same case with an EncryptionKey set goes on to the client.
      ResolveRemotePath(remoteFile.GetString(),remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        case 0:
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Key=new TextBuilder();
          // The stream is passed even when null, so a client reused from an earlier stream
          // download gets the current value.
          s3Client.SetDownloadStream(downloadStream);
          // The stream is set before the split, so even when RequireRemotePath then throws, the
          // client already holds the current stream value.
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Key,true);
          RequireRemotePath(s3Bucket);
          s3Client.SetBucketName(s3Bucket.GetString());
          // The key part names the object to fetch. The start byte and local file were already
          // given to the client in PrepareProvider.
          s3Client.GetObject(s3Key.GetString());
          break;
        case 6:
          azureBlobClient.SetDownloadStream(downloadStream);
          azureBlobClient.SetMarker(path.GetString());
          break;
        case 11:
          azureFileClient.SetDownloadStream(downloadStream);
          azureFileClient.RemoveFileObject(path.GetString());
          break;
        case 12:
          b2Client.SetDownloadStream(downloadStream);
          b2Client.DeleteObject(path.GetString());
          break;
        case 1:
          cloudDriveClient.SetDownloadStream(downloadStream);
          cloudDriveClient.DownloadItem(path.GetString());
          break;
        case 8:
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanKey=new TextBuilder();
          digitalOceanClient.SetDownloadStream(downloadStream);
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanKey,true);
          RequireRemotePath(oceanBucket);
          digitalOceanClient.SetBucketName(oceanBucket.GetString());
          digitalOceanClient.GetObject(oceanKey.GetString());
          break;
        case 2:
          cloudSyncClient.SetDownloadStream(downloadStream);
          cloudSyncClient.DownloadResource(path.GetString());
          break;
        case 3:
          googleDriveClient.SetDownloadStream(downloadStream);
          googleDriveClient.SetParentIds(path.GetString());
          break;
        case 9:
          googleStorageClient.SetDownloadStream(downloadStream);
          googleStorageClient.DeleteFolder(path.GetString());
          break;
        case 10:
          hdfsClient.SetDownloadStream(downloadStream);
          hdfsClient.ContainsName(path.GetString());
          break;
        case 13:
          ibmClient.SetDownloadStream(downloadStream);
          ibmClient.SetAccessKey(path.GetString());
          break;
        case 14:
          linodeClient.SetDownloadStream(downloadStream);
          linodeClient.SetContentDisposition(path.GetString());
          break;
        case 4:
          sessionClient.SetDownloadStream(downloadStream);
          sessionClient.ReplaceHistory(path.GetString());
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          objectStorageClient.SetDownloadStream(downloadStream);
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          RequireRemotePath(storeBucket);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          objectStorageClient.GetObject(storeKey.GetString());
          break;
      }
    }
    /// <summary>
    /// Codes 0, 7 and 8 split the directory into bucket and prefix. An empty bucket lists at
    /// account level; otherwise the listing is repeated until the client reports no more. The other
    /// codes pass the directory text to a single client call.
    /// </summary>
    private void ListRemoteDirectory(){
      TextBuilder path=new TextBuilder();
      // Results are rebuilt from scratch. Entries arrive through AddDirListItem while
      // currentAction is 7.
      dirList.Clear();
      // The listing always targets remoteDirectory itself. No name is resolved, and RemoteFile
      // only filters the entries.
      path.Append(remoteDirectory.GetString());
      switch (serviceProvider) {
        case 0:
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Prefix=new TextBuilder();
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Prefix,true);
          // An empty bucket part lists at account level through ConfigureServiceProvider, with no
          // prefix handling.
          if (s3Bucket.Length()==0) {
            s3Client.ConfigureServiceProvider();
          } else {
            s3Client.SetBucketName(s3Bucket.GetString());
            if (!recursiveDirList) {
              // Sent only for non-recursive listings. The finally block below clears it again, so
              // a later recursive listing on the same client does not carry it.
              s3Client.SetIfMatch("/");
            }
            // A non-empty prefix gets a trailing "/" when EndsWith("/") is false. The prefix is passed
            // through SetMaxObjects, with SetStorePrefixList(true).
            if (s3Prefix.Length()>0) {
              if (!s3Prefix.EndsWith("/")) {
                // Example: a prefix "photos" is sent as "photos/", while "photos/" is sent
                // unchanged.
                s3Prefix.Append("/");
              }
              s3Client.SetMaxObjects(s3Prefix.GetString());
              s3Client.SetStorePrefixList(true);
            }
            try {
              // Repeats ListUploads while M of GetIncludeContentMd5() is positive. The list is
              // built from several successive calls.
              do {
                // The loop runs at least once and stops as soon as the text from
                // GetIncludeContentMd5 has length zero.
                s3Client.ListUploads();
              } while (TextLength(s3Client.GetIncludeContentMd5())>0);
            } finally {
              // These four values are cleared in finally, even after a failed call. This keeps
              // them out of later actions on the reused client, such as the deletes in
              // RemoveRemoteDirectory, which call ListUploads without setting them.
              s3Client.SetMaxObjects("");
              s3Client.SetStorePrefixList(false);
              s3Client.SetIfMatch("");
              s3Client.SetIncludeContentMd5("");
            }
          }
          break;
        case 6:
          // Codes 6, 9, 12, 13 and 14 receive the recursive flag as an argument. Codes 1, 2, 3, 4
          // and 10 get only the path.
          azureBlobClient.PurgeDirectory(path.GetString(),recursiveDirList);
          break;
        case 11:
          azureFileClient.PurgeShareDirectory(path.GetString());
          break;
        case 12:
          b2Client.PurgeContainer(path.GetString(),recursiveDirList);
          break;
        case 1:
          cloudDriveClient.ListFolderItems(path.GetString());
          break;
        case 8:
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanPrefix=new TextBuilder();
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanPrefix,true);
          if (oceanBucket.Length()==0) {
            // Code 8 follows the same account-level, prefix and repeat steps as code 0, on its own
            // client.
            digitalOceanClient.ConfigureServiceProvider();
          } else {
            digitalOceanClient.SetBucketName(oceanBucket.GetString());
            if (!recursiveDirList) {
              digitalOceanClient.SetIfMatch("/");
            }
            if (oceanPrefix.Length()>0) {
              if (!oceanPrefix.EndsWith("/")) {
                oceanPrefix.Append("/");
              }
              digitalOceanClient.SetMaxObjects(oceanPrefix.GetString());
              digitalOceanClient.SetStorePrefixList(true);
            }
            try {
              do {
                digitalOceanClient.ListUploads();
              } while (TextLength(digitalOceanClient.GetIncludeContentMd5())>0);
            } finally {
              digitalOceanClient.SetMaxObjects("");
              digitalOceanClient.SetStorePrefixList(false);
              digitalOceanClient.SetIfMatch("");
              digitalOceanClient.SetIncludeContentMd5("");
            }
          }
          break;
        case 2:
          cloudSyncClient.ListWholeFolder(path.GetString());
          break;
        case 3:
          googleDriveClient.VerifyParents(path.GetString());
          break;
        case 9:
          googleStorageClient.UploadFolder(path.GetString(),recursiveDirList);
          break;
        case 10:
          hdfsClient.SetAuthUser(path.GetString());
          break;
        case 13:
          ibmClient.MakeDirectories(path.GetString(),recursiveDirList);
          break;
        case 14:
          linodeClient.MakeDirectories(path.GetString(),recursiveDirList);
          break;
        case 4:
          sessionClient.PollUntilIdle(path.GetString());
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storePrefix=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storePrefix,true);
          if (storeBucket.Length()==0) {
            // Code 7 repeats the code 0 steps as well, including the cleanup in finally.
            objectStorageClient.ConfigureServiceProvider();
          } else {
            objectStorageClient.SetBucketName(storeBucket.GetString());
            if (!recursiveDirList) {
              objectStorageClient.SetIfMatch("/");
            }
            if (storePrefix.Length()>0) {
              if (!storePrefix.EndsWith("/")) {
                storePrefix.Append("/");
              }
              objectStorageClient.SetMaxObjects(storePrefix.GetString());
              objectStorageClient.SetStorePrefixList(true);
            }
            try {
              do {
                objectStorageClient.ListUploads();
              } while (TextLength(objectStorageClient.GetIncludeContentMd5())>0);
            } finally {
              objectStorageClient.SetMaxObjects("");
              objectStorageClient.SetStorePrefixList(false);
              objectStorageClient.SetIfMatch("");
              objectStorageClient.SetIncludeContentMd5("");
            }
          }
          break;
      }
    }
    /// <summary>
    /// Bucket-style providers: an empty key part calls CreateBucket, and otherwise the key is
    /// stored with a trailing "/" through PutObject, with an empty body (the client's local file
    /// and upload stream are cleared first). Providers 1, 3 and 4 are split into parent and
    /// name (last argument false).
    /// </summary>
    private void CreateRemoteDirectory(string directory){
      // Example: a key part "new" is written as the object "new/", while "new/" is written
      // unchanged.
      TextBuilder path=new TextBuilder();
      ResolveRemotePath(directory,remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        case 0:
          // Clearing the client's local file and upload stream gives PutObject no content to send.
          // The next PrepareProvider hands localFile to the client again, and the next upload
          // passes uploadStream again.
          s3Client.GetLocalFile().Clear(); s3Client.SetUploadStream((TransferStream)null);
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Key=new TextBuilder();
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Key,true);
          // No RequireRemotePath runs here, so an empty bucket part is passed on; with an empty
          // key as well, it leads to CreateBucket.
          s3Client.SetBucketName(s3Bucket.GetString());
          if (s3Key.Length()==0) {
            s3Client.CreateBucket();
          } else {
            if (!s3Key.EndsWith("/")) {
              s3Key.Append("/");
            }
            s3Client.PutObject(s3Key.GetString());
          }
          break;
        case 6:
          azureBlobClient.GetLocalFile().Clear(); azureBlobClient.SetUploadStream((TransferStream)null);
          azureBlobClient.ClearDirectory(path.GetString());
          break;
        case 11:
          // Codes 11, 2 and 10 receive the full path without the client's local file or upload
          // stream being cleared first.
          azureFileClient.DeleteItem(path.GetString());
          break;
        case 12:
          b2Client.GetLocalFile().Clear(); b2Client.SetUploadStream((TransferStream)null);
          b2Client.SetRawResponseHeaders(path.GetString());
          break;
        case 1:
          TextBuilder cloudParent=new TextBuilder();
          TextBuilder cloudName=new TextBuilder();
          // With the last argument false, the path is split into a parent and a final name instead
          // of a bucket and a key, and the client receives both.
          PathParser.SplitPath(path.GetString(),cloudParent,cloudName,false);
          cloudDriveClient.CreateFolderIn(cloudParent.GetString(),cloudName.GetString());
          break;
        case 8:
          digitalOceanClient.GetLocalFile().Clear(); digitalOceanClient.SetUploadStream((TransferStream)null);
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanKey,true);
          digitalOceanClient.SetBucketName(oceanBucket.GetString());
          if (oceanKey.Length()==0) {
            digitalOceanClient.CreateBucket();
          } else {
            if (!oceanKey.EndsWith("/")) {
              oceanKey.Append("/");
            }
            digitalOceanClient.PutObject(oceanKey.GetString());
          }
          break;
        case 2:
          cloudSyncClient.CreateFolder(path.GetString());
          break;
        case 3:
          TextBuilder driveParent=new TextBuilder();
          TextBuilder driveName=new TextBuilder();
          PathParser.SplitPath(path.GetString(),driveParent,driveName,false);
          googleDriveClient.Rename(driveParent.GetString(),driveName.GetString());
          break;
        case 9:
          googleStorageClient.GetLocalFile().Clear(); googleStorageClient.SetUploadStream((TransferStream)null);
          googleStorageClient.RemoveFolder(path.GetString());
          break;
        case 10:
          hdfsClient.IsDefined(path.GetString());
          break;
        case 13:
          ibmClient.GetLocalFile().Clear(); ibmClient.SetUploadStream((TransferStream)null);
          ibmClient.RemoveEmptyFolder(path.GetString());
          break;
        case 14:
          linodeClient.GetLocalFile().Clear(); linodeClient.SetUploadStream((TransferStream)null);
          linodeClient.RemoveEmptyFolder(path.GetString());
          break;
        case 4:
          TextBuilder sessionParent=new TextBuilder();
          TextBuilder sessionName=new TextBuilder();
          PathParser.SplitPath(path.GetString(),sessionParent,sessionName,false);
          sessionClient.SelectItem(sessionParent.GetString(),sessionName.GetString());
          break;
        case 7:
          objectStorageClient.GetLocalFile().Clear(); objectStorageClient.SetUploadStream((TransferStream)null);
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          if (storeKey.Length()==0) {
            objectStorageClient.CreateBucket();
          } else {
            if (!storeKey.EndsWith("/")) {
              storeKey.Append("/");
            }
            objectStorageClient.PutObject(storeKey.GetString());
          }
          break;
      }
    }
    /// <summary>
    /// Resolves the name like the other actions. For codes 0 and 8, an empty key deletes every
    /// listed entry and then the bucket, while a key removes one object ending in a slash.
    /// </summary>
    private void RemoveRemoteDirectory(string directory){
      TextBuilder path=new TextBuilder();
      ResolveRemotePath(directory,remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        case 0:
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Key=new TextBuilder();
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Key,true);
          s3Client.SetBucketName(s3Bucket.GetString());
          // An empty key part for provider 0 deletes the entries of every ListUploads page through
          // GetComposeObjects, then calls DeleteBucket.
          if (s3Key.Length()==0) {
            // Every entry of each page is deleted before the loop tests for more. DeleteBucket
            // runs only after the loop ends, so a failed delete leaves the bucket in place.
            do {
            s3Client.ListUploads();
            for (int i=0; i<s3Client.GetComposeObjects().Size(); i++) {
              s3Client.DeleteObject(((ListEntry)s3Client.GetComposeObjects().ItemAt(i)).GetKey());
            }
            } while (TextLength(s3Client.GetIncludeContentMd5())>0);
            s3Client.DeleteBucket();
          } else {
            // Example: removing "old" deletes the object "old/", the form that
            // CreateRemoteDirectory writes.
            if (!s3Key.EndsWith("/")) {
              s3Key.Append("/");
            }
            s3Client.DeleteObject(s3Key.GetString());
          }
          break;
        case 6:
          azureBlobClient.DeleteDirectoryRecursive(path.GetString());
          break;
        case 11:
          azureFileClient.DeleteFolder(path.GetString());
          break;
        case 12:
          b2Client.SetApplicationKeyId(path.GetString());
          break;
        case 1:
          cloudDriveClient.DeleteFolderTree(path.GetString());
          break;
        case 8:
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanKey,true);
          digitalOceanClient.SetBucketName(oceanBucket.GetString());
          if (oceanKey.Length()==0) {
            do {
            digitalOceanClient.ListUploads();
            for (int i=0; i<digitalOceanClient.GetComposeObjects().Size(); i++) {
              digitalOceanClient.DeleteObject(((ListEntry)digitalOceanClient.GetComposeObjects().ItemAt(i)).GetKey());
            }
            } while (TextLength(digitalOceanClient.GetIncludeContentMd5())>0);
            digitalOceanClient.DeleteBucket();
          } else {
            if (!oceanKey.EndsWith("/")) {
              oceanKey.Append("/");
            }
            digitalOceanClient.DeleteObject(oceanKey.GetString());
          }
          break;
        case 2:
          cloudSyncClient.DeleteResource(path.GetString());
          break;
        case 3:
          googleDriveClient.Trash(path.GetString());
          break;
        case 9:
          googleStorageClient.ListObjects(path.GetString());
          break;
        case 10:
          hdfsClient.AppendToFile(path.GetString());
          break;
        case 13:
          ibmClient.ClearFolder(path.GetString());
          break;
        case 14:
          linodeClient.ClearFolder(path.GetString());
          break;
        case 4:
          sessionClient.Reload(path.GetString());
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          // Provider 7 calls DeleteBucket directly, without the per-entry deletes done for
          // providers 0 and 8.
          if (storeKey.Length()==0) {
            objectStorageClient.DeleteBucket();
          } else {
            if (!storeKey.EndsWith("/")) {
              storeKey.Append("/");
            }
            objectStorageClient.DeleteObject(storeKey.GetString());
          }
          break;
      }
    }
    /// <summary>
    /// The old name comes from RemoteFile and the current directory. newName is passed to the
    /// client as given, without path resolution.
    /// </summary>
    private void RenameRemoteFile(string newName){
      TextBuilder path=new TextBuilder();
      // path holds newName only briefly, so that its Contains test can be used before the same
      // builder is reused.
      path.Assign(newName);
      // Example: RemoteFile "a.txt", directory "/docs" and new name "b.txt" rename "/docs/a.txt"
      // to "b.txt". A new name such as "x/b.txt" stops with 601.
      if (remoteFile.Length()==0) throw new ProviderException(604,"Please specify a remote file for rename.");
      // Checked before path is cleared and reused for the resolved source path.
      if (path.Contains("/")) throw new ProviderException(601,"Renaming a file to a different path is not supported.");
      path.Clear();
      ResolveRemotePath(remoteFile.GetString(),remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        // Providers 0, 6, 11, 12 and 8 always throw 601 here, after path resolution but before any
        // client call.
        case 0:
          throw new ProviderException(601,"RenameFile is not supported for AmazonS3.");
        case 6:
          throw new ProviderException(601,"RenameFile is not supported for AzureBlob.");
        case 11:
          throw new ProviderException(601,"RenameFile is not supported for AzureFile.");
        case 12:
          throw new ProviderException(601,"RenameFile is not supported for BackblazeB2.");
        case 1:
          // Codes 1, 2, 3, 4 and 10 clear the client's local file before the call; codes 9, 13 and
          // 14 do not.
          cloudDriveClient.GetLocalFile().Clear();
          cloudDriveClient.RenameItem(path.GetString(),newName);
          break;
        case 8:
          throw new ProviderException(601,"RenameFile is not supported for DigitalOcean.");
        case 2:
          cloudSyncClient.GetLocalFile().Clear();
          cloudSyncClient.RenameItem(path.GetString(),newName);
          break;
        case 3:
          googleDriveClient.GetLocalFile().Clear();
          googleDriveClient.IsDefinedPair(path.GetString(),newName);
          break;
        case 9:
          googleStorageClient.RenameFile(path.GetString(),newName);
          break;
        case 10:
          hdfsClient.GetLocalFile().Clear();
          hdfsClient.RenameFile(path.GetString(),newName);
          break;
        case 13:
          ibmClient.InitiateUpload(path.GetString(),newName);
          break;
        case 14:
          linodeClient.ListParts(path.GetString(),newName);
          break;
        case 4:
          sessionClient.GetLocalFile().Clear();
          sessionClient.AppendWithValue(path.GetString(),newName);
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          // Code 7 is the only bucket-style code that renames, and it requires a bucket part, as
          // delete and download do.
          RequireRemotePath(storeBucket);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          objectStorageClient.RenameObject(storeKey.GetString(),newName);
          break;
      }
    }
    /// <summary>
    /// RemoteFile is required (604). A local file or an upload stream is also required (611).
    /// </summary>
    private void UploadRemoteFile(){
      TextBuilder path=new TextBuilder();
      if (remoteFile.Length()==0) throw new ProviderException(604,"Please specify a remote file for upload.");
      // Example: an empty LocalFile path together with a null upload stream gives 611; either one
      // alone is enough to proceed.
      if ((localFile.GetLength()==0) && uploadStream==null) throw new ProviderException(611,"Please specify a local file for upload.");
      ResolveRemotePath(remoteFile.GetString(),remoteDirectory.GetString(),path);
      switch (serviceProvider) {
        case 0:
          TextBuilder s3Bucket=new TextBuilder();
          TextBuilder s3Key=new TextBuilder();
          PathParser.SplitPath(path.GetString(),s3Bucket,s3Key,true);
          RequireRemotePath(s3Bucket);
          // Every provider gets SetStartByte(0) before uploading, whatever StartByte holds.
          s3Client.SetStartByte(0);
          s3Client.SetBucketName(s3Bucket.GetString());
          // Existence probe. Any ProviderException from GetObjectMetadata counts as "not found",
          // and success throws 608.
          if (!overwrite) {
            bool exists=false;
            try {
              // The probe runs only when Overwrite is false. With Overwrite true, the object is
              // written without any probe.
              s3Client.GetObjectMetadata(s3Key.GetString());
              exists=true;
            } catch (ProviderException) {
            }
            if (exists) throw new ProviderException(608,"Item with the same name already exists.");
          }
          // The stream is set after the probe and right before PutObject.
          s3Client.SetUploadStream(uploadStream);
          s3Client.PutObject(s3Key.GetString());
          break;
        case 6:
          // Codes 6 and 11 make no existence check at this level; Overwrite reaches them only
          // through SetOverwrite in PrepareProvider.
          azureBlobClient.SetUploadStream(uploadStream);
          azureBlobClient.SetStartByte(0);
          azureBlobClient.UploadFile(path.GetString());
          break;
        case 11:
          azureFileClient.SetUploadStream(uploadStream);
          azureFileClient.SetStartByte(0);
          azureFileClient.UploadFileObject(path.GetString());
          break;
        case 12:
          b2Client.SetUploadStream(uploadStream);
          b2Client.SetStartByte(0);
          // Codes 12, 9, 13 and 14 make no existence check here and pass Overwrite to the upload
          // call itself.
          b2Client.MoveItem(path.GetString(),overwrite);
          break;
        case 1:
          TextBuilder cloudParent=new TextBuilder();
          TextBuilder cloudName=new TextBuilder();
          bool createNewVersion=false;
          // If the item exists, Overwrite false throws 608. With Overwrite and
          // NewVersionOnOverwrite, the upload goes through d on the existing path. With Overwrite
          // only, the item is removed with i and then uploaded as new through g.
          if (cloudDriveClient.ItemExists(path.GetString())) {
            if (overwrite) {
              if (newVersionOnOverwrite) {
                createNewVersion=true;
              } else {
                // The existing item is deleted before the new upload is tried, so a failed upload
                // leaves no item at that path.
                cloudDriveClient.DeleteFileItem(path.GetString());
              }
            } else throw new ProviderException(608,"Item with the same name already exists.");
          }
          cloudDriveClient.SetUploadStream(uploadStream);
          cloudDriveClient.SetStartByte(0);
          if (createNewVersion) {
            // UploadNewVersion takes the full path, while a new file is sent as a parent and a
            // name.
            cloudDriveClient.UploadNewVersion(path.GetString());
          } else {
            PathParser.SplitPath(path.GetString(),cloudParent,cloudName,false);
            cloudDriveClient.UploadNewFile(cloudParent.GetString(),cloudName.GetString());
          }
          break;
        case 8:
          TextBuilder oceanBucket=new TextBuilder();
          TextBuilder oceanKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),oceanBucket,oceanKey,true);
          RequireRemotePath(oceanBucket);
          digitalOceanClient.SetStartByte(0);
          digitalOceanClient.SetBucketName(oceanBucket.GetString());
          if (!overwrite) {
            bool exists=false;
            try {
              digitalOceanClient.GetObjectMetadata(oceanKey.GetString());
              exists=true;
            } catch (ProviderException) {
            }
            if (exists) throw new ProviderException(608,"Item with the same name already exists.");
          }
          digitalOceanClient.SetUploadStream(uploadStream);
          digitalOceanClient.PutObject(oceanKey.GetString());
          break;
        case 2:
          // Codes 2, 10 and 4 probe with a single client call and throw 608 only when Overwrite is
          // false and the call returns true. With Overwrite true, short-circuit evaluation skips
          // the probe.
          if ((!overwrite && cloudSyncClient.ItemExists(path.GetString()))) throw new ProviderException(608,"Item with the same name already exists.");
          cloudSyncClient.SetUploadStream(uploadStream);
          cloudSyncClient.SetStartByte(0);
          cloudSyncClient.UploadFile(path.GetString());
          break;
        case 3:
          TextBuilder driveParent=new TextBuilder();
          TextBuilder driveName=new TextBuilder();
          // With Overwrite, the existing item is deleted before the new upload starts. If the
          // upload then fails, the earlier item is already gone.
          if (googleDriveClient.SetResumeUrl(path.GetString())) {
            if (overwrite) {
              googleDriveClient.Delete(path.GetString());
            } else throw new ProviderException(608,"Item with the same name already exists.");
          }
          googleDriveClient.SetUploadStream(uploadStream);
          googleDriveClient.SetStartByte(0);
          PathParser.SplitPath(path.GetString(),driveParent,driveName,false);
          googleDriveClient.SetQueryParameter(driveParent.GetString(),driveName.GetString());
          break;
        case 9:
          googleStorageClient.SetUploadStream(uploadStream);
          googleStorageClient.SetStartByte(0);
          googleStorageClient.CopyFile(path.GetString(),overwrite);
          break;
        case 10:
          if ((!overwrite && hdfsClient.CreateFile(path.GetString()))) throw new ProviderException(608,"Item with the same name already exists.");
          hdfsClient.SetUploadStream(uploadStream);
          hdfsClient.SetStartByte(0);
          hdfsClient.CreateFileFromPath(path.GetString());
          break;
        case 13:
          ibmClient.SetUploadStream(uploadStream);
          ibmClient.SetStartByte(0);
          ibmClient.CreateFileNoOverwrite(path.GetString(),overwrite);
          break;
        case 14:
          linodeClient.SetUploadStream(uploadStream);
          linodeClient.SetStartByte(0);
          linodeClient.CreateFileNoOverwrite(path.GetString(),overwrite);
          break;
        case 4:
          TextBuilder sessionParent=new TextBuilder();
          TextBuilder sessionName=new TextBuilder();
          if ((!overwrite && sessionClient.TryExecute(path.GetString()))) throw new ProviderException(608,"Item with the same name already exists.");
          sessionClient.SetUploadStream(uploadStream);
          sessionClient.SetStartByte(0);
          PathParser.SplitPath(path.GetString(),sessionParent,sessionName,false);
          sessionClient.ActivateWith(sessionParent.GetString(),sessionName.GetString());
          break;
        case 7:
          TextBuilder storeBucket=new TextBuilder();
          TextBuilder storeKey=new TextBuilder();
          PathParser.SplitPath(path.GetString(),storeBucket,storeKey,true);
          RequireRemotePath(storeBucket);
          objectStorageClient.SetStartByte(0);
          objectStorageClient.SetBucketName(storeBucket.GetString());
          if (!overwrite) {
            bool exists=false;
            try {
              objectStorageClient.GetObjectMetadata(storeKey.GetString());
              exists=true;
            } catch (ProviderException) {
            }
            if (exists) throw new ProviderException(608,"Item with the same name already exists.");
          }
          objectStorageClient.SetUploadStream(uploadStream);
          objectStorageClient.PutObject(storeKey.GetString());
          break;
      }
    }
    /// <summary>
    /// Called only by RunAction and ChangeRemoteDirectory. The setters do not check it, so settings
    /// can change while an action runs.
    /// </summary>
    private void EnsureIdle(){
      if (currentAction!=0) throw new ProviderException(143,"Busy performing current action");
    }
    /// <summary>
    /// Applied only to the bucket part of codes 0, 7 and 8, never to the key.
    /// </summary>
    private void RequireRemotePath(TextBuilder bucket){
      if (bucket.Length()==0) throw new ProviderException(604,"RemotePath must be specified.");
    }
    /// <summary>
    /// An empty name leaves result empty. A name for which result.StartsWith("/") is true is returned
    /// unchanged. Otherwise the directory, given a leading "/" when it lacks one, is joined to the
    /// name with "/". An empty directory gives "/" plus the name.
    /// </summary>
    private void ResolveRemotePath(string name,string directory,TextBuilder result){
      // Examples: the name "a.txt" with directory "docs" or "/docs" gives "/docs/a.txt", and with
      // "" gives "/a.txt". Dot segments in the name stay as text, so "../a.txt" under "/docs"
      // gives "/docs/../a.txt".
      result.Assign(name);
      if (result.Length()>0) {
        if (result.StartsWith("/")) {
          return;
        }
        result.Assign(directory);
        if (result.Length()>0 && !result.StartsWith("/")) {
          result.Assign("/");
          result.Append(directory);
        }
        result.Append("/");
        result.Append(name);
      }
    }
    /// <summary>
    /// Checks existence through FileReader.Exists() on file.GetPath(). An empty path is passed through as
    /// it is.
    /// </summary>
    private bool LocalFileExists(LocalFileInfo file){
      bool exists=false;
      FileReader reader=new FileReader(file.GetPath());
      // The result is only what FileReader.Exists reports; it is read again on each call and never
      // cached.
      if (reader.Exists()) {
        exists=true;
      }
      return exists;
    }
    /// <summary>
    /// Patterns tried in order when parsing provider time strings. Keep the more specific
    /// fractional-second forms ahead of the shorter ones.
    /// </summary>
    public static string[] DateFormats={"yyyy-MM-dd'T'HH:mm:ss.SSS'Z'","yyyy-MM-dd'T'HH:mm:ss.fff'Z'","yyyy-MM-dd'T'HH:mm:ss.SS'Z'","yyyy-MM-dd'T'HH:mm:ss.ff'Z'","yyyy-MM-dd'T'HH:mm:ss.S'Z'","yyyy-MM-dd'T'HH:mm:ss.f'Z'","yyyy-MM-dd'T'HH:mm:ss'Z'","yyyy-MM-dd'T'HH:mm:sszzzz","yyyy-MM-dd HH:mm:ss","yyyyMMdd HH:mm:ss","E, dd MMM yyyy HH:mm:ss z","ddd, dd MMM yyyy HH':'mm':'ss 'GMT'"};
    /// <summary>
    /// Leaves the value unchanged when either the date or DateFormat is empty. A value ending in
    /// "Z" gets its offset applied through ShiftTo(LocalOffsetMinutes()) for every provider except 1.
    /// </summary>
    private void FormatDate(TextBuilder date){
      TextBuilder format=new TextBuilder();
      format.Assign(dateFormat.GetString());
      if (date.Length()>0 && format.Length()>0) {
        // The provider text first goes through Normalize with the DateFormats list, and the result
        // is wrapped in a ProviderTime.
        ProviderTime parsed=new ProviderTime(ProviderTime.Normalize(date.GetString(),DateFormats,true));
        // Code 1 times are formatted without the offset shift. For the other codes, only text
        // ending in "Z" is shifted.
        if (serviceProvider!=1) {
          if (date.EndsWith("Z")) {
            int offset=parsed.LocalOffsetMinutes();
            parsed.ShiftTo(offset);
          }
        }
        // The pattern is read from dateFormat again, the same text that was copied into format
        // above.
        date.Assign(parsed.Format(dateFormat.GetString()));
      }
    }
    private bool MatchesMask(TextBuilder name,TextBuilder mask,bool ignoreCase){
      // Mask syntax and matching rules are whatever wildcardMatcher implements; this method only
      // unwraps the two texts.
      return wildcardMatcher.Matches(name.GetString(),mask.GetString(),ignoreCase);
    }
    private void SplitPath(string path,string separator,StringList result){
      // result is emptied first, so its earlier contents never mix into the new split.
      result.RemoveAll();
      string[] parts=Codec.Split(path,separator);
      for (int i=0; i<parts.Length; i++) {
        if (parts[i].Length>0) {
          result.Append(parts[i]);
        }
      }
    }
	/// <summary>
	/// Ignored outside a listing action. A non-empty RemoteFile acts as a name mask, using
	/// IgnoreFileMaskCasing. A null fileName is matched as empty text, but the original value is
	/// stored and sent.
	/// </summary>
	public void AddDirListItem(string fileName,bool isDir,long fileSize,string fileTime,string fileId){
      TextBuilder name=new TextBuilder();
      // A null fileName leaves name empty, so a non-empty mask is tested against empty text.
      if (fileName!=null) name.Assign(fileName);
      if (currentAction==7) {
        // Example: an empty RemoteFile accepts every entry. With a mask set, only names that
        // MatchesMask accepts are stored and reported.
        if (remoteFile.Length()==0 || MatchesMask(name,remoteFile,ignoreFileMaskCasing)) {
          TextBuilder time=new TextBuilder();
          time.Assign(fileTime);
          // The time is reformatted before both the stored item and the DirList event, so they
          // carry the same text.
          FormatDate(time);
          fileTime=time.GetString();
          // Stored with the reformatted time and the provider's file id, which the
          // NormalizedFileName query returns by index for code 3.
          DirListItem item=new DirListItem(fileName,fileTime,isDir,fileSize,fileId);
		  dirList.Add(item);
          // The entry is added before the event fires, so a handler reading GetDirList already
          // sees it.
          FireDirList(fileName,isDir,fileSize,fileTime);
        }
      }
    }
    /// <summary>
    /// Each Notify method passes its arguments unchanged to the matching Fire method.
    /// </summary>
    public void NotifyEndTransfer(int direction){
      FireEndTransfer(direction);
    }
    public void NotifyError(int code,string description){
      FireError(code,description);
    }
    public void NotifyLog(int level,string message,string type){
      FireLog(level,message,type);
    }
    public void NotifyProgress(int direction,long bytesTransferred,long totalBytes,int percentDone){
      FireProgress(direction,bytesTransferred,totalBytes,percentDone);
    }
    public void NotifySslServerAuthentication(byte[] certEncoded,string certSubject,string certIssuer,string status,bool[] accept){
      // The sink receives the same accept array reference, so values it writes into accept are
      // visible to whoever passed the array in.
      FireSSLServerAuthentication(certEncoded,certSubject,certIssuer,status,accept);
    }
    public void NotifySslStatus(string message){
      FireSSLStatus(message);
    }
    public void NotifyStartTransfer(int direction){
      FireStartTransfer(direction);
    }
    /// <summary>
    /// When AllowTransferEventOnly is set, DiscardChunk is called on the current provider's client before the
    /// event fires. This assumes the client was already created by the running action.
    /// </summary>
    public void NotifyTransfer(int direction,long bytesTransferred,int percentDone,byte[] text){
      // The switch has no default, so codes without a case call nothing here.
      if (allowTransferEventOnly) {
        switch (serviceProvider) {
          case 0:
            s3Client.DiscardChunk();
            break;
          case 6:
            azureBlobClient.DiscardChunk();
            break;
          case 11:
            azureFileClient.DiscardChunk();
            break;
          case 12:
            b2Client.DiscardChunk();
            break;
          case 1:
            cloudDriveClient.DiscardChunk();
            break;
          case 8:
            digitalOceanClient.DiscardChunk();
            break;
          case 2:
            cloudSyncClient.DiscardChunk();
            break;
          case 3:
            googleDriveClient.DiscardChunk();
            break;
          case 9:
            googleStorageClient.DiscardChunk();
            break;
          case 10:
            hdfsClient.DiscardChunk();
            break;
          case 13:
            ibmClient.DiscardChunk();
            break;
          case 14:
            linodeClient.DiscardChunk();
            break;
          case 4:
            sessionClient.DiscardChunk();
            break;
          case 7:
            objectStorageClient.DiscardChunk();
            break;
        }
      }
      // The event fires whether or not AllowTransferEventOnly is set; only the DiscardChunk call
      // depends on it.
      FireTransfer(direction,bytesTransferred,percentDone,text);
    }
    /// <summary>
    /// Each Fire* method forwards to the owner only when it implements ITransferEvents. Otherwise
    /// the event is dropped.
    /// </summary>
    public void FireDirList(string fileName,bool isDir,long fileSize,string fileTime){
      if (eventSink!=null) eventSink.FireDirList(fileName,isDir,fileSize,fileTime);
    }
    public void FireEndTransfer(int direction){
      if (eventSink!=null) eventSink.FireEndTransfer(direction);
    }
    /// <summary>
    /// Because FireError overrides the base method, any call to FireError on this object, including
    /// one made through a base-class reference, goes to the sink.
    /// </summary>
    public override void FireError(int code,string description){
      if (eventSink!=null) eventSink.FireError(code,description);
    }
    public void FireLog(int level,string message,string type){
      if (eventSink!=null) eventSink.FireLog(level,message,type);
    }
    public void FireProgress(int direction,long bytesTransferred,long totalBytes,int percentDone){
      if (eventSink!=null) eventSink.FireProgress(direction,bytesTransferred,totalBytes,percentDone);
    }
    public void FireSSLServerAuthentication(byte[] certEncoded,string certSubject,string certIssuer,string status,bool[] accept){
      if (eventSink!=null) eventSink.FireSSLServerAuthentication(certEncoded,certSubject,certIssuer,status,accept);
    }
    public void FireSSLStatus(string message){
      if (eventSink!=null) eventSink.FireSSLStatus(message);
    }
    public void FireStartTransfer(int direction){
      if (eventSink!=null) eventSink.FireStartTransfer(direction);
    }
    public void FireTransfer(int direction,long bytesTransferred,int percentDone,byte[] text){
      if (eventSink!=null) eventSink.FireTransfer(direction,bytesTransferred,percentDone,text);
    }
#pragma warning restore 67

  }

}
