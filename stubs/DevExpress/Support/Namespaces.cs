// Stand-in for DevExpress namespaces that are imported (by MelraVel's VB files or the first commit's C# files) but from which nothing is used: one empty internal class each, so the namespace exists.
namespace DevExpress.Utils { internal static class NamespaceMarker { } }
namespace DevExpress.XtraSpellChecker { internal static class NamespaceMarker { } }
namespace DevExpress.XtraSpellChecker.Native { internal static class NamespaceMarker { } }
namespace DevExpress.SpellChecker.Internal { internal static class NamespaceMarker { } }
namespace DevExpress.XtraRichEdit.API.Native { internal static class NamespaceMarker { } }
namespace DevExpress.Web.ASPxRichEdit.Internal.SpellChecker { internal static class NamespaceMarker { } }
namespace DevExpress.XtraReports.Native.Data { internal static class NamespaceMarker { } }
namespace DevExpress.Web.ASPxTreeList { internal static class NamespaceMarker { } }
namespace DevExpress.Web.ASPxNavBar { internal static class NamespaceMarker { } }
namespace DevExpress.XtraReports.Parameters { internal static class NamespaceMarker { } }
