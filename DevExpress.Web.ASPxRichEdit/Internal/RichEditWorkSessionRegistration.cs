/*
 * An assembly-level attribute whose registration hook adds the rich edit work session to the
 * factory.
 */
using System;
namespace DevExpress.Web.ASPxRichEdit.Internal {
	[AttributeUsage(AttributeTargets.Assembly)]
	public class RichEditWorkSessionRegistration : DevExpress.Web.Office.Internal.WorkSessionRegistrationAttributeBase {
		protected override void RegisterWorkSessionFactory() {
			RichEditWorkSession.RegisterInFactory();
		}
	}
}
