/*
 * Defines the event argument that carries a saved chart layout as XML, and the client-side event
 * handlers that the chart designer exposes. Each handler property stores its script text through
 * the base class's GetEventHandler and SetEventHandler, using a constant key. AddEventNames adds
 * those same keys to the base list so the base class can enumerate them.
 */
using System;
using System.Collections.Generic;
using System.Web.UI;
using System.ComponentModel;
using System.Web.UI.Design;
using System.Drawing.Design;
using DevExpress.Web;

namespace DevExpress.XtraCharts.Web.Designer {
	/// <summary>
	/// Read-only after construction: the setter is private, so the layout XML is fixed by the
	/// constructor argument.
	/// </summary>
	public class SaveChartLayoutEventArgs : EventArgs {
		public string ChartLayoutXml { get; private set; }

		public SaveChartLayoutEventArgs(string chartLayoutXml) {
			ChartLayoutXml = chartLayoutXml;
		}
	}

	public class ChartDesignerClientSideEvents : CallbackClientSideEventsBase {
		const string SaveCommandExecuteName = "SaveCommandExecute"; 
		const string CustomizeMenuActionsName = "CustomizeMenuActions";

		[
		 NotifyParentProperty(true), DefaultValue(""), Localizable(false),
		 Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.1.Design, Version=17.1.3.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(UITypeEditor))
		]
		[DevExpressXtraChartsWebLocalizedDescription("ChartDesignerClientSideEventsSaveCommandExecute")]
		public string SaveCommandExecute {
			get { return GetEventHandler(SaveCommandExecuteName); }
			set { SetEventHandler(SaveCommandExecuteName, value); }
		}
		
		[
		 NotifyParentProperty(true), DefaultValue(""), Localizable(false),
		 Editor("DevExpress.Web.Design.CommonDesignerEditor, DevExpress.Web.v17.1.Design, Version=17.1.3.0, Culture=neutral, PublicKeyToken=b88d1754d700e49a", typeof(UITypeEditor))
		]
		[DevExpressXtraChartsWebLocalizedDescription("ChartDesignerClientSideEventsCustomizeMenuActions")]
		public string CustomizeMenuActions {
			get { return GetEventHandler(CustomizeMenuActionsName); }
			set { SetEventHandler(CustomizeMenuActionsName, value); }
		}

		/// <summary>
		/// The base names are added first, then these two keys. The keys must stay identical to the
		/// constants used by the properties, or a stored handler would not be listed.
		/// </summary>
		protected override void AddEventNames(List<string> names) {
			base.AddEventNames(names);
			names.Add(SaveCommandExecuteName);
			names.Add(CustomizeMenuActionsName);
		}
	}
}
