/*
 * Gives PathParser's members the extra names its clients call them by. Each property and method
 * here only forwards to one target member, passing every argument through unchanged and returning
 * its result. Many names share one target, so a value set through one name (startByte, for
 * example) is what its sibling names (uploadedBytes, transferOffset) then read. The only state of
 * its own is requestSequence, which three boolean aliases share. This part adds no call order of
 * its own; any order rule is the target member's.
 */
using System;

namespace App.Uploads
{
    /// <summary>
    /// The names under which the clients call PathParser's members. Each is a one-line alias of
    /// the member that holds the code.
    /// </summary>
    internal abstract partial class PathParser
    {
        /// <summary>
        /// Backing field shared by inBlockUpload, inUploadSequence and keepRequestState. It starts
        /// false, so a new parser is outside a sequence until one of those three names sets it.
        /// </summary>
        private bool requestSequence;

        // ---- fields under other names ----

        /// <summary>A request sequence (multipart, session) is running: skip the per-request reset.</summary>
        protected internal bool inBlockUpload { get { return requestSequence; } set { requestSequence = value; } }
        /// <summary>
        /// Same field as inBlockUpload, so setting this, inBlockUpload or keepRequestState changes
        /// all three.
        /// </summary>
        protected internal bool inUploadSequence { get { return requestSequence; } set { requestSequence = value; } }
        protected internal bool keepRequestState { get { return requestSequence; } set { requestSequence = value; } }

        protected internal bool overwrite { get { return Overwrite; } set { Overwrite = value; } }
        /// <summary>
        /// uploadedBytes, startByte and transferOffset all read and write StartByte. For example,
        /// setting transferOffset to 4096 makes uploadedBytes and startByte return 4096 as well.
        /// </summary>
        protected internal long uploadedBytes { get { return StartByte; } set { StartByte = value; } }
        protected internal long startByte { get { return StartByte; } set { StartByte = value; } }
        protected internal long transferOffset { get { return StartByte; } set { StartByte = value; } }
        /// <summary>
        /// The only alias of DownloadStream. inputStream, uploadStream and uploadSource on the next
        /// lines all map to UploadStream instead.
        /// </summary>
        protected internal TransferStream outputStream { get { return DownloadStream; } set { DownloadStream = value; } }
        protected internal TransferStream inputStream { get { return UploadStream; } set { UploadStream = value; } }
        protected internal TransferStream uploadStream { get { return UploadStream; } set { UploadStream = value; } }
        protected internal TransferStream uploadSource { get { return UploadStream; } set { UploadStream = value; } }
        /// <summary>
        /// Three names for ExtraFields with no setter: callers get the one list object and can't
        /// replace it with another.
        /// </summary>
        protected internal EntryList queryParams { get { return ExtraFields; } }
        protected internal EntryList requestParameters { get { return ExtraFields; } }
        protected internal EntryList pendingQueryParams { get { return ExtraFields; } }
        /// <summary>
        /// requestHeaders is FormFields, not ExtraFields. SetHeader, AddHeader and the other header
        /// aliases below write to this same FormFields list through AddFormField.
        /// </summary>
        protected internal EntryList requestHeaders { get { return FormFields; } }
        protected internal TextBuilder workBuffer { get { return ScratchBuffer; } }
        /// <summary>
        /// accumulateResults and appendResults are one flag, AccumulatePages, so setting either one
        /// changes both.
        /// </summary>
        protected internal bool accumulateResults { get { return AccumulatePages; } set { AccumulatePages = value; } }
        protected internal bool appendResults { get { return AccumulatePages; } set { AccumulatePages = value; } }
        protected internal LocalFileInfo localFile { get { return LocalFile; } }
        /// <summary>
        /// fragmentSize and blockSize are one value, FragmentSize, so setting one changes what the
        /// other returns.
        /// </summary>
        protected internal int fragmentSize { get { return FragmentSize; } set { FragmentSize = value; } }
        protected internal int blockSize { get { return FragmentSize; } set { FragmentSize = value; } }
        /// <summary>
        /// pageRange and byteRange return the same Range builder, so text put into it through one
        /// name shows through the other.
        /// </summary>
        protected internal TextBuilder pageRange { get { return Range; } }
        protected internal TextBuilder byteRange { get { return Range; } }

