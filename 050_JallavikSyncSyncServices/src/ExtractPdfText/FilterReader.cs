using System.IO;
using System.Text;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Content;

namespace ExtractPdfText
{
    /// <summary>
    /// Reads the text of a document: the text of each page of a PDF (through PdfPig), the
    /// content of any other file as text. The publishing service takes a PDF's summary from it.
    /// </summary>
    public class FilterReader : TextReader
    {
        private readonly StringReader _reader;

        public FilterReader(string fileName)
        {
            _reader = new StringReader(ReadText(fileName));
        }

        private static string ReadText(string fileName)
        {
            if (!string.Equals(Path.GetExtension(fileName), ".pdf", System.StringComparison.OrdinalIgnoreCase))
            {
                return File.ReadAllText(fileName);
            }
            StringBuilder text = new StringBuilder();
            using (PdfDocument document = PdfDocument.Open(fileName))
            {
                foreach (Page page in document.GetPages())
                {
                    if (text.Length > 0)
                    {
                        text.Append(' ');
                    }
                    text.Append(page.Text);
                }
            }
            return text.ToString();
        }

        public override int Peek() { return _reader.Peek(); }

        public override int Read() { return _reader.Read(); }

        public override int Read(char[] buffer, int index, int count) { return _reader.Read(buffer, index, count); }

        public override string ReadToEnd() { return _reader.ReadToEnd(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _reader.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
