// Stand-in for O2S.Components.PDFRender4NET, which no registry serves: only the members that
// PDF.cs calls, handing the work on to poppler-utils (pdfinfo, pdftoppm). SerialNumber is only kept.
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;

namespace O2S.Components.PDFRender4NET
{
    public class PDFFile : IDisposable
    {
        private readonly string path;

        private PDFFile(string path)
        {
            this.path = path;
            PageCount = int.Parse(Regex.Match(Run("pdfinfo", Quote(path)), @"^Pages:\s*(\d+)", RegexOptions.Multiline).Groups[1].Value);
        }

        public static PDFFile Open(string path) { return new PDFFile(path); }

        public string SerialNumber { get; set; }
        public int PageCount { get; }

        /// <summary>The page (counted from 0) as a picture at dpi dots per inch.</summary>
        public Bitmap GetPageImage(int pageIndex, int dpi)
        {
            string prefix = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            int page = pageIndex + 1;
            Run("pdftoppm", $"-r {dpi} -f {page} -l {page} -png -singlefile {Quote(path)} {Quote(prefix)}");
            try
            {
                using (var picture = Image.FromFile(prefix + ".png"))
                {
                    var bitmap = new Bitmap(picture);
                    bitmap.SetResolution(dpi, dpi);
                    return bitmap;
                }
            }
            finally
            {
                File.Delete(prefix + ".png");
            }
        }

        public void Dispose() { }

        private static string Quote(string argument)
        {
            return "\"" + argument.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        private static string Run(string program, string arguments)
        {
            var start = new ProcessStartInfo(program, arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process process = Process.Start(start))
            {
                var error = process.StandardError.ReadToEndAsync();
                string output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                    throw new Exception(error.Result.Trim());
                return output;
            }
        }
    }
}