        // ---- sending ----

        protected internal void Execute(string url, int verb, string body) { SendText(url, verb, body); }
        /// <summary>
        /// Execute and SendRequest with a string body reach the three-argument SendText. Adding the
        /// last flag picks the four-argument overload instead.
        /// </summary>
        protected internal void SendRequest(string url, int verb, string body) { SendText(url, verb, body); }
        /// <summary>
        /// With the last flag, Execute, Transfer, SendRequest and SendHttpRequest all reach the
        /// four-argument SendText, passing last through unchanged.
        /// </summary>
        protected internal void Execute(string url, int verb, string body, bool last) { SendText(url, verb, body, last); }
        protected internal void Transfer(string url, int verb, string body, bool last) { SendText(url, verb, body, last); }
        protected internal void SendRequest(string url, int verb, string body, bool last) { SendText(url, verb, body, last); }
        protected internal void SendHttpRequest(string url, int verb, string body, bool last) { SendText(url, verb, body, last); }
        /// <summary>
        /// Byte-array forms reach SendData with data and length passed unchanged. Any rule about
        /// length against the array is SendData's.
        /// </summary>
        protected internal void SendRequest(string url, int verb, byte[] data, int length, bool last) { SendData(url, verb, data, length, last); }
        protected internal void SendRequestBody(string url, int verb, byte[] data, int length, bool last) { SendData(url, verb, data, length, last); }
        protected internal void SendUploadPart(string url, int verb, byte[] data, int length, bool last) { SendData(url, verb, data, length, last); }
        protected internal void SendRequestWithContent(string url, int verb, byte[] data, int length, bool last) { SendData(url, verb, data, length, last); }
        protected internal void SendPayload(string url, int verb, byte[] data, int length, bool last) { SendData(url, verb, data, length, last); }
        /// <summary>
        /// Transmit, ExecuteRequest and PerformRequest call SendRequest(int, bool). C# chooses that
        /// overload by argument types, not the string and byte-array SendRequest aliases in this
        /// file.
        /// </summary>
        protected internal void Transmit(int verb, bool parse) { SendRequest(verb, parse); }
        protected internal void ExecuteRequest(int verb, bool parse) { SendRequest(verb, parse); }
        protected internal void PerformRequest(int verb, bool parse) { SendRequest(verb, parse); }
        /// <summary>
        /// Three names for GetAttributeValue, each returning its string as is.
        /// </summary>
        protected internal string GetConfigValue(ConfigProperty property) { return GetAttributeValue(property); }
        protected internal string GetPropertyValue(ConfigProperty property) { return GetAttributeValue(property); }
        protected internal string EvaluateFunction(ConfigProperty property) { return GetAttributeValue(property); }
        /// <summary>
        /// Only forwards text to WriteRequestLog; this body throws nothing of its own.
        /// </summary>
        protected internal void ThrowResponseError(TextBuilder text) { WriteRequestLog(text); }
        /// <summary>
        /// This name and the six after it, down to ResetRequestFlags, all run FinishTransfer.
        /// </summary>
        protected internal void ClearRequestData() { FinishTransfer(); }
        protected internal void ClearRequestState() { FinishTransfer(); }
        protected internal void ResetRequest() { FinishTransfer(); }
        protected internal void Cleanup() { FinishTransfer(); }
        protected internal void EndRequest() { FinishTransfer(); }
        protected internal void ResetWriteState() { FinishTransfer(); }
        protected internal void ResetRequestFlags() { FinishTransfer(); }

        // ---- query parameters and headers ----

