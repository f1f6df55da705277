/*
 * Replaces a design-time description key, on first read, with the text stored under that key in
 * the assembly's embedded resources.
 */
using System;
using System.ComponentModel;
using System.Resources;

namespace DevExpress.Web.ASPxRichEdit {
	[AttributeUsage(AttributeTargets.All)]
	class DevExpressWebASPxRichEditLocalizedDescriptionAttribute : DescriptionAttribute {
		static ResourceManager rm;
		bool loaded;
		public DevExpressWebASPxRichEditLocalizedDescriptionAttribute(string name) : base(name) { }
		public override string Description {
			get {
				if (!loaded) {
					loaded = true;
					if (rm == null) {
						// Rechecked under the lock so concurrent first reads build one shared
						// manager.
						lock (typeof(DevExpressWebASPxRichEditLocalizedDescriptionAttribute)) {
							if (rm == null) {
								rm = new ResourceManager("DevExpress.Web.ASPxRichEdit.Descriptions",
									typeof(DevExpressWebASPxRichEditLocalizedDescriptionAttribute).Assembly);
							}
						}
					}
					// Here base.Description still returns the constructor's key.
					DescriptionValue = rm.GetString(base.Description);
				}
				return base.Description;
			}
		}
	}
}
