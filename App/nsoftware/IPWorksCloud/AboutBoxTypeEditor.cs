/*
 * Design-time editor whose EditValue passes the context, service provider and current value, with
 * a fixed code, to the base class's ShowAboutBox and returns its result.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms.Design;
using System.ComponentModel;

namespace nsoftware.IPWorksCloud {
	/// <summary>Shows a dialog that displays the license information.</summary>
	[ComVisible(false)]
	public class AboutBoxTypeEditor : App.Uploads.TypeEditorBase
	{
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
			
		    return ShowAboutBox(26, context, provider, value);
		}	
	}
}
