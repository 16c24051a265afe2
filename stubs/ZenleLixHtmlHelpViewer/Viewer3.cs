// Stand-in for ZenleLixHtmlHelpViewer.Viewer3, the outside HTML help viewer that 003's HelpSystem opens.
// Only what HelpSystem calls: ArgumentList (element 0 is the help file or folder) and SearchTopicPageAndShow.
// The viewer shows the page of the asked topic: a file named after the topic (with or without .htm/.html/.txt)
// in the help folder (or the folder of the help file). It answers whether that page was found.
using System;
using System.IO;
using System.Windows.Forms;

namespace ZenleLixHtmlHelpViewer
{
    public class Viewer3 : Form
    {
        private readonly TextBox pageText = new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Both };

        public Viewer3()
        {
            Text = "Help";
            Width = 640;
            Height = 480;
            Controls.Add(pageText);
        }

        /// <summary>Arguments of the viewer; element 0 is the help file or folder.</summary>
        public string[] ArgumentList { get; set; }

        /// <summary>The topic last asked for.</summary>
        public string Topic { get; private set; }

        /// <summary>The page shown for the topic, or null when it was not found.</summary>
        public string PagePath { get; private set; }

        /// <summary>Shows the page of the topic; false when the help has no such page.</summary>
        public bool SearchTopicPageAndShow(string topic)
        {
            Topic = topic;
            PagePath = null;
            Text = "Help - " + topic;
            string help = ArgumentList != null && ArgumentList.Length > 0 ? ArgumentList[0] : null;
            string folder = null;
            if (!string.IsNullOrEmpty(help))
                folder = Directory.Exists(help) ? help : Path.GetDirectoryName(Path.GetFullPath(help));
            if (!string.IsNullOrEmpty(topic) && folder != null && Directory.Exists(folder))
            {
                foreach (string ext in new[] { "", ".htm", ".html", ".txt" })
                {
                    string candidate = Path.Combine(folder, topic + ext);
                    if (File.Exists(candidate)) { PagePath = candidate; break; }
                }
            }
            pageText.Text = PagePath != null ? File.ReadAllText(PagePath) : "Topic not found: " + topic;
            return PagePath != null;
        }
    }
}
