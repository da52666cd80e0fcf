// Stand-in for the Outlook interop assembly (Microsoft.Office.Interop.Outlook); Outlook does not run here.
using System;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0 }

    public enum OlImportance { olImportanceNormal = 1 }

    public enum OlAttachmentType { olEmbeddeditem = 5 }

    public class Application
    {
        public object CreateItem(OlItemType itemType) => throw new NotSupportedException("Outlook is not available on this machine");
    }

    public interface Attachments
    {
        object Add(object source, object type, object position, object displayName);
    }

    public interface _MailItem
    {
        string To { get; set; }
        string Subject { get; set; }
        string HTMLBody { get; set; }
        OlImportance Importance { get; set; }
        Attachments Attachments { get; }
        void Display(object modal);
        void Send();
    }

    public interface MailItem : _MailItem { }
}
