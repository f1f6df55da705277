// Stand-in for the DevExpress option base classes, enums and attributes that the first commit's rich-edit, spreadsheet and chart-designer settings files derive from or name.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;

namespace DevExpress.Utils.Controls
{
    /// <summary>
    /// Every option class here is a set of plain auto-properties with fixed defaults, and
    /// BaseOptions.Assign does nothing, so only AuthenticationOptions and AutoCorrectOptions copy
    /// values when assigned; setting a property raises no notification in this stub, unlike the
    /// DevExpress BaseOptions classes, which raise their Changed event when a value changes.
    /// </summary>
    public class BaseOptions
    {
        public virtual void Assign(BaseOptions options) { }
    }
}

namespace DevExpress.XtraRichEdit
{
    using DevExpress.Utils.Controls;

    public enum DocumentCapability { Default, Disabled, Enabled, Hidden }
    public enum ConflictNameAction { Skip }
    public enum PdfBookmarkDisplayMode { None }
    public enum RichEditBookmarkVisibility { Auto }
    public enum RichEditRangePermissionVisibility { Auto }

    public class AuthenticationOptions : BaseOptions
    {
        public virtual string EMail { get; set; }
        public virtual string Group { get; set; }
        public virtual string Password { get; set; }
        public virtual string UserName { get; set; }

        public override void Assign(BaseOptions options)
        {
            base.Assign(options);
            AuthenticationOptions src = options as AuthenticationOptions;
            if (src == null) return;
            EMail = src.EMail; Group = src.Group; Password = src.Password; UserName = src.UserName;
        }
    }

    public class AutoCorrectOptions : BaseOptions
    {
        public virtual bool CorrectTwoInitialCapitals { get; set; }
        public virtual bool DetectUrls { get; set; }
        public virtual bool ReplaceTextAsYouType { get; set; }
        public virtual bool UseSpellCheckerSuggestions { get; set; }

        public override void Assign(BaseOptions options)
        {
            base.Assign(options);
            AutoCorrectOptions src = options as AutoCorrectOptions;
            if (src == null) return;
            CorrectTwoInitialCapitals = src.CorrectTwoInitialCapitals;
            DetectUrls = src.DetectUrls;
            ReplaceTextAsYouType = src.ReplaceTextAsYouType;
            UseSpellCheckerSuggestions = src.UseSpellCheckerSuggestions;
        }
    }

    public class BookmarkOptions : BaseOptions
    {
        protected static readonly Color defaultColor = Color.Gray;

        public virtual ConflictNameAction ConflictNameResolution { get; set; }
        public virtual PdfBookmarkDisplayMode DisplayBookmarksInPdfNavigationPane { get; set; }
        public virtual bool DisplayUnreferencedPdfBookmarks { get; set; }
        public virtual Color Color { get; set; } = defaultColor;
        public virtual RichEditBookmarkVisibility Visibility { get; set; }
        public virtual bool CaseSensitiveNames { get; set; } = true;
    }

    public class RangePermissionOptions : BaseOptions
    {
        protected static readonly Color defaultHighlightBracketsColor = Color.DarkGray;
        protected static readonly Color defaultHighlightColor = Color.LightGray;

        public static Color GetColor() { return Color.Gray; }

        public virtual Color BracketsColor { get; set; } = GetColor();
        public virtual RichEditRangePermissionVisibility Visibility { get; set; }
        public virtual Color HighlightBracketsColor { get; set; } = defaultHighlightBracketsColor;
        public virtual Color HighlightColor { get; set; } = defaultHighlightColor;
    }

    public class CharacterFormattingDetailedOptions : BaseOptions
    {
        [Flags]
        public enum Mask { UseNone = 0, UseAll = 0x7FFFFFFF }

        protected internal virtual Mask Val { get; set; } = Mask.UseAll;
    }

    public class NumberingOptions : BaseOptions
    {
        public virtual DocumentCapability Bulleted { get; set; }
        public virtual DocumentCapability MultiLevel { get; set; }
        public virtual DocumentCapability Simple { get; set; }
    }
}

namespace DevExpress.XtraRichEdit.Localization
{
    public enum StringId { }
}

namespace DevExpress.XtraSpreadsheet
{
    public enum DocumentCapability { Default, Disabled, Enabled, Hidden }
}

namespace DevExpress.Web
{
    using DevExpress.Web.Internal;

