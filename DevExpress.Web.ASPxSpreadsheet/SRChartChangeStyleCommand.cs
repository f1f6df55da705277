/*
 * A large ribbon button with access key S for the web chart-style command, with localized text.
 * When the base image is empty, both image getters fall back to built-in ribbon images named by
 * the two default-name properties.
 */
using System.Text;
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.XtraSpreadsheet.Localization;
using DevExpress.Web.ASPxSpreadsheet.Internal.Commands;
using DevExpress.Web.ASPxSpreadsheet.Internal;

namespace DevExpress.Web.ASPxSpreadsheet {
	public class SRChartChangeStyleCommand : SRButtonCommandBase {
		protected string DefaultSmallImageName { get { return "ChartChangeStyle"; } }
		protected string DefaultLargeImageName { get { return "ChartChangeStyleLarge"; } }
		protected override string DefaultAccessKey { get { return "S"; } }
		protected override WebSpreadsheetCommandID WebCommandID { get { return WebSpreadsheetCommandID.ModifyChartStyle; } }
		protected override RibbonItemSize DefaultItemSize { get { return RibbonItemSize.Large; } }
		protected override string DefaultText { get { return XtraSpreadsheetLocalizer.GetString(XtraSpreadsheetStringId.Cmd_ChartChangeStyle); } }
		/// <summary>
		/// Returns the base image if it is not empty, calling the base a second time to do so.
		/// Otherwise it loads the ribbon image named ChartChangeStyle and copies SmallImage's
		/// settings onto it.
		/// </summary>
		protected override ItemImagePropertiesBase GetSmallImage() {
			if (!base.GetSmallImage().IsEmpty)
				return base.GetSmallImage();
			ItemImagePropertiesBase result = RibbonImagesHelper.GetRibbonItemImageProperty(this, DefaultSmallImageName);
			result.CopyFrom(SmallImage);
			return result;
		}
		/// <summary>
		/// Same fallback as GetSmallImage, using ChartChangeStyleLarge and LargeImage.
		/// </summary>
		protected override ItemImagePropertiesBase GetLargeImage() {
			if (!base.GetLargeImage().IsEmpty)
				return base.GetLargeImage();
			ItemImagePropertiesBase result = RibbonImagesHelper.GetRibbonItemImageProperty(this, DefaultLargeImageName);
			result.CopyFrom(LargeImage);
			return result;
		}
	}
}
