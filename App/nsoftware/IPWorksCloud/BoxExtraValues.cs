/*
 * Supplies licenses for Box: at runtime a readable saved key becomes a RuntimeLicense and is
 * copied onto the Box; otherwise a design-time key, when found, is saved into the context and an
 * empty RuntimeLicense returned.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Security.Permissions;

namespace nsoftware.IPWorksCloud {
	/// <exclude/>
	internal sealed class BoxExtraValues : LicenseProvider {
		public override License GetLicense(LicenseContext context, Type type, object instance,
			bool allowExceptions) {
			App.Uploads.RuntimeLicense lic = null;
			
			if (null == context) return null;
			if (context.UsageMode == LicenseUsageMode.Runtime) {
				
				string key = null;
				try {
					key = context.GetSavedLicenseKey(type, null);
				} catch (System.Security.SecurityException) {
					; // can't access the licenses.licx file, just carry on searching other locations
				} // end try
				if (null != key) {
					// A trailing NUL is appended before the key is encoded into bytes for
					// RuntimeLicense.
					lic = new App.Uploads.RuntimeLicense(System.Text.Encoding.Default.GetBytes(key + "\0"));
					// The cast throws if instance is not a Box.
					nsoftware.IPWorksCloud.Box ctl = (nsoftware.IPWorksCloud.Box)instance;
					ctl.RuntimeLicense = key;
				}
				if (null != lic)
					return lic;
			}
			if (null == lic) {
				string key = null;
				int eLic = 0;

				try {
					
					key = App.Uploads.LicenseKeyProvider.GetDesignTimeKey(26, type, ref eLic);
				} catch (Exception) {
				}
				if (null != key)
					context.SetSavedLicenseKey(type, key);
			}
			
			return new App.Uploads.RuntimeLicense(null);
		} // end GetLicense
		
	} // end class BoxExtraValues
}