    public enum SaveFileDialogDisplaySectionMode { ShowAllSections }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class)]
    public sealed class AutoFormatDisableAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.All)]
    internal class DevExpressXtraRichEditLocalizedDescriptionAttribute : DescriptionAttribute
    {
        public DevExpressXtraRichEditLocalizedDescriptionAttribute(string name) : base(name) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    internal class DevExpressUtilsLocalizedDescriptionAttribute : DescriptionAttribute
    {
        public DevExpressUtilsLocalizedDescriptionAttribute(string name) : base(name) { }
    }

    // Client-side event handler scripts stored by event name.
    public class ClientSideEventsBase : PropertiesBase
    {
        protected string GetEventHandler(string eventName) { return GetStringProperty(eventName, ""); }
        protected void SetEventHandler(string eventName, string value) { SetStringProperty(eventName, "", value); }

        protected virtual void AddEventNames(List<string> names) { names.Add("Init"); }

        // True when no handler is set for any of the events the class lists.
        public bool IsEmpty()
        {
            List<string> names = new List<string>();
            AddEventNames(names);
            return names.TrueForAll(n => string.IsNullOrEmpty(GetEventHandler(n)));
        }
    }

    public class CallbackClientSideEventsBase : ClientSideEventsBase
    {
        protected override void AddEventNames(List<string> names)
        {
            base.AddEventNames(names);
            names.Add("BeginCallback");
            names.Add("EndCallback");
            names.Add("CallbackError");
        }
    }

    public class SettingsLoadingPanel : PropertiesBase
    {
        public SettingsLoadingPanel(ASPxWebControl control) { Control = control; }
        protected ASPxWebControl Control { get; private set; }
    }

    public class FileManagerValidationSettings : PropertiesBase
    {
        public FileManagerValidationSettings(IPropertiesOwner owner) : base(owner) { }

        // Largest accepted upload in bytes; 0 means no limit.
        public virtual long MaxFileSize
        {
            get { return GetValue("MaxFileSize", GetMaxFileSizeDefaultValue()); }
            set { CommonUtils.CheckNegativeValue(value, "MaxFileSize"); SetValue("MaxFileSize", GetMaxFileSizeDefaultValue(), value); }
        }

        protected virtual long GetMaxFileSizeDefaultValue() { return 0; }
    }

    public class FileManagerSettingsUpload : PropertiesBase, IPropertiesOwner
    {
        private FileManagerValidationSettings _validation;

        public FileManagerSettingsUpload(IPropertiesOwner owner) : base(owner) { }

        public virtual bool Enabled
        {
            get { return GetBoolProperty("Enabled", GetDefaultEnabled()); }
            set { SetBoolProperty("Enabled", GetDefaultEnabled(), value); }
        }

        public FileManagerValidationSettings ValidationSettings
        {
            get { return _validation ?? (_validation = CreateValidationSettings()); }
        }

        protected virtual FileManagerValidationSettings CreateValidationSettings() { return new FileManagerValidationSettings(this); }
        protected virtual bool GetDefaultEnabled() { return true; }
        protected override IStateManager[] GetStateManagedObjects() { return new IStateManager[] { ValidationSettings }; }

        void IPropertiesOwner.Changed(PropertiesBase properties) { Changed(); }
    }
}

namespace DevExpress.Web.ASPxRichEdit
{
    public enum PrintMode { ServerPdf }
    public enum RichEditViewType { PrintLayout }

    public class ASPxRichEditSettingsBase : PropertiesBase
    {
        public ASPxRichEditSettingsBase() { }
        public ASPxRichEditSettingsBase(IPropertiesOwner owner) : base(owner) { }
    }

    public class RichEditFileManagerCommonSettings : PropertiesBase
    {
        public RichEditFileManagerCommonSettings(IPropertiesOwner owner) : base(owner) { }

        // File name extensions (".docx") a file dialog lists.
        public virtual string[] AllowedFileExtensions
        {
            get { return (string[])GetObjectProperty("AllowedFileExtensions", GetDefaultAllowedFileExtensions()); }
            set { SetObjectProperty("AllowedFileExtensions", GetDefaultAllowedFileExtensions(), value); }
        }

        protected virtual string[] GetDefaultAllowedFileExtensions() { return new string[0]; }
    }
}

namespace DevExpress.Web.ASPxSpellChecker
{
    public class SpellCheckerDictionaryCollection : DevExpress.Web.Collection<DevExpress.Web.CollectionItem> { }
}

namespace DevExpress.Web.ASPxSpreadsheet
{
    public enum FormatCellsSampleUpdateMode { Auto }
}

namespace DevExpress.XtraCharts.Web
{
    [AttributeUsage(AttributeTargets.All)]
    internal class DevExpressXtraChartsWebLocalizedDescriptionAttribute : DescriptionAttribute
    {
        public DevExpressXtraChartsWebLocalizedDescriptionAttribute(string name) : base(name) { }
    }
}