        protected internal void AddQueryParam(string name, string value) { SetExtraField(name, value); }
        /// <summary>
        /// int and long values reach the matching SetExtraField overload. AddQueryParameter below
        /// covers the same three types.
        /// </summary>
        protected internal void AddQueryParam(string name, int value) { SetExtraField(name, value); }
        protected internal void AddQueryParam(string name, long value) { SetExtraField(name, value); }
        protected internal void AddQueryParameter(string name, string value) { SetExtraField(name, value); }
        protected internal void AddQueryParameter(string name, int value) { SetExtraField(name, value); }
        protected internal void AddQueryParameter(string name, long value) { SetExtraField(name, value); }
        /// <summary>
        /// The If forms pass condition unchanged to SetExtraFieldIf, together with name and value.
        /// </summary>
        protected internal void AddQueryParamIf(bool condition, string name, int value) { SetExtraFieldIf(condition, name, value); }
        protected internal void AddQueryParamIf(bool condition, string name, string value) { SetExtraFieldIf(condition, name, value); }
        protected internal void AddQueryParameterIf(bool condition, string name, int value) { SetExtraFieldIf(condition, name, value); }
        protected internal void AddQueryParameterIf(bool condition, string name, string value) { SetExtraFieldIf(condition, name, value); }
        /// <summary>
        /// AddQueryParamIfSet and AddOptionalQueryParameter are the same SetExtraFieldIfSet call.
        /// </summary>
        protected internal void AddQueryParamIfSet(string name, string value) { SetExtraFieldIfSet(name, value); }
        protected internal void AddOptionalQueryParameter(string name, string value) { SetExtraFieldIfSet(name, value); }
        /// <summary>
        /// These header names reach AddFormField; SetHeaderInt and SetHeaderLong choose its int and
        /// long overloads.
        /// </summary>
        protected internal void SetHeader(string name, string value) { AddFormField(name, value); }
        protected internal void SetHeaderInt(string name, int value) { AddFormField(name, value); }
        protected internal void SetHeaderLong(string name, long value) { AddFormField(name, value); }
        protected internal void AddHeader(string name, string value) { AddFormField(name, value); }
        protected internal void SetHeaderIfSet(string name, string value) { AddFormFieldIfSet(name, value); }
        /// <summary>
        /// SetEntry and SetListParameter take the target list explicitly and pass allowDuplicates
        /// on to AddEntry unchanged.
        /// </summary>
        protected internal void SetEntry(EntryList list, string name, string value, bool allowDuplicates) { AddEntry(list, name, value, allowDuplicates); }
        protected internal void SetListParameter(EntryList list, string name, string value, bool allowDuplicates) { AddEntry(list, name, value, allowDuplicates); }
        protected internal string GetResponseHeader(string name) { return FindHeaderValue(name); }
        protected internal void GetResponseBody(TextBuilder text) { GetResponseText(text); }
        /// <summary>
        /// Passes value and flags in the same order to HasFlags.
        /// </summary>
        protected internal bool HasFlag(int value, int flags) { return HasFlags(value, flags); }

        // ---- lists, paths, checks ----

        protected internal void Join(StringList list, string separator, TextBuilder output) { JoinList(list, separator, output); }
        /// <summary>
        /// Split and SplitInto are the three-argument SplitList. The six-argument Split adds trim,
        /// keepEmpty and allowDuplicates, in that order.
        /// </summary>
        protected internal void Split(string text, string separator, StringList list) { SplitList(text, separator, list); }
        protected internal void SplitInto(string text, string separator, StringList list) { SplitList(text, separator, list); }
        protected internal void Split(string text, string separator, StringList list, bool trim, bool keepEmpty, bool allowDuplicates) { SplitList(text, separator, list, trim, keepEmpty, allowDuplicates); }
        /// <summary>
        /// This name and the seven after it (RequireValue, ValidateName, ValidateId and
        /// RequireArgument, each in two arities) all reach RequireNonEmpty. The name picks no
        /// different check.
        /// </summary>
        protected internal void RequireValue(string value, string message) { RequireNonEmpty(value, message); }
        protected internal void RequireValue(string value, string message, bool missingArgument) { RequireNonEmpty(value, message, missingArgument); }
        protected internal void ValidateName(string value, string message) { RequireNonEmpty(value, message); }
        protected internal void ValidateName(string value, string message, bool missingArgument) { RequireNonEmpty(value, message, missingArgument); }
        protected internal void ValidateId(string value, string message) { RequireNonEmpty(value, message); }
        protected internal void ValidateId(string value, string message, bool missingArgument) { RequireNonEmpty(value, message, missingArgument); }
        protected internal void RequireArgument(string value, string message) { RequireNonEmpty(value, message); }
        protected internal void RequireArgument(string value, string message, bool missingArgument) { RequireNonEmpty(value, message, missingArgument); }
        /// <summary>
        /// ParseMethod passes defaultValue through to ParseHttpMethod. GetMethodName works the
        /// other way, handing verb and the builder to GetHttpMethodName.
        /// </summary>
        protected internal int ParseMethod(string method, int defaultValue) { return ParseHttpMethod(method, defaultValue); }
        protected internal void GetMethodName(int verb, TextBuilder name) { GetHttpMethodName(verb, name); }

