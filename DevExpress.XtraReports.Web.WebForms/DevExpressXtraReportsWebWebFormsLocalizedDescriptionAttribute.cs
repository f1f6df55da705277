/*
 * Replaces a description key with a localized string: the constructor stores the key, and the
 * first read of Description looks it up in a resource table through one ResourceManager shared by
 * every instance.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Resources;


[AttributeUsage(AttributeTargets.All)]
internal class DevExpressXtraReportsWebWebFormsLocalizedDescriptionAttribute : DescriptionAttribute {
    static ResourceManager rm;
    bool loaded;

    public DevExpressXtraReportsWebWebFormsLocalizedDescriptionAttribute(string name) : base(name) {
    }

    public override string Description {
        get {
            if (!loaded) {
                loaded = true;
                if (rm == null) {
                    lock (typeof(DevExpressXtraReportsWebWebFormsLocalizedDescriptionAttribute)) {
                        // The second null check stops two threads that both passed the first from
                        // each creating a manager.
                        if (rm == null) {
                            rm = new ResourceManager("DevExpress.XtraReports.Web.Descriptions", typeof(DevExpressXtraReportsWebWebFormsLocalizedDescriptionAttribute).Assembly);
                        }
                    }
                }
                // A key not in the table makes GetString return null, so the description becomes
                // null.
                DescriptionValue = rm.GetString(base.Description);
            }
            return base.Description;
        }
    }
}
