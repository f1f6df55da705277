/*
 * Declares an empty internal class, ToolboxBitmapAccess, with no members.
 */
using System.Drawing.Design;
 
namespace DevExpress.Web.ASPxRichEdit {
	class ToolboxBitmapAccess {
	}
}
