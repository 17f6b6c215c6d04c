/*
 * Holds the settings and transfer plumbing between a caller's configuration and the TransferEngine
 * base: local file or stream targets, encryption settings, byte ranges, fragmented uploads and
 * progress reporting. Settings live in fields exposed through getters, setters and the
 * GetAttributeValue config switch, and InitializeDefaults restores all of them from the
 * constructor and from ResetTransfer. A download runs StartDownload, then the engine's transfer
 * events, then CompleteDownload, which may decrypt a temporary ciphertext file;
 * ResetForNewTransfer and FinishTransfer later detach targets and clear per-request fields.
 * Progress is a small state machine in progressState, fed by FireStartTransfer, FireTransfer and
 * FireEndTransfer, which also forward events to the owner when it implements IApiParameters. A
 * non-empty local file and a download or upload stream exclude each other, because setting one
 * clears the other.
 */
using App.Uploads;
using System;
using System.IO;
using System.Security.Cryptography;

namespace App.Uploads
{
  internal abstract partial class PathParser : TransferEngine
  {
    protected internal bool AccumulatePages;
    /// <summary>
    /// When true, FireTransfer calls DiscardChunk before forwarding each chunk; it can be set only
    /// through the AllowTransferEventOnly config entry.
    /// </summary>
    private bool allowTransferEventOnly;
    /// <summary>
    /// Byte cap handed to the engine only while a download runs: StartDownload applies it through
    /// ApplyTransferLimit(true), and ResetForNewTransfer and ResetTransfer drop the engine limit
    /// back to 0.
    /// </summary>
    protected internal long TransferredDataLimit;
    /// <summary>
    /// Selects the cipher in CreateDecryptor and in the EncryptionContext; SetEncryptionAlgorithm
    /// keeps it within 0 to 12.
    /// </summary>
    protected internal int EncryptionAlgorithm;
    /// <summary>
    /// Upload fragment length in bytes used by UploadFragments and ReadFragment; it defaults to
    /// 10485760 and is never below 1.
    /// </summary>
    protected internal int FragmentSize;
    protected internal bool Overwrite;
    /// <summary>
    /// When true, progress counts include StartByte, so a transfer resumed at byte 500 of 1000
    /// starts at 50%; when false, both done and total are measured from StartByte and the same
    /// transfer starts at 0% of 500.
    /// </summary>
    protected internal bool ProgressAbsolute;
    protected internal int ProgressStep;
    /// <summary>
    /// Resume offset: SetStartByte clamps it to non-negative, BuildRangeHeader adds it to Range's
    /// start, UploadFragments reads from it, and it goes back to 0 after fragments are sent.
    /// </summary>
    protected internal long StartByte;
    protected internal bool UsePlatformHash;
    protected internal bool requestLogging;
    /// <summary>
    /// Adds BEGIN and END marker lines around each captured exchange in LogExchange.
    /// </summary>
    protected internal bool LogRequests;
    /// <summary>
    /// Path of the ciphertext file that an encrypted download to a file is written to;
    /// CompleteDownload decrypts it into LocalFile or data and then deletes it.
    /// </summary>
    protected internal TextBuilder DownloadTempFile = new TextBuilder();
    protected internal TextBuilder EncryptionIV = new TextBuilder();
    protected internal TextBuilder EncryptionKey = new TextBuilder();
    protected internal TextBuilder EncryptionPassword = new TextBuilder();
    protected internal LocalFileInfo LocalFile = new LocalFileInfo();
    /// <summary>
    /// Byte range text such as "0-499" or "500-", held without the "bytes=" prefix that
    /// BuildRangeHeader adds.
    /// </summary>
    protected internal TextBuilder Range = new TextBuilder();
    /// <summary>
    /// Request and Response accumulate capture text built by LogExchange and are read back through
    /// the RawRequest/FullRequest and RawResponse/FullResponse config entries.
    /// </summary>
    protected internal TextBuilder Request = new TextBuilder();
    protected internal TextBuilder Response = new TextBuilder();
    protected internal TextBuilder TempPath = new TextBuilder();
    /// <summary>
    /// Set only when the owner implements IApiParameters; the Fire* overrides forward events to it
    /// and skip forwarding while it is null.
    /// </summary>
    IApiParameters apiParameters = null;
    protected internal TransferStream DownloadStream = null;
    protected internal TransferStream UploadStream = null;
    /// <summary>
    /// Form fields accept duplicate names, while ExtraFields keep one entry per name, compared
    /// case-insensitively; FinishTransfer clears both.
    /// </summary>
    protected internal EntryList FormFields = new EntryList();
    protected internal EntryList ExtraFields = new EntryList();
    protected internal TextBuilder ScratchBuffer = new TextBuilder();
    /// <summary>
    /// Fragment count and number of fragments already done during UploadFragments; both go back to
    /// 0 when it finishes normally.
    /// </summary>
    int totalFragments;
    int currentFragment;
    /// <summary>
    /// Set by Interrupt and consumed by ThrowIfInterrupted, which clears it before throwing so each
    /// interrupt is reported once.
    /// </summary>
    bool interrupted;
    /// <summary>
    /// When true, Range is treated as already applied, so CheckOverwriteAllowed,
    /// CheckResumeDownload and StartDownload stop treating a non-zero Range as a resume.
    /// </summary>
    protected internal bool rangeApplied;
    /// <summary>
    /// Progress state: 0 idle, 1 and 2 a fragment-upload scope before and after its first update, 3
    /// and 4 a download scope before and after its first update.
    /// </summary>
    int progressState;
    /// <summary>
    /// progressBase is the bytes done before the current piece and progressCurrent the bytes within
    /// it. progressTotal is the expected total, or -1 when unknown. progressDepth counts nested
    /// BeginFragmentScope calls, and lastPercent is the last percentage reported.
    /// </summary>
    long progressBase;
    int lastPercent;
    long progressCurrent;
    int progressDepth;
    long progressTotal;

    /// <summary>
    /// Implemented by subclasses; SendText feeds it the request-charset bytes of a string with
    /// length -1.
    /// </summary>
    protected internal abstract void SendData(string name, int code, byte[] data, int length, bool last);
    /// <summary>
    /// SendRequest passes response body text to WriteRequestLog when it absorbs an error response,
    /// and to WriteResponseLog when logResponse is true.
    /// </summary>
    protected internal abstract void WriteRequestLog(TextBuilder text);
    protected internal abstract void WriteResponseLog(TextBuilder text);

    public PathParser(Object owner, Object context) : base(owner, context)
    {
      // Events reach the owner only through this reference, so an owner without IApiParameters
      // receives none.
      if (owner is IApiParameters)
        apiParameters = (IApiParameters) owner;
      this.InitializeDefaults();
    }

    /// <summary>
    /// Restores every setting to its default; both the constructor and ResetTransfer rely on it, so
    /// any new field needs its reset here.
    /// </summary>
    private void InitializeDefaults()
    {
      AccumulatePages = true;
      LogRequests = false;
      DownloadStream = null;
      TransferredDataLimit = 0;
      EncryptionAlgorithm = 0;
      totalFragments = 0;
      currentFragment = 0;
      FragmentSize = 10485760;
      interrupted = false;
      Overwrite = false;
      ProgressAbsolute = true;
      progressDepth = 0;
      ProgressStep = 1;
      rangeApplied = false;
      StartByte = 0;
      UploadStream = null;
      UsePlatformHash = true;
      requestLogging = false;
      // progressDepth is already 0 here, so the decrement goes negative and the full reset of the
      // progress fields runs.
      EndProgressScope();
      ClearExchangeLogs();
      SetBufferSize(1048576);
      DownloadTempFile.Clear();
      EncryptionIV.Clear();
      EncryptionKey.Clear();
      EncryptionPassword.Clear();
      LocalFile.Clear();
      FormFields.Clear();
      ExtraFields.Clear();
      Range.Clear();
      ScratchBuffer.Clear();
      TempPath.Clear();
      this.Config("AlwaysFireStartTransfer=True");
      allowTransferEventOnly = false;
      // SendText encodes and GetResponseText decodes with these charsets.
      charsets.SetRequestCharset("utf-8");
      charsets.SetResponseCharset("utf-8");
    }
    /// <summary>
    /// Returns EncryptionAlgorithm, the counterpart of SetEncryptionAlgorithm.
    /// </summary>
    public int GetNodeSet()
    {
      return EncryptionAlgorithm;
    }

