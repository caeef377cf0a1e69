// Host example: plays Outlook's part and no more. It opens a mailbox folder with the Outlook stand-in, selects
// mails (or opens one in an inspector; the stand-in writes the registry values Windows and Office would hold),
// starts the licence service stand-in, then starts the add-in and presses its ribbon command as Outlook would.
// Usage: Host [--mailbox DIR] [--user ADDRESS] [--inspector FILE | FILE...] [--finder] [--close-after SECONDS]
// FILE is a mail's file name in Inbox or Sent Items (e.g. "01 Contract.eml" or "Sent Items/02 RE Contract.eml");
// with none, all of Inbox is selected.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CyviTia.AddinUtils;
using Outlook = Microsoft.Office.Interop.Outlook;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        string mailbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mailbox"), user = "user@example.com", inspector = null;
        bool finder = false;
        const int port = 8765;
        int closeAfter = 0;
        var files = new List<string>();
        for (int i = 0; i < args.Length; i++)
        {
            switch (args[i])
            {
                case "--mailbox": mailbox = args[++i]; break;
                case "--user": user = args[++i]; break;
                case "--inspector": inspector = args[++i]; break;
                case "--finder": finder = true; break;
                case "--close-after": closeAfter = int.Parse(args[++i]); break;
                default: files.Add(args[i]); break;
            }
        }

        var app = new Outlook.Application(mailbox);
        app.SetCurrentUser(user);
        var ns = app.GetNamespace("MAPI");
        var items = new[] { Outlook.OlDefaultFolders.olFolderInbox, Outlook.OlDefaultFolders.olFolderSentMail }
            .SelectMany(f => ns.GetDefaultFolder(f).Items.Cast<Outlook.MailItem>()).ToList();
        Outlook.MailItem Find(string name) =>
            items.FirstOrDefault(m => m.EntryID.EndsWith(Path.DirectorySeparatorChar + name.Replace('\\', Path.DirectorySeparatorChar)))
            ?? throw new FileNotFoundException("No such mail in Inbox or Sent Items of " + mailbox, name);
        if (inspector != null)
            app.Open(Find(inspector));
        else
            app.Select(files.Count > 0 ? files.Select(Find).ToArray()
                : ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Cast<Outlook.MailItem>().ToArray());

        using (LicenceService.LicenceServiceStandIn.Start(port))
        {
            Application.EnableVisualStyles();
            var addin = new AddIn.AddinModule();
            addin.OnStartup(app);
            // The add-in's settings key is known once OnStartup has run.
            RegManager.Write("LicenceServiceUrl", "http://127.0.0.1:" + port);
            if (closeAfter > 0)
                new Timer { Interval = closeAfter * 1000, Enabled = true }.Tick += (s, e) => Application.Exit();
            if (finder) addin.OnSearchAssistantClick(); else addin.OnPrintForTrialClick();
            var form = Application.OpenForms.Cast<Form>().LastOrDefault();
            if (form != null) Application.Run(form);
            addin.OnShutdown();
        }
    }
}
