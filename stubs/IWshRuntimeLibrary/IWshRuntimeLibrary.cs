// Stand-in for the Windows Script Host object model (IWshRuntimeLibrary): a shortcut is written as a small key=value text file.
using System.IO;

namespace IWshRuntimeLibrary
{
    public interface IWshShortcut
    {
        string TargetPath { get; set; }
        int WindowStyle { get; set; }
        string Description { get; set; }
        string WorkingDirectory { get; set; }
        string IconLocation { get; set; }
        void Save();
    }

    public class WshShell
    {
        public object CreateShortcut(string pathLink) => new Shortcut(pathLink);

        private class Shortcut : IWshShortcut
        {
            private readonly string path;

            public Shortcut(string path) { this.path = path; }

            public string TargetPath { get; set; }
            public int WindowStyle { get; set; }
            public string Description { get; set; }
            public string WorkingDirectory { get; set; }
            public string IconLocation { get; set; }

            /// <summary>
            /// Writes key=value text lines here, where Windows Script Host writes a binary shell
            /// link (.lnk) file.
            /// </summary>
            public void Save() => File.WriteAllLines(path, new[]
            {
                "TargetPath=" + TargetPath, "WindowStyle=" + WindowStyle, "Description=" + Description,
                "WorkingDirectory=" + WorkingDirectory, "IconLocation=" + IconLocation
            });
        }
    }
}
