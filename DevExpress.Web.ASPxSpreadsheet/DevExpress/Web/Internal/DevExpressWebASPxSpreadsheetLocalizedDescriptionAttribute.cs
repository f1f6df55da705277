/*
 * Description attribute that, on first read, swaps the key given to its constructor for text
 * looked up in a shared resource table.
 */
using System;
using System.ComponentModel;
using System.Resources;
namespace DevExpress.Web.Internal {
	[System.AttributeUsage(System.AttributeTargets.All)]
	class DevExpressWebASPxSpreadsheetLocalizedDescriptionAttribute : DescriptionAttribute {
		static ResourceManager rm;
		bool loaded;
		public DevExpressWebASPxSpreadsheetLocalizedDescriptionAttribute(string name)
			: base(name) {
		}
		public override string Description {
			get {
				if (!loaded) {
					loaded = true;
					if (rm == null) {
						lock (typeof(DevExpressWebASPxSpreadsheetLocalizedDescriptionAttribute)) {
							// Rechecked under the lock so threads racing past the outer check
							// create only one manager.
							if (rm == null)
								rm = new ResourceManager("DevExpress.Web.ASPxSpreadsheet.Descriptions", typeof(DevExpressWebASPxSpreadsheetLocalizedDescriptionAttribute).Assembly);
						}
					}
					// base.Description still returns the key at this point, and the looked-up text
					// replaces it.
					DescriptionValue = rm.GetString(base.Description);
				}
				return base.Description;
			}
		}
	}
}
