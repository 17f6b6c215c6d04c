using System;
using System.ComponentModel;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  /// <summary>
  /// Public wrapper over a NativeCloudStorageAccount. Every accessor forwards to the native object
  /// and rethrows ProviderException as IPWorksCloudException, so callers only see the library's
  /// public exception type. ExpandableObjectConverter lets a Windows Forms property grid expand it
  /// inline.
  /// </summary>
  [TypeConverter(typeof(ExpandableObjectConverter))] 
  public class CloudStorageAccount : ICloneable, IDisposable, IDescriptiveProps {
    private NativeCloudStorageAccount obj = null;

    public CloudStorageAccount() {
      obj = new NativeCloudStorageAccount();
    }

    /// <summary>
    /// Internal wrappers share the given native object and do not copy it, so list wrappers and
    /// this instance see each other's changes.
    /// </summary>
    internal CloudStorageAccount(NativeCloudStorageAccount obj) {
      this.obj = obj;
    }

    /// <summary>
    /// This exposes the shared native object to the list types, which store natives rather than
    /// wrappers.
    /// </summary>
    internal NativeCloudStorageAccount Unwrap() {
      return obj;
    }
    
    /// <summary>
    /// If required by the cloud storage provider, this parameter specifies the use of an access key. 
    /// </summary>
    [DefaultValue("")]
    public string AccessKey {
      get { 
        try {
          return obj.getAccessKey();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setAccessKey(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the account name used when authenticating with the cloud storage provider. 
    /// </summary>
    [DefaultValue("")]
    public string Account {
      get { 
        try {
          return obj.getAccount();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setAccount(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// If required by the cloud storage provider, this parameter specifies the use of an application key. 
    /// </summary>
    [DefaultValue("")]
    public string ApplicationKey {
      get { 
        try {
          return obj.getApplicationKey();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setApplicationKey(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// Specifies the application key ID by the cloud storage provider. 
    /// </summary>
    [DefaultValue("")]
    public string ApplicationKeyId {
      get { 
        try {
          return obj.getApplicationKeyId();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setApplicationKeyId(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// Specifies the auth mechanism used for SDS. 
    /// </summary>
    [DefaultValue(CSAuthMechanisms.camNone)]
    public CSAuthMechanisms AuthMechanism {
      get { 
        try {
          // The enum and the native integer must keep the same numeric values. A native value with
          // no matching member still casts, and comes back as an unnamed CSAuthMechanisms value.
          return (CSAuthMechanisms) obj.getAuthMechanism();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set { 
        try {
          // The enum is passed as its underlying int. Validation of the value is left to the
          // native setter.
          obj.setAuthMechanism( (int) value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This parameter specifies the HDFS URL for connecting via HttpFs. 
    /// </summary>
    /// <remarks>
    ///  Example: https://hostname:14000/gateway/default/webhdfs/v1.
    /// </remarks>
    [DefaultValue("")]
    public string HadoopURL {
      get { 
        try {
          return obj.getHadoopURL();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setHadoopURL(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the password used to authenticate with the cloud storage provider. 
    /// </summary>
    [DefaultValue("")]
    public string Password {
      get { 
        try {
          return obj.getPassword();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setPassword(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the project ID used to authenticate with the cloud storage provider. 
    /// </summary>
    [DefaultValue("")]
    public string ProjectId {
      get { 
        try {
          return obj.getProjectId();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setProjectId(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// If required by the cloud storage provider, this parameter specifies the use of a secret key. 
    /// </summary>
    [DefaultValue("")]
    public string SecretKey {
      get { 
        try {
          return obj.getSecretKey();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setSecretKey(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the user used when authenticating with the cloud storage provider. 
    /// </summary>
    [DefaultValue("")]
    public string User {
      get { 
        try {
          return obj.getUser();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
      set {
        try {
          obj.setUser(value);
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }


    // Clean up resources
    public void Dispose() {
      if(obj != null && (object)obj is IDisposable) {
        ((IDisposable)(object)obj).Dispose();
      }
      obj = null;
    }

    /// <summary>
    /// Clones the native object, so the copy shares no state with this instance. Calling this after
    /// Dispose throws NullReferenceException.
    /// </summary>
    public object Clone() {
      return new CloudStorageAccount((NativeCloudStorageAccount) obj.Clone());
    }

    #region Interface Expansion 
    [EditorBrowsable(EditorBrowsableState.Never)]
    public string[] GetDescriptiveProps() {
      if ((object)obj is IDescriptiveProps) {
        return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
      }
      else
        return new string[0];
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool GetShouldSerialize() {
      if ((object)obj is IDescriptiveProps) {
        return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
      }
      else
        return false;
    }
    #endregion
  }
}
