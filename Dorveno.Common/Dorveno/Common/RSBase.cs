/*
 * Abstract base for the Dorveno.Common classes. It gives them static access to the current web
 * request's cache and a helper that stores non-null values there.
 */
using System;
using System.Web;
using System.Web.Caching;
using Microsoft.VisualBasic;

namespace Dorveno.Common
{
    //Dorveno Base - Shared code for all Dorveno applications
    public abstract class RSBase
    {
        // Methods
        protected RSBase()
        {
        }

        // Properties
        protected static Cache Cache
        {
            get
            {
                // This throws NullReferenceException outside a web request, where
                // HttpContext.Current is null.
                return HttpContext.Current.Cache;
            }
        }

        protected static void CacheData(string key, object data)
        {
            if (!Information.IsNothing(data))
            {
                // The entry expires 1800 seconds (30 minutes) after insertion; TimeSpan.Zero turns
                // sliding expiration off.
                DateTime absoluteExpiration = DateTime.UtcNow.AddSeconds(1800.0);
                Cache.Insert(key, data, null, absoluteExpiration, TimeSpan.Zero);
            }
        }
    }
}
