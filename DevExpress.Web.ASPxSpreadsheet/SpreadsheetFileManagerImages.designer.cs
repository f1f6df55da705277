using DevExpress.Web;
using DevExpress.Web.Internal;
namespace DevExpress.Web.ASPxSpreadsheet {
	public class SpreadsheetFileManagerImages : FileManagerImages {
		public SpreadsheetFileManagerImages(DevExpress.Web.Internal.ISkinOwner skinOwner) : base(skinOwner) { }
	}
}