        // ---- transfers and files ----

        protected internal void SetKeepBody(bool decrypt) { StartDownload(decrypt); }
        /// <summary>
        /// SetKeepBody and the names after it pick a StartDownload overload by arity: decrypt only,
        /// then adding total, then adding beginProgress.
        /// </summary>
        protected internal void PrepareDownload(bool decrypt, long total) { StartDownload(decrypt, total); }
        protected internal void PrepareDownloadTarget(bool decrypt, long total) { StartDownload(decrypt, total); }
        protected internal void ConfigureTransfer(bool decrypt, long total, bool beginProgress) { StartDownload(decrypt, total, beginProgress); }
        protected internal void PrepareResponse(bool decrypt, long total, bool beginProgress) { StartDownload(decrypt, total, beginProgress); }
        protected internal void PrepareTransfer(bool decrypt, long total, bool beginProgress) { StartDownload(decrypt, total, beginProgress); }
        /// <summary>
        /// SetDownloadMode, EnableDownload and SetBinaryResponse all call CheckResumeDownload, not
        /// StartDownload.
        /// </summary>
        protected internal void SetDownloadMode(bool decrypt) { CheckResumeDownload(decrypt); }
        protected internal void EnableDownload(bool decrypt) { CheckResumeDownload(decrypt); }
        protected internal void SetBinaryResponse(bool decrypt) { CheckResumeDownload(decrypt); }
        /// <summary>
        /// StoreResponseBody, ReadResponseBody and StoreResponse are one call, CompleteDownload,
        /// each passing the buffer and the completed flag the same way.
        /// </summary>
        protected internal void StoreResponseBody(ByteBuffer data, bool completed) { CompleteDownload(data, completed); }
        protected internal void ReadResponseBody(ByteBuffer data, bool completed) { CompleteDownload(data, completed); }
        protected internal void StoreResponse(ByteBuffer data, bool completed) { CompleteDownload(data, completed); }
        protected internal void GetRangeHeaderValue(TextBuilder header) { BuildRangeHeader(header); }
        protected internal void GetRangeHeader(TextBuilder header) { BuildRangeHeader(header); }
        /// <summary>
        /// Three names for GetRemainingUploadLength. GetFileSize below differs: it takes a path and
        /// calls GetRemoteFileSize.
        /// </summary>
        protected internal long GetBodyLength(ByteBuffer data) { return GetRemainingUploadLength(data); }
        protected internal long GetUploadLength(ByteBuffer data) { return GetRemainingUploadLength(data); }
        protected internal long GetUploadSize(ByteBuffer data) { return GetRemainingUploadLength(data); }
        protected internal long GetFileSize(string path) { return GetRemoteFileSize(path); }
        /// <summary>
        /// IsPathEmpty, IsMemoryUpload and UseMemoryData all return TryReadLocalFile's result, so
        /// read the bool by that method's meaning, not by these names.
        /// </summary>
        protected internal bool IsPathEmpty(string path) { return TryReadLocalFile(path); }
        protected internal bool IsMemoryUpload(string path) { return TryReadLocalFile(path); }
        protected internal bool UseMemoryData(string path) { return TryReadLocalFile(path); }
        /// <summary>
        /// Three names that pass the builder to LoadTempFileText.
        /// </summary>
        protected internal void GetTempFileName(TextBuilder path) { LoadTempFileText(path); }
        protected internal void CreateTempFileName(TextBuilder path) { LoadTempFileText(path); }
        protected internal void CreateTempFilePath(TextBuilder path) { LoadTempFileText(path); }
        /// <summary>
        /// DeleteTempFile and DeleteFile are the same DeleteLocalFile call; nothing here limits the
        /// first to temporary files.
        /// </summary>
        protected internal void DeleteTempFile(string path) { DeleteLocalFile(path); }
        protected internal void DeleteFile(string path) { DeleteLocalFile(path); }
        protected internal void CopyResponseTo(ByteBuffer data) { WriteTransferData(data); }
        /// <summary>
        /// SetContentLength and SetUploadLength both pass total to BeginProgress.
        /// </summary>
        protected internal void SetContentLength(long total) { BeginProgress(total); }
        protected internal void SetUploadLength(long total) { BeginProgress(total); }
        protected internal void UploadInChunks(long total, ByteBuffer data, string path) { UploadFragments(total, data, path); }
        protected internal void UploadInFragments(long total, ByteBuffer data, string path) { UploadFragments(total, data, path); }
        /// <summary>
        /// ShouldUseTempFile, RequiresTransform and ShouldEncrypt all return HasEncryptionInput, so
        /// the three always agree.
        /// </summary>
        protected internal bool ShouldUseTempFile() { return HasEncryptionInput(); }
        protected internal bool RequiresTransform() { return HasEncryptionInput(); }
        protected internal bool ShouldEncrypt() { return HasEncryptionInput(); }
        /// <summary>
        /// The argument order target, encrypt, data, stream matches ProcessEncryption, so all three
        /// names can be swapped for one another.
        /// </summary>
        protected internal void WriteTempFile(string target, bool encrypt, ByteBuffer data, TransferStream stream) { ProcessEncryption(target, encrypt, data, stream); }
        protected internal void EncryptToFile(string target, bool encrypt, ByteBuffer data, TransferStream stream) { ProcessEncryption(target, encrypt, data, stream); }
        protected internal void TransformToFile(string target, bool encrypt, ByteBuffer data, TransferStream stream) { ProcessEncryption(target, encrypt, data, stream); }
        /// <summary>
        /// The only public member in this part of the class; every other member here is protected
        /// internal.
        /// </summary>
        public void ApplyLocalFile(LocalFileInfo file) { SetLocalFile(file); }
        /// <summary>
        /// This name and the six after it all run ResetForNewTransfer. The parameterless
        /// PrepareDownload among them shares its name with the StartDownload alias above and
        /// differs only by taking no arguments.
        /// </summary>
        protected internal void ResetRequestState() { ResetForNewTransfer(); }
        protected internal void ResetTransferState() { ResetForNewTransfer(); }
        protected internal void EndTransfer() { ResetForNewTransfer(); }
        protected internal void FinishDownload() { ResetForNewTransfer(); }
        protected internal void CleanupBody() { ResetForNewTransfer(); }
        protected internal void ResetProgress() { ResetForNewTransfer(); }
        protected internal void PrepareDownload() { ResetForNewTransfer(); }
        /// <summary>
        /// CloseUploadSource calls EndProgressScope.
        /// </summary>
        protected internal void CloseUploadSource() { EndProgressScope(); }
        /// <summary>
        /// ClearRequestBody and ResetRequestBody both run LogExchange.
        /// </summary>
        protected internal void ClearRequestBody() { LogExchange(); }
        protected internal void ResetRequestBody() { LogExchange(); }
        /// <summary>
        /// PrepareBody and PrepareUpload both run CheckLocalFileReadable.
        /// </summary>
        protected internal void PrepareBody() { CheckLocalFileReadable(); }
        protected internal void PrepareUpload() { CheckLocalFileReadable(); }
    }
}
