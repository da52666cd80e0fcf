// Stand-in for the Outlook interop assembly (Microsoft.Office.Interop.Outlook); Outlook does not run here.
// A mail item shows its message plainly and, on Send, stores it with copies of its attachments in an outbox folder:
// the folder named by the OUTLOOK_OUTBOX environment variable, else "outbox" in the temporary folder.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0 }

    public enum OlImportance { olImportanceNormal = 1 }

    public enum OlAttachmentType { olEmbeddeditem = 5 }

    public class Application
    {
        public object CreateItem(OlItemType itemType) => new OutboxMailItem();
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

    // The attached files: their paths and the names they are sent under.
    internal class OutboxAttachments : Attachments
    {
        internal readonly List<KeyValuePair<string, string>> Files = new List<KeyValuePair<string, string>>();

        public object Add(object source, object type, object position, object displayName)
        {
            var path = Convert.ToString(source);
            Files.Add(new KeyValuePair<string, string>(path, Convert.ToString(displayName ?? Path.GetFileName(path))));
            return null;
        }
    }

    internal class OutboxMailItem : MailItem
    {
        readonly OutboxAttachments attachments = new OutboxAttachments();
        public string To { get; set; }
        public string Subject { get; set; }
        public string HTMLBody { get; set; } = "";
        public OlImportance Importance { get; set; }
        public Attachments Attachments => attachments;

        string Text => "To: " + To + "\r\nSubject: " + Subject + "\r\nImportance: " + Importance
            + "\r\nAttachments: " + string.Join(", ", attachments.Files.Select(f => f.Value)) + "\r\n\r\n" + HTMLBody;

        // Shows the message in a window; a modal display returns when the user closes it.
        public void Display(object modal)
        {
            var form = new Form { Name = "OutlookMailItem", Text = Subject, Size = new Size(600, 400), StartPosition = FormStartPosition.CenterScreen };
            form.Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Both, Text = Text });
            if (Convert.ToBoolean(modal)) using (form) form.ShowDialog(); else form.Show();
        }

        public void Send()
        {
            var outbox = Environment.GetEnvironmentVariable("OUTLOOK_OUTBOX");
            var folder = Path.Combine(string.IsNullOrEmpty(outbox) ? Path.Combine(Path.GetTempPath(), "outbox") : outbox, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff"));
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "message.txt"), Text);
            foreach (var f in attachments.Files) File.Copy(f.Key, Path.Combine(folder, f.Value), true);
        }
    }
}