    public void SetEncryptionAlgorithm(int value)
    {
      // Accepts exactly the values CreateDecryptor maps to a cipher; anything else throws before
      // the field changes.
      if (!(value >= 0 && value <= 12)) throw new ProviderException(202, "Invalid encryption algorithm.");
      EncryptionAlgorithm = value;
    }

    /// <summary>
    /// Returns the EncryptionIV text; the EncryptionIV config entry reads through it.
    /// </summary>
    public String IsXmlContent()
    {
      return EncryptionIV.GetString();
    }

    public void SetEncryptionIV(String value)
    {
      // Stored as hex text and decoded only when a decryptor or EncryptionContext is built.
      EncryptionIV.Assign(value);
    }

    public String GetEncryptionKey()
    {
      return EncryptionKey.GetString();
    }

    public void SetEncryptionKey(String value)
    {
      EncryptionKey.Assign(value);
    }

    public String GetEncryptionPassword()
    {
      return EncryptionPassword.GetString();
    }

    public void SetEncryptionPassword(String value)
    {
      EncryptionPassword.Assign(value);
    }

    public int GetFragmentSize()
    {
      return FragmentSize;
    }

    public void SetFragmentSize(int value)
    {
      // The upper bound equals int.MaxValue, so only values below 1 are rejected in practice.
      if (!(value >= 1 && value <= 2147483647)) throw new ProviderException(202, "Valid values for FragmentSize are 1 to 2147483647, inclusive.");
      FragmentSize = value;
    }

    public String GetLocalPath()
    {
      return GetLocalFilePath();
    }

    /// <summary>
    /// When LocalFile is non-empty afterwards, any download or upload stream is detached so file
    /// and stream targets stay exclusive; an empty path leaves the streams alone.
    /// </summary>
    public void SetLocalFilePath(String value)
    {
      LocalFile.SetPath(value);
      if (LocalFile.GetLength() != 0)
      {
        SetDownloadStream(null);
        SetUploadStream(null);
      }
    }

    public String GetLocalFilePath()
    {
      return LocalFile.GetPath();
    }

    public LocalFileInfo GetLocalFile()
    {
      return LocalFile;
    }

    /// <summary>
    /// Loads value into the existing LocalFile instance through CopyFrom, then applies the same
    /// stream-detaching rule as SetLocalFilePath.
    /// </summary>
    public void SetLocalFile(LocalFileInfo value)
    {
      LocalFile.CopyFrom(value);
      if (LocalFile.GetLength() != 0)
      {
        SetDownloadStream(null);
        SetUploadStream(null);
      }
    }

    protected internal virtual void ApplyLocalFileInfo(LocalFileInfo info)
    {
    }

    public bool GetOverwrite()
    {
      return Overwrite;
    }

    public void SetOverwrite(bool value)
    {
      Overwrite = value;
    }

    public int GetProgressStep()
    {
      return ProgressStep;
    }

    public void SetProgressStep(int value)
    {
      // 0 makes every progress change fire; the higher the step, the fewer intermediate events.
      if (!(value >= 0 && value <= 99)) throw new ProviderException(202, "Valid values for ProgressStep are 0 to 99, inclusive.");
      ProgressStep = value;
    }

    public long GetStartByte()
    {
      return StartByte;
    }

    public void SetStartByte(long value)
    {
      // Negative offsets become 0, so StartByte / FragmentSize and the range arithmetic never
      // start from a negative value.
      StartByte = value < 0 ? 0 : value;
    }

    public bool IsLogRequests()
    {
      return requestLogging;
    }

    public void SetLogRequests(bool value)
    {
      requestLogging = value;
    }

    /// <summary>
    /// Resets the engine first, removes its data limit, then restores this class's defaults,
    /// including clearing LocalFile, streams and encryption settings.
    /// </summary>
    public override void ResetTransfer()
    {
      base.ResetTransfer();
      SetDataLimit(0);
      InitializeDefaults();
    }

    /// <summary>
    /// One property both reads and writes. When IsQuery() is true the current value is returned;
    /// otherwise the value is stored and "" is returned. Interrupt acts only on the read path.
    /// </summary>
    protected internal override String GetAttributeValue(ConfigProperty property)
    {
      if (property.IsNamed("AccumulatePages"))
      {
        if (property.IsQuery()) return AccumulatePages ? "True" : "False";
        AccumulatePages = property.GetBoolValue();
      }
      else if (property.IsNamed("AllowTransferEventOnly"))
      {
        if (property.IsQuery()) return allowTransferEventOnly ? "True" : "False";
        allowTransferEventOnly = property.GetBoolValue();
      }
      else if (property.IsNamed("DownloadTempFile"))
      {
        if (property.IsQuery()) return DownloadTempFile.GetString();
        DownloadTempFile.Assign(property.GetValue());
      }
      else if (property.IsNamed("EncryptionIV"))
      {
        if (property.IsQuery()) return IsXmlContent();
        SetEncryptionIV(property.GetValue());
      }
      else if (property.IsNamed("EncryptionKey"))
      {
        if (property.IsQuery()) return GetEncryptionKey();
        SetEncryptionKey(property.GetValue());
      }
      else if (property.IsNamed("FragmentSize"))
      {
        if (property.IsQuery()) return "" + GetFragmentSize();
        SetFragmentSize(property.GetIntValue());
      }
      else if (property.IsNamed("Interrupt"))
      {
        // Calls base.Interrupt directly, not this class's override, so the interrupted flag read
        // by ThrowIfInterrupted stays as it was.
        if (property.IsQuery()) base.Interrupt();
      }
      else if (property.IsNamed("ProgressAbsolute"))
      {
        if (property.IsQuery()) return ProgressAbsolute ? "True" : "False";
        ProgressAbsolute = property.GetBoolValue();
      }
      else if (property.IsNamed("ProgressStep"))
      {
        if (property.IsQuery()) return "" + GetProgressStep();
        SetProgressStep(property.GetIntValue());
      }
      else if (property.IsNamed("RawRequest") || property.IsNamed("FullRequest"))
      {
        // Both the read and the write forms throw unless capture is on; a write that passes the
        // check changes nothing and returns an empty string.
        if (!IsCapturing()) throw new ProviderException(602, "You must set TransferredRequest to On first.");
        if (property.IsQuery()) return Request.GetString();
      }
      else if (property.IsNamed("RawResponse") || property.IsNamed("FullResponse"))
      {
        if (!IsCapturing()) throw new ProviderException(602, "You must set TransferredRequest to On first.");
        if (property.IsQuery()) return Response.GetString();
      }
      else if (property.IsNamed("TempPath"))
      {
        if (property.IsQuery()) return TempPath.GetString();
        TempPath.Assign(property.GetValue());
      }
      else if (property.IsNamed("TransferredDataLimit"))
      {
        if (property.IsQuery()) return "" + TransferredDataLimit;
        // Only stored here; it takes effect at the next StartDownload through ApplyTransferLimit.
        TransferredDataLimit = property.GetLongValue();
      }
      else if (property.IsNamed("UsePlatformHash"))
      {
        if (property.IsQuery()) return UsePlatformHash ? "True" : "False";
        UsePlatformHash = property.GetBoolValue();
      }
      else return base.GetAttributeValue(property);
      // Every write path and the Interrupt entry end here with an empty string.
      return "";
    }

