/*
 * Exposes a DirListItem as a read-only view of one directory entry: its name, size, time and
 * directory flag. Each getter asks the wrapped item directly, so nothing is cached, and a
 * ProviderException from the item is rethrown as IPWorksCloudException. Clone wraps a copy of the
 * item in a new object, Dispose releases the item if it is disposable, and the descriptive-props
 * members forward to the item when it implements that interface and otherwise return an empty
 * array or false.
 */
using System;
using System.ComponentModel;
using App.Uploads;
namespace nsoftware.IPWorksCloud{
  [TypeConverter(typeof(ExpandableObjectConverter))] 
  public class CSDirEntry : ICloneable, IDisposable, IDescriptiveProps {
    /// <summary>
    /// The internal constructor does not copy it, so a CSDirEntry built by a list shares the
    /// DirListItem that the list holds.
    /// </summary>
    private DirListItem obj = null;

    public CSDirEntry() {
      obj = new DirListItem();
    }

    internal CSDirEntry(DirListItem obj) {
      this.obj = obj;
    }

    internal DirListItem Unwrap() {
      return obj;
    }
    
    /// <summary>
    /// This is the filename. 
    /// </summary>
    [DefaultValue("")]
    public string FileName {
      get { 
        try {
          return obj.getFileName();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This property indicates the file size, in bytes. 
    /// </summary>
    [DefaultValue(0)]
    public long FileSize {
      get { 
        try {
          return obj.getFileSize();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// ISO 8601-formatted date string (yyyy-MM-ddTHH:mm:ss.fffZ). 
    /// </summary>
    [DefaultValue("")]
    public string FileTime {
      get { 
        try {
          return obj.getFileTime();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }

    /// <summary>
    /// This property may be inspected to determine if the current entry is a directory. 
    /// </summary>
    [DefaultValue(false)]
    public bool IsDir {
      get { 
        try {
          return obj.getIsDir();
        }
        catch (ProviderException ex) {
          throw new IPWorksCloudException(ex);
        }
      }
    }


    // Clean up resources
    public void Dispose() {
      // Afterwards the getters and Clone throw NullReferenceException, which is not converted to
      // IPWorksCloudException, while GetDescriptiveProps and GetShouldSerialize fall back to an
      // empty array and false.
      if(obj != null && (object)obj is IDisposable) {
        ((IDisposable)(object)obj).Dispose();
      }
      obj = null;
    }

    public object Clone() {
      return new CSDirEntry((DirListItem) obj.Clone());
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
