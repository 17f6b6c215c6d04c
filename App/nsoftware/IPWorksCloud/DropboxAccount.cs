using System;
using System.ComponentModel;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  /// <summary>
  /// Read-only wrapper over AccountInfo. Every getter maps ProviderException to
  /// IPWorksCloudException.
  /// </summary>
  [TypeConverter(typeof(ExpandableObjectConverter))] 
  public class DropboxAccount : ICloneable, IDisposable, IDescriptiveProps {
    private AccountInfo obj = null;

    public DropboxAccount() {
      obj = new AccountInfo();
    }

    /// <summary>
    /// Shares the given AccountInfo without copying it.
    /// </summary>
    internal DropboxAccount(AccountInfo obj) {
      this.obj = obj;
    }

    internal AccountInfo Unwrap() {
      return obj;
    }
    
    /// <summary>
    /// The user's country, if provided. 
    /// </summary>
    [DefaultValue("")]
    public string Country {
      get { 
        try {
          return obj.getCountry();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's preferred display name. 
    /// </summary>
    [DefaultValue("")]
    public string DisplayName {
      get { 
        try {
          return obj.getDisplayName();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's email address. 
    /// </summary>
    [DefaultValue("")]
    public string Email {
      get { 
        try {
          return obj.getEmail();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's first name. 
    /// </summary>
    [DefaultValue("")]
    public string FirstName {
      get { 
        try {
          return obj.getFirstName();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's ID. 
    /// </summary>
    [DefaultValue("")]
    public string Id {
      get { 
        try {
          return obj.getId();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's last name. 
    /// </summary>
    [DefaultValue("")]
    public string LastName {
      get { 
        try {
          return obj.getLastName();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the team ID. 
    /// </summary>
    [DefaultValue("")]
    public string TeamId {
      get { 
        try {
          return obj.getTeamId();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// Full team member's ID. 
    /// </summary>
    [DefaultValue("")]
    public string TeamMemberId {
      get { 
        try {
          return obj.getTeamMemberId();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the team name. 
    /// </summary>
    [DefaultValue("")]
    public string TeamName {
      get { 
        try {
          return obj.getTeamName();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The total space allocated to the team in bytes. 
    /// </summary>
    [DefaultValue(-1)]
    public long TeamTotalSpace {
      get { 
        try {
          return obj.getTeamTotalSpace();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The total space being used by all members of the team in bytes. 
    /// </summary>
    [DefaultValue(-1)]
    public long TeamUsedSpace {
      get { 
        try {
          return obj.getTeamUsedSpace();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the total space the current user can occupy -- in bytes. 
    /// </summary>
    [DefaultValue(-1)]
    public long TotalSpace {
      get { 
        try {
          return obj.getTotalSpace();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This is the account's type. 
    /// </summary>
    [DefaultValue(DropboxAccountTypes.atBasic)]
    public DropboxAccountTypes Type {
      get { 
        try {
          // The native integer is cast directly. A value with no matching DropboxAccountTypes
          // member still returns as an unnamed value.
          return (DropboxAccountTypes) obj.getType();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// The user's used space in bytes. 
    /// </summary>
    [DefaultValue(-1)]
    public long UsedSpace {
      get { 
        try {
          return obj.getUsedSpace();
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
    /// The clone wraps a copied AccountInfo and shares no state with this instance.
    /// </summary>
    public object Clone() {
      return new DropboxAccount((AccountInfo) obj.Clone());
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