    public override void Interrupt()
    {
      // Setting the flag before the base call lets ThrowIfInterrupted report it even if the engine
      // has already stopped.
      interrupted = true;
      base.Interrupt();
    }

    public void SetDownloadStream(TransferStream stream)
    {
      // A non-null stream clears LocalFile so the download goes only to the stream; null just
      // detaches the stream.
      DownloadStream = stream;
      if (DownloadStream != null)
        LocalFile.Clear();
    }

    public void SetUploadStream(TransferStream stream)
    {
      UploadStream = stream;
      if (UploadStream != null)
        LocalFile.Clear();
    }

    protected internal void ThrowIfInterrupted()
    {
      if (interrupted)
      {
        interrupted = false;
        // The flag is cleared first, so a later call after handling this exception does not throw
        // again.
        throw new ProviderException(301, "Interrupted.");
      }
    }

    /// <summary>
    /// Maps a verb to the action code used by SendRequest and GetHttpMethodName; code 4 is never
    /// produced, and unknown verbs return defaultValue, e.g. ("FOO", 2) gives 2.
    /// </summary>
    protected internal int ParseHttpMethod(String method, int defaultValue)
    {
      if (CompareStrings("GET", method) == 0) return 1;
      if (CompareStrings("POST", method) == 0) return 2;
      if (CompareStrings("HEAD", method) == 0) return 3;
      if (CompareStrings("PUT", method) == 0) return 5;
      if (CompareStrings("DELETE", method) == 0) return 6;
      if (CompareStrings("PATCH", method) == 0) return 7;
      if (CompareStrings("MOVE", method) == 0) return 8;
      return defaultValue;
    }

    /// <summary>
    /// Inverse of ParseHttpMethod for codes 1–3 and 5–8; any other code, including 4, throws.
    /// </summary>
    protected internal void GetHttpMethodName(int action, TextBuilder name)
    {
      switch (action)
      {
        case 1:
          name.Assign("GET");
          break;
        case 2:
          name.Assign("POST");
          break;
        case 3:
          name.Assign("HEAD");
          break;
        case 5:
          name.Assign("PUT");
          break;
        case 6:
          name.Assign("DELETE");
          break;
        case 7:
          name.Assign("PATCH");
          break;
        case 8:
          name.Assign("MOVE");
          break;
        default:
          throw new ProviderException(202, "Invalid HTTP action.");
      }
    }

    /// <summary>
    /// True while any progress scope is open, which is whenever progressState is not 0.
    /// </summary>
    protected internal bool HasRange()
    {
      return progressState != 0;
    }
    protected internal void SeekUploadStream(long position)
    {
      // A missing stream or negative position is ignored, so the -1 that GetUploadPosition returns
      // without a stream can be passed back without effect.
      if (UploadStream == null || position < 0)
        return;
      try
      {
        UploadStream.inner.Seek(position, SeekOrigin.Begin);
      }
      catch (System.IO.IOException e)
      {
        throw new ProviderException(612, ProviderException.GetMessage(e));
      }
    }
    /// <summary>
    /// Together with SeekUploadStream this saves and restores the upload position; a stream that
    /// cannot seek is rejected instead of returning a position.
    /// </summary>
    protected internal long GetUploadPosition()
    {
      if (UploadStream == null)
        return -1;
      if (!UploadStream.CanSeekStream()) throw new ProviderException(612, "Upload stream must support seeking.");
      return UploadStream.inner.Position;
    }

    protected internal void ApplyTransferLimit(bool enabled)
    {
      // enabled=false sets the engine limit to 0 rather than to TransferredDataLimit.
      SetDataLimit(enabled ? TransferredDataLimit : 0);
    }

    protected internal bool HasEncryptionInput()
    {
      // True when any one of password, IV or key is set; StartDownload and CheckResumeDownload use
      // it to decide whether the download needs decrypting.
      return EncryptionPassword.Length() > 0 || EncryptionIV.Length() > 0 || EncryptionKey.Length() > 0;
    }

    /// <summary>
    /// encrypt=true writes target from a stream, from data or from the path in LocalFile,
    /// in that order. encrypt=false reads target and writes to the LocalFile path, or into data when
    /// no path is set.
    /// </summary>
    protected internal void ProcessEncryption(String target, bool encrypt, ByteBuffer data, TransferStream stream)
    {
      // The check also guarantees data is non-null whenever no LocalFile path is set, which the
      // decrypt branch relies on when it copies the plaintext into data.
      if (data == null && TextLength(GetLocalFilePath()) == 0)
        throw new ProviderException(508, "Must provide either a file or data to encrypt/decrypt.");
      EncryptionContext context = new EncryptionContext(null, this.runtimeContext);
      if (encrypt)
      {
        context.SetOverwrite(true);
        context.SetOutputFile(target);
        if (stream != null)
        {
          // Whether the context closes the stream follows the engine's ShouldCloseStream setting.
          context.SetCloseStream(ShouldCloseStream());
          context.SetInputStream(stream);
        }
        else if (data != null && data.GetLength() > 0)
        {
          context.SetInputData(data.ToArray());
        }
        else
        {
          // Reached with no stream and null or empty data, so the source is the LocalFile path.
          context.SetInputFile(GetLocalFilePath());
        }
      }
      else
      {
        context.SetInputFile(target);
        // Without a LocalFile path no output file is set, so the plaintext stays in the context
        // and is copied into data after decrypting.
        if (TextLength(GetLocalFilePath()) > 0)
        {
          context.SetOverwrite(GetOverwrite());
          context.SetOutputFile(GetLocalFilePath());
        }
      }
      context.SetAlgorithm(EncryptionAlgorithm);
      // When EncryptionPassword is set it is used in place of the hex EncryptionKey and EncryptionIV.
      if (EncryptionPassword.Length() > 0)
      {
        context.SetPassword(EncryptionPassword.GetString());
      }
      else
      {
        // Key and IV are hex text; each is decoded to raw bytes before being handed to the
        // context.
        TextBuilder iv = new TextBuilder();
        TextBuilder key = new TextBuilder();
        DecodeHex(EncryptionIV.ToBytes(), iv);
        DecodeHex(EncryptionKey.ToBytes(), key);
        context.SetIV(iv.ToBytes());
        context.SetKey(key.ToBytes());
      }
      if (encrypt)
      {
        ((CryptoSettings)context).Encrypt();
      }
      else
      {
        context.Decrypt();
        if (TextLength(GetLocalFilePath()) == 0)
        {
          data.Set(context.GetOutputData());
        }
      }
    }

    /// <summary>
    /// Calls Finish on a DecryptionStream download target when the engine does not close streams
    /// itself; any failure becomes a decryption error with code 2801.
    /// </summary>
    void FinishDecryption(TransferStream stream)
    {
      if (stream != null && stream is DecryptionStream && !ShouldCloseStream())
      {
        try
        {
          stream.Finish();
        }
        catch (Exception e)
        {
          throw new ProviderException(e, 2801, "Error during decryption.");
        }
      }
    }

    /// <summary>
    /// Builds the transform StartDownload wraps around DownloadStream, with key and IV from
    /// GetKeyAndIV. With TransferOptions.platformCryptoOnly only algorithms 0 and 8 are accepted
    /// and are built on the platform SymmetricAlgorithm; otherwise each value 0 to 12 picks a
    /// cipher class. Every branch uses CBC mode with PKCS7 padding.
    /// </summary>
    protected internal ICryptoTransform CreateDecryptor()
    {
      TextBuilder key = new TextBuilder();
      TextBuilder iv = new TextBuilder();
      GetKeyAndIV(key, iv);
      SymmetricAlgorithm algorithm;
      if (TransferOptions.platformCryptoOnly)
      {
        try
        {
          if (EncryptionAlgorithm == 0)
          {
            algorithm = CryptoProviderFactory.CreateSymmetric("AES");
            CryptoProviderFactory.SetMode(algorithm, System.Security.Cryptography.CipherMode.CBC);
            CryptoProviderFactory.SetPadding(algorithm, System.Security.Cryptography.PaddingMode.PKCS7);
            algorithm.FeedbackSize = 128;
            return algorithm.CreateDecryptor(key.ToBytes(), iv.ToBytes());
          }
          else if (EncryptionAlgorithm == 8)
          {
            algorithm = CryptoProviderFactory.CreateSymmetric("tripledes");
            CryptoProviderFactory.SetMode(algorithm, System.Security.Cryptography.CipherMode.CBC);
            CryptoProviderFactory.SetPadding(algorithm, System.Security.Cryptography.PaddingMode.PKCS7);
            algorithm.FeedbackSize = 64;
            return algorithm.CreateDecryptor(key.ToBytes(), iv.ToBytes());
          }
          else throw new ProviderException("FIPS does not support this algorithm.");
        }
        catch (System.Exception e)
        {
          // Also catches the unsupported-algorithm exception thrown just above; every failure is
          // rethrown with only its message.
          throw new ProviderException(e.Message);
        }
      }
      if (EncryptionAlgorithm == 0)
        return new Decryptor(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 128);
      else if (EncryptionAlgorithm == 1)
        return new TripleDesCipher192(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 2)
        return new TripleDesCipher128(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 3)
        return new DesCipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 4)
        return new Rc2Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 5)
        return new RijndaelCipher192(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 6)
        return new RijndaelCipher256Legacy(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7);
      else if (EncryptionAlgorithm == 7)
        return new Camellia128Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 8)
        return new Camellia256Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 64);
      else if (EncryptionAlgorithm == 9)
        return new Aes256Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 128);
      else if (EncryptionAlgorithm == 10)
        return new SeedCipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 16, 128);
      else if (EncryptionAlgorithm == 11)
        return new ChaCha20Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 0);
      else if (EncryptionAlgorithm == 12)
      {
        try
        {
          return new Salsa20Cipher(key.ToBytes(), iv.ToBytes(), System.Security.Cryptography.CipherMode.CBC, System.Security.Cryptography.PaddingMode.PKCS7, 0, 20, 1);
        }
        catch (CryptographicException e)
        {
          // Construction failures of this cipher are reported with code 2801.
          throw new ProviderException(2801, ProviderException.GetMessage(e));
        }
      }
      else throw new ProviderException(2801, "Error when creating decryptor.");
    }

    /// <summary>
    /// The hex key and IV are used only when both are set. Otherwise both are derived from
    /// EncryptionPassword with a key length of the cipher's bit size / 8 bytes, e.g. 256 bits gives 32
    /// bytes.
    /// </summary>
    protected internal void GetKeyAndIV(TextBuilder key, TextBuilder iv)
    {
      KeyDerivation derivation = new KeyDerivation();
      byte[] keyBytes = null;
      byte[] ivBytes = null;
      if (EncryptionKey.Length() > 0 && EncryptionIV.Length() > 0)
      {
        DecodeHex(EncryptionKey.ToBytes(), key);
        DecodeHex(EncryptionIV.ToBytes(), iv);
      }
      else
      {
        EncryptionContext context = new EncryptionContext(null, this.runtimeContext);
        context.SetAlgorithm(EncryptionAlgorithm);
        keyBytes = new byte[((CryptoSettings)context).GetKeySize() / 8];
        // The IV length is looked up from the context by algorithm name instead of being derived
        // from the key size.
        ivBytes = new byte[context.GetIvSize(context.GetAlgorithmName())];
        derivation.SetPassword(EncryptionPassword.GetString());
        try
        {
          // Any derivation failure is reported with code 2801 and a fixed message instead of the
          // original one.
          derivation.Derive(10, keyBytes, ivBytes, false);
          key.SetBytes(keyBytes);
          iv.SetBytes(ivBytes);
        }catch (System.Exception)
        {
          throw new ProviderException(2801, "Error when generating Key and IV.");
        }
      }
    }
    /// <summary>
    /// Runs ResponseDecoder in decode mode over data and writes its output bytes into output.
    /// </summary>
    protected internal void DecodeHex(byte[] data, TextBuilder output)
    {
      ResponseDecoder decoder = new ResponseDecoder(null, this.runtimeContext);
      decoder.SetEncode(false);
      decoder.SetInput(data);
      decoder.SetFormat(8);
      try
      {
        decoder.Run();
      }catch (ProviderException)
      {
        output.SetBytes(TransferOptions.EmptyBytes);
      }
      output.SetBytes(decoder.GetOutput());
    }

    /// <summary>
    /// When the engine counted zero content bytes, creates the local file so an empty response
    /// still leaves a file behind; creation errors become code 611.
    /// </summary>
    protected internal void EnsureLocalFileExists()
    {
      if (this.transferCounters[1].contentLength == 0)
      {
        try
        {
          new LocalFileHandle(GetLocalFilePath()).Create();
        }
        catch (System.IO.IOException e)
        {
          throw new ProviderException(611, ProviderException.GetMessage(e));
        }
      }
    }
    /// <summary>
    /// Empty paths are ignored and every exception is swallowed, so a failed delete does not stop
    /// the caller.
    /// </summary>
    protected internal void DeleteLocalFile(String path)
    {
      if (path == null || path.Length == 0)
        return;
      try
      {
        new LocalFileHandle(path).Delete();
      }
      catch (Exception) { }
    }

    /// <summary>
    /// Creates a temporary file under TempPath and stores its path in path; StartDownload uses it
    /// to fill an empty DownloadTempFile.
    /// </summary>
    protected internal void LoadTempFileText(TextBuilder path)
    {
      LocalFileHandle file = LocalFileHandle.CreateTemp(TempPath.GetString());
      string name = file.GetPath();
      path.Assign(name);
    }

    /// <summary>
    /// Returns the size of the file at path through LocalFileHandle, or 0 when path has no text.
    /// </summary>
    protected internal long GetRemoteFileSize(string path)
    {
      if (TextLength(path) > 0)
        return new LocalFileHandle(path).Size();
      return 0;
    }

    /// <summary>
    /// Checks UploadStream, then LocalFile, then data; e.g. a stream of length 1000 at position 300
    /// gives 700, and with no source and empty data the result is 0.
    /// </summary>
    protected internal long GetRemainingUploadLength(ByteBuffer data)
    {
      if (UploadStream != null)
        return UploadStream.inner.Length - UploadStream.inner.Position;
      else if (LocalFile.GetLength() != 0)
        return new LocalFileHandle(GetLocalFilePath()).Size();
      else if (data.GetLength() != 0)
        return data.GetLength();
      return 0;
    }
    protected internal void CheckLocalFileReadable()
    {
      // No local file set means nothing to check.
      if (LocalFile.GetLength() <= 0) return;
      if (!new LocalFileHandle(GetLocalFilePath()).Exists())
        throw new ProviderException(611, "Cannot open file \"" + GetLocalFilePath() + "\" for reading.");
    }
    /// <summary>
    /// Throws only for a plain overwrite: the file exists, Overwrite is false, StartByte is 0, and
    /// Range is applied, empty or starts at "0-". StartByte 100, or an unapplied Range "500-",
    /// counts as a resume and is allowed.
    /// </summary>
    protected internal void CheckOverwriteAllowed()
    {
      if (LocalFile.GetLength() <= 0) return;
      bool exists = new LocalFileHandle(GetLocalFilePath()).Exists();
      if ((!Overwrite && exists) && ((StartByte == 0) && (rangeApplied || Range.Length() == 0 || Range.StartsWith("0-"))))
      {
        throw new ProviderException(608, "LocalFile exists and Overwrite is set to False.");
      }
    }

    /// <summary>
    /// Examples: StartByte 0 and Range "0-499" give "bytes=0-499"; StartByte 100 with no Range
    /// gives "bytes=100-"; StartByte 100 with Range "500-999" gives "bytes=600-999"; with Range
    /// "500-" it gives "bytes=600-". With nothing set the header stays empty.
    /// </summary>
    protected internal void BuildRangeHeader(TextBuilder header)
    {
      header.Clear();
      if (StartByte <= 0 && Range.Length() > 0)
      {
        header.Assign("bytes=" + Range.GetString());
      }
      else if (StartByte > 0)
      {
        long first = StartByte;
        long last = -1;
        if (Range.Length() > 0)
        {
          int dash = Range.IndexOf('-');
          // A missing dash or one at index 0 such as "-500" fails, because StartByte can only be
          // added to an explicit start.
          if (dash <= 0) throw new ProviderException(202, "The Range property's value is not formatted correctly.");
          header.CopyFrom(Range);
          header.KeepRange(0, dash);
          first = first + header.ParseLong();
          if (Range.Length() > dash + 1)
          {
            header.Assign(Range.SubstringFrom(dash + 1));
            last = header.ParseLong();
            // Example: StartByte 600 with Range "0-500" gives first 600 and last 500, so it
            // throws.
            if (first >= last) throw new ProviderException(202, "The StartByte property must be less than the size of the byte range specified by the Range property.");
          }
        }
        header.Assign("bytes=");
        header.AppendLong(first);
        header.AppendChar('-');
        if (last > -1)
        {
          header.AppendLong(last);
        }
      }
    }

    /// <summary>
    /// A resume is StartByte above 0, or an unapplied Range that does not start at "0-".
    /// Unencrypted resumes append to the local file when one is set. Encrypted resumes are refused
    /// for a stream and append to DownloadTempFile when it is named.
    /// </summary>
    protected internal void CheckResumeDownload(bool decrypt)
    {
      // && binds tighter than ||, so the Range clause is one unit: any StartByte above 0 is a
      // resume on its own.
      if (StartByte > 0 || (!rangeApplied && Range.Length() > 0) && !Range.StartsWith("0-"))
      {
        if (!(decrypt && HasEncryptionInput()))
        {
          if (LocalFile.GetLength() > 0)
          {
            SetAppendDownload(true);
          }
        }
        else if (DownloadStream != null)
          throw new ProviderException(609, "Resuming a download of an encrypted file to a stream is not supported.");
        else if (DownloadTempFile.Length() > 0)
        {
          SetAppendDownload(true);
        }
      }
    }

    protected internal void StartDownload(bool decrypt)
    {
      StartDownload(decrypt, -1);
    }

    protected internal void StartDownload(bool decrypt, long total)
    {
      StartDownload(decrypt, total, true);
    }

    /// <summary>
    /// Checks overwrite rules only for file targets and applies the data limit. Encrypted downloads
    /// go either through a DecryptionStream wrapped around DownloadStream or into DownloadTempFile
    /// as ciphertext; plain downloads go straight to the stream or local file. beginProgress=false
    /// leaves progress scopes to the caller.
    /// </summary>
    protected internal void StartDownload(bool decrypt, long total, bool beginProgress)
    {
      if (DownloadStream == null && LocalFile.GetLength() > 0)
      {
        CheckOverwriteAllowed();
      }
      ApplyTransferLimit(true);
      if (decrypt && HasEncryptionInput())
      {
        if (DownloadStream != null)
          base.SetDownloadTarget(new DecryptionStream(DownloadStream, CreateDecryptor()));
        else
        {
          if (DownloadTempFile.Length() == 0)
          {
            // A resume is allowed only into a caller-named DownloadTempFile, since a newly created
            // temp file holds none of the earlier bytes.
            if (StartByte > 0 || (!rangeApplied && Range.Length() > 0) && !Range.StartsWith("0-"))
              throw new ProviderException(610, "DownloadTempFile must be specified when resuming download of an encrypted file.");
            LoadTempFileText(DownloadTempFile);
          }
          base.SetDownloadFile(DownloadTempFile.GetString());
        }
      }
      else
      {
        if (DownloadStream != null)
          base.SetDownloadTarget(DownloadStream);
        else if (LocalFile.GetLength() > 0)
        {
          base.SetDownloadFile(GetLocalPath());
        }
      }
      if (beginProgress)
        BeginProgress(total);
    }

    /// <summary>
    /// Closes the progress scope, turns off append mode, removes the data limit and detaches all
    /// targets, in that order.
    /// </summary>
    protected internal void ResetForNewTransfer()
    {
      EndProgressScope();
      SetAppendDownload(false);
      ApplyTransferLimit(false);
      FinishTransfer();
    }

    protected internal void CompleteDownload(ByteBuffer data, bool completed)
    {
      // The response body goes into data only when there is no stream and no local file; with a
      // local file it only makes sure the file exists. A completed download with a temp file skips
      // this branch because decryption below produces the output.
      if ((!completed || DownloadTempFile.Length() == 0) && DownloadStream == null)
      {
        if (LocalFile.GetLength() == 0)
        {
          WriteTransferData(data);
        }
        else
        {
          EnsureLocalFileExists();
        }
      }
      if (completed && DownloadTempFile.Length() > 0)
      {
        // Decrypts the temp ciphertext into LocalFile or data, then deletes the temp file and
        // clears its path so the next download creates a fresh one.
        ProcessEncryption(DownloadTempFile.GetString(), false, data, null);
        DeleteLocalFile(DownloadTempFile.GetString());
        DownloadTempFile.Clear();
      }
    }

    /// <summary>
    /// Gives the engine an upload source: an explicit path first, then UploadStream, then
    /// LocalFile; returns true only when none exists, leaving the caller to send something else.
    /// </summary>
    protected internal bool TryReadLocalFile(String path)
    {
      if (TextLength(path) > 0)
        this.SetUploadFile(path);
      else if (UploadStream != null)
        base.SetUploadSource(UploadStream);
      else if (LocalFile.GetLength() > 0)
        this.SetUploadFile(GetLocalFilePath());
      else 
        return true;
      return false;
    }

    void ReadFragment(TransferStream source, ByteBuffer data, bool fromFile, long total, ByteBuffer fragment)
    {
      // Takes the smaller of FragmentSize and the bytes left after StartByte; e.g. total 25000000,
      // StartByte 20971520 and FragmentSize 10485760 give 4028480.
      int length = (int) ((total - StartByte) > FragmentSize ? FragmentSize : (total - StartByte));
      if (UploadStream != null || fromFile)
      {
        fragment.SetLength(length);
        int remaining = length;
        // Read may return fewer bytes than asked, so it loops, writing each chunk at offset length
        // - remaining until the fragment is full.
        while (remaining > 0)
        {
          try
          {
            remaining -= source.Read(fragment.GetStorage(), length - remaining, remaining);
          }
          catch (System.IO.IOException e)
          {
            fragment.Clear();
            if (fromFile)
              throw new ProviderException(611, "Error when reading file: " + ProviderException.GetMessage(e));
            else throw new ProviderException(612, "Error when reading stream: " + ProviderException.GetMessage(e));
          }
        }
      }
      else
      {
        // In-memory data: the fragment is taken from data starting at StartByte.
        fragment.Set(data.CopyFrom((int) StartByte), length);
      }
    }

    protected internal void UploadFragments(long total, ByteBuffer data, String path)
    {
      // An empty upload still reports a 0% and then a 100% progress event, ignoring any exception
      // from either.
      if (total == 0)
      {
        try
        {
          FireProgress(0, 0, 0, 0);
        }
        catch (System.Exception)
        {
        }
        try
        {
          FireProgress(0, 0, 0, 100);
        }
        catch (System.Exception)
        {
        }
      }
      else
      {
        bool fromFile = false;
        ReadStream file = null;
        // An explicit path wins over UploadStream, and UploadStream wins over the path in
        // LocalFile.
        if (TextLength(path) > 0 || (UploadStream == null && LocalFile.GetLength() > 0))
        {
          string fileName = TextLength(path) > 0 ? path : GetLocalFilePath();
          try
          {
            file = new ReadStream(fileName);
            // The file is positioned at StartByte so reading resumes where the previous attempt
            // stopped.
            if (StartByte > 0)
              file.SeekTo(StartByte);
          }
          catch (System.Exception)
          {
            if (file != null)
            {
              try
              {
                file.Close();
              }
              catch (System.IO.IOException) { }
            }
            throw new ProviderException(611, "Cannot open file \"" + fileName + "\" for reading.");
          }
          fromFile = true;
        }
        else if (UploadStream != null && StartByte > 0)
        {
          try
          {
            UploadStream.SeekTo(StartByte);
          }
          catch (Exception)
          {
            throw new ProviderException(612, "Could not seek upload stream to StartByte.");
          }
        }
        // Ceiling division, e.g. total 25000000 with FragmentSize 10485760 gives 2 full fragments
        // plus a remainder, so 3.
        totalFragments = (int) (total / FragmentSize) + (total % FragmentSize == 0 ? 0 : 1);
        // Resuming at StartByte 20971520 with FragmentSize 10485760 sets this to 2, so the first
        // fragment reported is number 3.
        currentFragment = (int) (StartByte / FragmentSize);
        if (StartByte < total)
        {
          // Opens the fragment progress scope that the finally block below closes.
          BeginFragmentScope(total);
          try
          {
            ByteBuffer fragment = new ByteBuffer();
            do
            {
              // ReadFragment does not move StartByte, so the loop ends only once OnFragmentWritten
              // or FireFragmentComplete overrides advance it to total.
              ReadFragment(fromFile ? file : UploadStream, data, fromFile, total, fragment);
              OnFragmentWritten(fragment, total);
              currentFragment++;
              // Passed as a one-element array so a FireFragmentComplete override can request an
              // abort by setting abort[0].
              bool[] abort = new bool[] { false };
              FireFragmentComplete(currentFragment, totalFragments, abort);
              if (abort[0])
              {
                throw new ProviderException(606, "Upload was aborted by user.");
              }
            }
            while (StartByte < total);
          }
          catch (ProviderException)
          {
            // On failure the file is closed here, while StartByte and the fragment counters keep
            // their values at the point of failure.
            if (fromFile)
            {
              try
              {
                file.Close();
              }
              catch (System.IO.IOException) { }
            }
            throw;
          }
          finally
          {
            EndProgressScope();
          }
        }
        // Reached after success, or immediately when StartByte was already at or past total.
        StartByte = 0;
        currentFragment = totalFragments = 0;
        if (UploadStream != null && ShouldCloseStream())
        {
          try
          {
            UploadStream.Close();
          }
          catch (System.Exception e)
          {
            throw new ProviderException(612, "Error when closing stream: " + ProviderException.GetMessage(e));
          }
        }
        if (fromFile)
        {
          try
          {
            file.Close();
          }
          catch (System.IO.IOException e)
          {
            throw new ProviderException(611, "Error when closing file: " + ProviderException.GetMessage(e));
          }
        }
      }
    }
    /// <summary>
    /// Hook called with each fragment and the total; empty here.
    /// </summary>
    protected internal virtual void OnFragmentWritten(ByteBuffer fragment, long total)
    {
        
    }

    /// <summary>
    /// Example: base 0, current 250, total 1000 gives 25; total -1 gives -1 for unknown; a value
    /// that would round to 100 before completion stays 99 through the int cast.
    /// </summary>
    int GetPercentDone()
    {
      long done = progressBase + progressCurrent;
      if (progressTotal == -1)
        return -1;
      if (done == 0)
      {
        // Nothing transferred yet: an empty total counts as complete only after the scope's first
        // update has run.
        if (progressTotal == 0 && (progressState == 2 || progressState == 4))
          return 100;
        else return 0;
      }
      else if (done == progressTotal)
        return 100;
      else return (int) ((done / (double) progressTotal) * 100);
    }

    /// <summary>
    /// Opens a download scope in state 3. A negative total leaves progressTotal at -1 from
    /// EndProgressScope, so UpdateProgress fills it from the response length on the first event.
    /// </summary>
    protected internal void BeginProgress(long total)
    {
      EndProgressScope();
      progressBase = ProgressAbsolute ? StartByte : 0;
      progressCurrent = 0;
      if (total >= 0)
      {
        progressTotal = total;
        if (!ProgressAbsolute) progressTotal -= StartByte;
      }
      progressState = 3;
    }

    /// <summary>
    /// Only the outermost call resets the counters; nested calls just deepen the scope so their
    /// EndProgressScope calls do not close it early.
    /// </summary>
    protected internal void BeginFragmentScope(long total)
    {
      if (progressDepth == 0)
      {
        EndProgressScope();
        progressDepth++;
        progressBase = ProgressAbsolute ? StartByte : 0;
        progressCurrent = 0;
        progressTotal = total;
        if (!ProgressAbsolute) progressTotal -= StartByte;
        progressState = 1;
      }
      else progressDepth++;
    }

    /// <summary>
    /// Skips updates below ProgressStep since the last report, but always fires for -1 and 100.
    /// Example: step 5, last 20, new 23 is skipped and new 25 fires. After a reset lastPercent is
    /// -1, so the first 0% fires with step 1.
    /// </summary>
    void FireProgressUpdate(int direction)
    {
      int percent = GetPercentDone();
      if (percent != -1 && percent != 100 && percent - lastPercent < ProgressStep)
        return;
      lastPercent = percent;
      FireProgress(direction, progressBase + progressCurrent, progressTotal, lastPercent);
    }
    protected internal void EndProgressScope()
    {
      EndProgressScope(false);
    }

    /// <summary>
    /// force bypasses nesting and resets immediately, as UpdateProgress does when the total is
    /// reached.
    /// </summary>
    void EndProgressScope(bool force)
    {
      progressDepth--;
      if (!force && progressDepth > 0) 
        return;
      progressDepth = 0;
      progressState = 0;
      progressBase = progressCurrent = progressTotal = -1;
      lastPercent = -1;
    }

    /// <summary>
    /// bytes is -1 from FireStartTransfer, -2 from FireEndTransfer, or the engine's transferred
    /// count from FireTransfer.
    /// </summary>
    void UpdateProgress(int direction, long bytes)
    {
      // Fragment states 1 and 2 react only to direction 0, download states 3 and 4 only to
      // direction 1, and idle ignores everything.
      if ((progressState == 0 || (progressState < 3 && direction != 0) || (progressState > 2 && direction != 1)))
        return;
      switch (progressState)
      {
        case 1:
          try
          {
            FireProgressUpdate(direction);
          }
          finally
          {
            progressState = 2;
          }
          break;
        case 2:
          if (bytes == -1)
            return;
          if (bytes == -2)
          {
            if (progressBase + progressCurrent == progressTotal)
            {
              bytes = 0;
            }
            else
            {
              // End of one fragment before the total: its bytes fold into progressBase so the next
              // fragment's counts add on top, e.g. base 0 and current 10485760 become base
              // 10485760 and current 0.
              progressBase = progressBase + progressCurrent;
              progressCurrent = 0;
              break;
            }
          }
          else if (progressBase + bytes > progressTotal)
          {
            // Clamps overshoot, e.g. base 900, bytes 200 and total 1000 give bytes 100.
            bytes = progressTotal - progressBase;
          }
          if (bytes >= 0)
            progressCurrent = bytes;
          try
          {
            FireProgressUpdate(direction);
          }
          finally
          {
            // Reaching the total closes the scope even if nested, which sets progressState to 0
            // and stops further updates.
            if (progressBase + progressCurrent == progressTotal)
              EndProgressScope(true);
          }
          break;
        case 3:
          // Unknown total: it is taken from the response length counter, plus StartByte when
          // progress is absolute, unless the engine's length state is 2, which keeps it at -1.
          if (progressTotal < 0)
          {
            if (GetLengthState() == 2 && GetLengthState() == 2)
            {
              progressTotal = -1;
            }
            else
            {
              progressTotal = this.transferCounters[1].contentLength;
              if (ProgressAbsolute) progressTotal += StartByte;
            }
          }
          try
          {
            FireProgressUpdate(direction);
          }
          finally
          {
            progressState = 4;
          }
          break;
        case 4:
          if (bytes == -2)
          {
            if (progressBase + progressCurrent == progressTotal)
            {
              bytes = 0;
            }
            else if (progressTotal == -1)
            {
              // An ended download with an unknown total just closes the scope without a final
              // event.
              EndProgressScope(true);
              break;
            }
          }
          if (bytes >= 0)
            progressCurrent = bytes;
          try
          {
            FireProgressUpdate(direction);
          }
          finally
          {
            if (progressBase + progressCurrent == progressTotal)
              EndProgressScope(true);
          }
          break;
      }
    }

    protected internal void SendText(String name, int code, String text)
    {
      SendText(name, code, text, true);
    }

    protected internal void SendText(String name, int code, String text, bool last)
    {
      // The text is encoded with the request charset before being sent.
      SendData(name, code, charsets.Encode(text), -1, last);
    }
    /// <summary>
    /// Clears the per-request fields and detaches every engine source and target.
    /// </summary>
    protected internal virtual void FinishTransfer()
    {
      FormFields.Clear();
      ExtraFields.Clear();
      base.SetDownloadFile("");
      this.SetUploadFile("");
      TransferStream stream = this.GetDownloadTarget();
      base.SetDownloadTarget(null);
      base.SetUploadSource((TransferStream)null);
      // The target was read before detaching, so a DecryptionStream can still be finished here.
      FinishDecryption(stream);
    }

    protected internal void GetResponseText(TextBuilder text)
    {
      byte[] data = GetResponseBody();
      // A leading Utf8Bom is skipped before decoding with the response charset.
      if (ByteUtil.StartsWith(data, Utf8Bom))
        text.Assign(charsets.Decode(data, Utf8Bom.Length, data.Length - Utf8Bom.Length));
      else
        text.Assign(charsets.Decode(data));
    }
    /// <summary>
    /// Hook run from SendRequest before rethrowing an error for action 3; empty here.
    /// </summary>
    protected internal virtual void OnErrorResponse() { }
    /// <summary>
    /// Copies the whole response body into data.
    /// </summary>
    protected internal void WriteTransferData(ByteBuffer data)
    {
      byte[] bytes = GetResponseBody();
      data.Set(bytes);
    }

    /// <summary>
    /// Sends the request and turns errors with a non-empty response body into logged text rather
    /// than exceptions, except codes 301 and 201, which are always rethrown.
    /// </summary>
    protected internal void SendRequest(int action, bool logResponse)
    {
      ProviderException error = null;
      try
      {
        if (action == 7)
        {
          SetCustomVerb("PATCH");
          // The engine is given action 5 with a custom verb for PATCH and MOVE; the verb is
          // cleared in finally so it never carries over to the next request.
          action = 5;
        }
        else if (action == 8)
        {
          SetCustomVerb("MOVE");
          action = 5;
        }
        Perform(action);
      }
      catch (ProviderException e)
      {
        error = e;
      }
      finally
      {
        SetCustomVerb("");
      }
      TextBuilder text = new TextBuilder();
      if (error != null)
      {
        GetResponseText(text);
        // A failure that still brought a body is handed to WriteRequestLog and not thrown, so the
        // subclass decides how to surface it.
        if (text.Length() > 0 && error.GetCode() != 301 && error.GetCode() != 201)
        {
          WriteRequestLog(text);
        }
        else
        {
          // action has been rewritten by now, so only a real action 3 reaches OnErrorResponse,
          // never a remapped PATCH or MOVE.
          if (action == 3)
          {
            OnErrorResponse();
          }
          throw error;
        }
      }
      // GetResponseText is read again here, overwriting any error text from above.
      if (logResponse)
      {
        GetResponseText(text);
        WriteResponseLog(text);
      }
    }
    void AppendRequestLog(TextBuilder text)
    {
      if (!IsCapturing()) throw new ProviderException(602, "You must set TransferredRequest to ON first.");
      // Captured request headers, when present, followed by the captured body, both converted with
      // Codec.FromUtf8.
      text.Append((capturedRequestHeaders != null ? Codec.FromUtf8(capturedRequestHeaders) : "") + Codec.FromUtf8(capturedRequestBody.ToArray()));
    }

    void AppendResponseLog(TextBuilder text)
    {
      if (!IsCapturing()) throw new ProviderException(602, "You must set TransferredRequest to ON first.");
      // Status line, raw headers and body, each separated by CRLF, with the body converted through
      // Codec.FromLatin1.
      text.Append(GetStatusLine() + "\r\n" + GetRawHeaders() + "\r\n" + Codec.FromLatin1(GetResponseBody()));
    }

    /// <summary>
    /// Returns the first header whose name matches, or an empty string when none does.
    /// </summary>
    protected internal String FindHeaderValue(String name)
    {
      EntryList headers = GetResponseHeaderList();
      for (int i = 0; i < headers.Size();i++ )
      {
        NamedValue item = (NamedValue) headers.ItemAt(i);
        if (item.IsNamed(name))
          return item.GetValue();
      }
      return "";
    }

    protected internal void LogExchange()
    {
      // Capture data is appended, not replaced, so Request and Response grow across exchanges
      // until ClearExchangeLogs; exceptions are swallowed so logging never breaks a transfer.
      if (IsCapturing())
      {
        try
        {
          if (LogRequests)
            Request.Append("*********BEGIN REQUEST*********\r\n");
          AppendRequestLog(Request);
          if (LogRequests)
          {
            Request.Append("\r\n*********END REQUEST*********\r\n");
            Response.Append("*********BEGIN RESPONSE*********\r\n");
          }
          AppendResponseLog(Response);
          if (LogRequests)
            Response.Append("\r\n*********END RESPONSE*********\r\n");
        }
        catch (Exception) { }
      }
    }
    protected internal void ClearExchangeLogs()
    {
      Request.Clear();
      Response.Clear();
    }

    protected internal void AddFormField(String name, String value)
    {
      // Form fields always append, so the same name can be sent more than once.
      AddEntry(FormFields, name, value, true);
    }

    protected internal void AddFormField(String name, int value)
    {
      HeaderEntry entry = new HeaderEntry();
      entry.SetName(name);
      entry.SetInt(value);
      AddEntry(FormFields, entry, true);
    }

    protected internal void AddFormField(String name, long value)
    {
      HeaderEntry entry = new HeaderEntry();
      entry.SetName(name);
      entry.SetLong(value);
      AddEntry(FormFields, entry, true);
    }

    protected internal void AddFormFieldIfSet(String name, String value)
    {
      // Null or empty values are skipped rather than sent as empty fields.
      if (!(value == null || TextLength(value) <= 0)) AddFormField(name, value);
    }

    protected internal void SetExtraField(String name, int value)
    {
      HeaderEntry entry = new HeaderEntry();
      entry.SetName(name);
      entry.SetInt(value);
      // Extra fields replace an existing entry with the same name instead of adding another.
      AddEntry(ExtraFields, entry, false);
    }

    protected internal void SetExtraField(String name, long value)
    {
      HeaderEntry entry = new HeaderEntry();
      entry.SetName(name);
      entry.SetLong(value);
      AddEntry(ExtraFields, entry, false);
    }

    protected internal void SetExtraField(String name, String value)
    {
      AddEntry(ExtraFields, name, value, false);
    }

    protected internal void AddEntry(EntryList list, String name, String value, bool allowDuplicates)
    {
      HeaderEntry entry = new HeaderEntry();
      entry.SetName(name);
      entry.SetValue(value);
      AddEntry(list, entry, allowDuplicates);
    }

    /// <summary>
    /// Entries with an empty name are dropped. Without duplicates, an existing match keeps its
    /// original name and only takes the new value; e.g. "Size"=1 followed by "size"=2 leaves one
    /// entry "Size"=2.
    /// </summary>
    void AddEntry(EntryList list, HeaderEntry entry, bool allowDuplicates)
    {
      if (TextLength(entry.GetName()) == 0)
        return;
      int index = allowDuplicates ? -1 : IndexOfEntry(list, entry.GetName());
      if (index >= 0) ((HeaderEntry) list.ItemAt(index)).SetValue(entry.GetValue()); else list.Add(entry);
    }

    protected internal void SetExtraFieldIf(bool condition, String name, int value)
    {
      if (condition)
        SetExtraField(name, value);
    }

    protected internal void SetExtraFieldIf(bool condition, String name, String value)
    {
      if (condition)
        SetExtraField(name, value);
    }

    protected internal void SetExtraFieldIfSet(String name, String value)
    {
      SetExtraFieldIf(value != null && TextLength(value) > 0, name, value);
    }

    protected internal bool ContainsEntry(EntryList list, String name)
    {
      return IndexOfEntry(list, name) >= 0;
    }

    /// <summary>
    /// Linear search with CompareIgnoreCase; returns the first match's index, or -1.
    /// </summary>
    protected internal int IndexOfEntry(EntryList list, String name)
    {
      for (int i = 0; i < list.Size(); i++)
      {
        HeaderEntry entry = (HeaderEntry) list.ItemAt(i);
        if (CompareIgnoreCase(name, entry.GetName()) == 0)
        {
          return i;
        }
      }
      return -1;
    }
    /// <summary>
    /// True only when every bit of flags is set, e.g. value 6 with flags 2 is true and with flags 3
    /// is false.
    /// </summary>
    protected internal bool HasFlags(int value, int flags)
    {
          return (((value) & (flags)) == (flags));
    }

    protected internal void SetDefaultHeader(TextBuilder header)
    {
      // Fills header with the default user agent from Codec.
      header.Assign(Codec.DefaultUserAgent());
    }

    /// <summary>
    /// Clears output first, then joins, e.g. ["a","b"] with "," gives "a,b"; an empty list leaves
    /// output empty.
    /// </summary>
    protected internal void JoinList(StringList list, String separator, TextBuilder output)
    {
      output.Clear();
      if (list.Size() == 0)
        return;
      for (int i = 0; i < list.Size(); i++)
      {
        if (i > 0)
          output.Append(separator);
        output.Append(list.ItemAt(i));
      }
    }

    protected internal void SplitList(String text, String separator, StringList list)
    {
      // Defaults: trim each item, drop empty items and drop duplicates.
      SplitList(text, separator, list, true, false, false);
    }

    protected internal void SplitList(String text, String separator, StringList list, bool trim, bool keepEmpty, bool allowDuplicates)
    {
      if (TextLength(text) == 0)
        return;
      LineReader reader = new LineReader(text, separator, false);
      reader.SetSkipEmpty(!keepEmpty);
      // The list is cleared only for non-empty text; empty text returns earlier and leaves its old
      // contents.
      list.RemoveAll();
      TextBuilder item = new TextBuilder();
      while (reader.MoveNext())
      {
        item.Assign(reader.Current());
        if (trim)
        {
          item.Trim();
          if (!keepEmpty && item.Length() == 0)
            continue;
        }
        // Duplicate check is an exact match on the trimmed text, so "a" and "A" are both kept.
        if (allowDuplicates || list.IndexOf(item.GetString()) < 0)
        {
          list.Append(item.GetString());
        }
      }
    }

    protected internal void NormalizeList(String text, String separator, TextBuilder output)
    {
      // Empty text leaves output untouched rather than clearing it.
      if (TextLength(text) == 0)
        return;
      StringList list = new StringList();
      SplitList(text, separator, list);
      JoinList(list, separator, output);
    }
    /// <summary>
    /// fromStart drops one leading "/" and splits at the first "/": "/dir/sub/file" gives head
    /// "dir" and tail "sub/file". Otherwise it splits at the last "/": "dir/sub/file" gives
    /// "dir/sub" and "file". With no "/", fromStart keeps the whole path in head, while the other
    /// mode moves it to tail and empties head. A trailing "/" or a missing "/" with fromStart
    /// leaves tail as it was.
    /// </summary>
    public static void SplitPath(String path, TextBuilder head, TextBuilder tail, bool fromStart)
    {
      head.Assign(path);
      if (fromStart && head.StartsWith("/"))
      {
        head.RemoveStart(1);
      }
      int index = fromStart ? head.IndexOf("/") : head.LastIndexOf("/");
      if (index > -1)
      {
        if (index < head.Length() - 1)
        {
          tail.Assign(head.SubstringFrom(index + 1));
        }
        head.KeepRange(0, index);
      }
      else if (!fromStart)
      {
        tail.Assign(head.GetString());
        head.Assign("");
      }
    }

    protected internal void RequireNonEmpty(String value, String message)
    {
      RequireNonEmpty(value, message, false);
    }

    protected internal void RequireNonEmpty(String value, String message, bool missingArgument)
    {
      // missingArgument selects code 604 instead of 202.
      if (value == null || (TextLength(value) == 0))
        throw new ProviderException(missingArgument ? 604 : 202, message);
    }
    public override void FireEndTransfer(int direction)
    {
      if (apiParameters != null)
        apiParameters.FireEndTransfer(direction);
      // -2 tells UpdateProgress the transfer ended, which closes the scope or rebases a fragment.
      UpdateProgress(direction, -2);
    }

    public override void FireError(int errorCode, String description)
    {
      if (apiParameters != null)
        apiParameters.FireError(errorCode, description);
    }
    /// <summary>
    /// Called after each uploaded fragment; set abort[0] to true to stop UploadFragments with code
    /// 606.
    /// </summary>
    public virtual void FireFragmentComplete(int fragmentNumber, int fragmentCount, bool[] abort)
    {
        
    }

    public override void FireHeader(String field, String value)
    {
      if (apiParameters != null)
        apiParameters.FireHeader(field, value);
    }

    public override void FireLog(int logLevel, String message, String logType)
    {
      if (apiParameters != null)
        apiParameters.FireLog(logLevel, message, logType);
    }
    public void FireProgress(int direction, long bytesTransferred, long totalBytes, int percentDone)
    {
      if (apiParameters != null)
        apiParameters.FireProgress(direction, bytesTransferred, totalBytes, percentDone);
    }

    public override void FireStartTransfer(int direction)
    {
      if (apiParameters != null)
        apiParameters.FireStartTransfer(direction);
      // -1 lets a freshly opened scope fire its first event without recording any bytes.
      UpdateProgress(direction, -1);
    }


    public override void FireTransfer(int direction, long bytesTransferred, int percentDone, byte[] text)
    {
      if (allowTransferEventOnly)
        DiscardChunk();
      if (apiParameters != null)
        apiParameters.FireTransfer(direction, bytesTransferred, percentDone, text);
      // The engine's running transferred count becomes progressCurrent, clamped to the total for
      // fragments.
      UpdateProgress(direction, GetTransferred());
    }

    /// <summary>
    /// Prefix that GetResponseText strips before decoding.
    /// </summary>
    public static byte[] Utf8Bom = new byte[] { 239, 187, 191 };
  }
}
