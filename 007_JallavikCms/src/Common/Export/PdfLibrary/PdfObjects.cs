using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Jallavik.Cms.Common.Export.PdfLibrary
{
    /*----------------------------------------------------------
     * The objects of a one-file PDF (version 1.x) that the export
     * helper writes in turn: each Get... call gives the bytes of one
     * object and records the offset it is written at, which the
     * cross-reference table then lists. A document begins with its
     * catalog: creating a CatalogDict starts the object numbering
     * (on the current thread) at 1.
     *---------------------------------------------------------*/

    /// <summary>Object numbers and file offsets of the document being written on this thread.</summary>
    internal static class PdfObjectTable
    {
        [ThreadStatic]
        private static List<long> _offsets;
        [ThreadStatic]
        private static long _xrefOffset;

        internal static void Reset()
        {
            _offsets = new List<long>();
            _xrefOffset = 0;
        }

        internal static int NewObject()
        {
            if (_offsets == null)
            {
                Reset();
            }
            _offsets.Add(0);
            return _offsets.Count;
        }

        internal static byte[] Write(int objectNum, long offset, string body, out int size)
        {
            _offsets[objectNum - 1] = offset;
            return Bytes(objectNum + " 0 obj\n" + body + "\nendobj\n", out size);
        }

        internal static byte[] Bytes(string text, out int size)
        {
            byte[] bytes = Encoding.GetEncoding(28591).GetBytes(text);
            size = bytes.Length;
            return bytes;
        }

        internal static List<long> Offsets { get { return _offsets ?? new List<long>(); } }

        internal static long XrefOffset { get { return _xrefOffset; } set { _xrefOffset = value; } }

        /// <summary>A PDF literal string: backslash and parentheses escaped, characters outside Latin-1 as '?'.</summary>
        internal static string Literal(string text)
        {
            StringBuilder sb = new StringBuilder("(");
            foreach (char c in text ?? string.Empty)
            {
                if (c == '\\' || c == '(' || c == ')')
                {
                    sb.Append('\\').Append(c);
                }
                else if (c == '\r' || c == '\n')
                {
                    sb.Append(' ');
                }
                else
                {
                    sb.Append(c > 255 ? '?' : c);
                }
            }
            return sb.Append(')').ToString();
        }

        internal static string Number(double value)
        {
            return Math.Round(value, 2).ToString("0.##", CultureInfo.InvariantCulture);
        }
    }

    /// <summary>The page's size in points and its margins.</summary>
    public class PageSize
    {
        public int xWidth;
        public int yHeight;
        public int leftMargin;
        public int rightMargin;
        public int topMargin;
        public int bottomMargin;

        public PageSize(int width, int height)
        {
            xWidth = width;
            yHeight = height;
        }

        public void SetMargins(int left, int top, int right, int bottom)
        {
            leftMargin = left;
            topMargin = top;
            rightMargin = right;
            bottomMargin = bottom;
        }
    }

    /// <summary>An RGB colour, each part 0 to 255.</summary>
    public class ColorSpec
    {
        public int red;
        public int green;
        public int blue;

        public ColorSpec(int red, int green, int blue)
        {
            this.red = red;
            this.green = green;
            this.blue = blue;
        }

        /// <summary>The colour as PDF operands (0 to 1 each), followed by the operator.</summary>
        internal string Operator(string op)
        {
            return PdfObjectTable.Number(red / 255.0) + " " + PdfObjectTable.Number(green / 255.0) + " " + PdfObjectTable.Number(blue / 255.0) + " " + op;
        }
    }

    public class CatalogDict
    {
        public int objectNum;

        public CatalogDict()
        {
            PdfObjectTable.Reset();
            objectNum = PdfObjectTable.NewObject();
        }

        public byte[] GetCatalogDict(int pageTreeObjectNum, long filePos, out int size)
        {
            return PdfObjectTable.Write(objectNum, filePos, "<< /Type /Catalog /Pages " + pageTreeObjectNum + " 0 R >>", out size);
        }
    }

    public class PageTreeDict
    {
        public int objectNum;
        private readonly List<int> _kids = new List<int>();

        public PageTreeDict()
        {
            objectNum = PdfObjectTable.NewObject();
        }

        public void AddPage(int pageObjectNum)
        {
            _kids.Add(pageObjectNum);
        }

        public byte[] GetPageTree(long filePos, out int size)
        {
            StringBuilder kids = new StringBuilder();
            foreach (int kid in _kids)
            {
                kids.Append(kid).Append(" 0 R ");
            }
            return PdfObjectTable.Write(objectNum, filePos, "<< /Type /Pages /Kids [ " + kids + "] /Count " + _kids.Count + " >>", out size);
        }
    }

    /// <summary>One of the standard Type 1 fonts, which a reader supplies itself.</summary>
    public class FontDict
    {
        public int objectNum;
        public string fontName;
        private string _baseFont;

        public FontDict()
        {
            objectNum = PdfObjectTable.NewObject();
        }

        public void CreateFontDict(string name, string baseFont)
        {
            fontName = name;
            _baseFont = baseFont;
        }

        public byte[] GetFontDict(long filePos, out int size)
        {
            return PdfObjectTable.Write(objectNum, filePos, "<< /Type /Font /Subtype /Type1 /Name /" + fontName + " /BaseFont /" + _baseFont + " /Encoding /WinAnsiEncoding >>", out size);
        }
    }

    public class InfoDict
    {
        public int objectNum;
        private string _title;
        private string _author;
        private string _company;

        public InfoDict()
        {
            objectNum = PdfObjectTable.NewObject();
        }

        public void SetInfo(string title, string author, string company)
        {
            _title = title;
            _author = author;
            _company = company;
        }

        public byte[] GetInfoDict(long filePos, out int size)
        {
            string date = "D:" + DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) + "Z";
            return PdfObjectTable.Write(objectNum, filePos, "<< /Title " + PdfObjectTable.Literal(_title) + " /Author " + PdfObjectTable.Literal(_author)
                + " /Creator " + PdfObjectTable.Literal(_company) + " /CreationDate " + PdfObjectTable.Literal(date) + " >>", out size);
        }
    }

    public class PageDict
    {
        public int objectNum;
        private int _parent;
        private PageSize _size;
        private readonly List<FontDict> _fonts = new List<FontDict>();
        private int _contents;

        public PageDict()
        {
            objectNum = PdfObjectTable.NewObject();
        }

        public void CreatePage(int parentObjectNum, PageSize pageSize)
        {
            _parent = parentObjectNum;
            _size = pageSize;
        }

        /// <summary>Gives the page a font and the content stream that draws it.</summary>
        public void AddResource(FontDict font, int contentObjectNum)
        {
            _fonts.Add(font);
            _contents = contentObjectNum;
        }

        public byte[] GetPageDict(long filePos, out int size)
        {
            StringBuilder fonts = new StringBuilder();
            foreach (FontDict font in _fonts)
            {
                fonts.Append('/').Append(font.fontName).Append(' ').Append(font.objectNum).Append(" 0 R ");
            }
            return PdfObjectTable.Write(objectNum, filePos, "<< /Type /Page /Parent " + _parent + " 0 R /MediaBox [0 0 " + _size.xWidth + " " + _size.yHeight + "]"
                + " /Resources << /Font << " + fonts + ">> /ProcSet [/PDF /Text] >> /Contents " + _contents + " 0 R >>", out size);
        }
    }

    /// <summary>The page's content stream; each SetStream adds its drawing operators to it.</summary>
    public class ContentDict
    {
        public int objectNum;
        private readonly StringBuilder _stream = new StringBuilder();

        public ContentDict()
        {
            objectNum = PdfObjectTable.NewObject();
        }

        public void SetStream(string stream)
        {
            _stream.Append(stream);
        }

        public byte[] GetContentDict(long filePos, out int size)
        {
            int length;
            PdfObjectTable.Bytes(_stream.ToString(), out length);
            return PdfObjectTable.Write(objectNum, filePos, "<< /Length " + length + " >>\nstream\n" + _stream + "\nendstream", out size);
        }
    }

    /// <summary>The header, the cross-reference table and the trailer of the file.</summary>
    public class Utility
    {
        public byte[] GetHeader(string version, out int size)
        {
            return PdfObjectTable.Bytes("%PDF-" + version + "\n%\u00e2\u00e3\u00cf\u00d3\n", out size);
        }

        /// <summary>The table of every object's offset; it starts at filePos, which the trailer names.</summary>
        public byte[] CreateXrefTable(long filePos, out int size)
        {
            PdfObjectTable.XrefOffset = filePos;
            List<long> offsets = PdfObjectTable.Offsets;
            StringBuilder xref = new StringBuilder("xref\n0 " + (offsets.Count + 1) + "\n0000000000 65535 f \n");
            foreach (long offset in offsets)
            {
                xref.Append(offset.ToString("0000000000", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
            }
            return PdfObjectTable.Bytes(xref.ToString(), out size);
        }

        public byte[] GetTrailer(int catalogObjectNum, int infoObjectNum, out int size)
        {
            return PdfObjectTable.Bytes("trailer\n<< /Size " + (PdfObjectTable.Offsets.Count + 1) + " /Root " + catalogObjectNum + " 0 R /Info " + infoObjectNum + " 0 R >>\nstartxref\n"
                + PdfObjectTable.XrefOffset.ToString(CultureInfo.InvariantCulture) + "\n%%EOF\n", out size);
        }
    }

    /// <summary>Where a table starts, its row height and its column widths.</summary>
    public class TableParams
    {
        public int numColumns;
        public int[] columnWidths;
        public int xPos;
        public int yPos;
        public int rowHeight;

        public TableParams(int numColumns, int[] columnWidths)
        {
            this.numColumns = numColumns;
            this.columnWidths = columnWidths;
        }

        internal int Width
        {
            get
            {
                int width = 0;
                foreach (int column in columnWidths)
                {
                    width += column;
                }
                return width;
            }
        }
    }

    /// <summary>
    /// Draws a table of text rows: each row's cells are filled with the table's cell colour and
    /// their text set in the row's alignment; the grid is stroked in the line colour as the table
    /// ends. The operators are given back for the page's content stream.
    /// </summary>
    public class TextAndTables
    {
        private readonly PageSize _pageSize;
        private readonly StringBuilder _cells = new StringBuilder();
        private TableParams _table;
        private ColorSpec _cellColor;
        private int _padding;
        private int _rowY;
        private int _rows;

        public TextAndTables(PageSize pageSize)
        {
            _pageSize = pageSize;
        }

        /// <summary>
        /// Starts a table: the alignment places it between the page's margins. False when the
        /// table is wider than the space between the margins.
        /// </summary>
        public bool SetParams(TableParams table, ColorSpec cellColor, Align alignment, int cellPadding)
        {
            _table = table;
            _cellColor = cellColor;
            _padding = cellPadding;
            _rowY = table.yPos;
            _rows = 0;
            _cells.Length = 0;
            int space = _pageSize.xWidth - _pageSize.leftMargin - _pageSize.rightMargin;
            switch (alignment)
            {
                case Align.LeftAlign:
                    table.xPos = _pageSize.leftMargin;
                    break;
                case Align.RightAlign:
                    table.xPos = _pageSize.xWidth - _pageSize.rightMargin - table.Width;
                    break;
                default:
                    table.xPos = _pageSize.leftMargin + (space - table.Width) / 2;
                    break;
            }
            return table.Width <= space;
        }

        /// <summary>
        /// Adds a row below the last one, its cells unfilled when noCellFill is set. False when the
        /// row would reach into the bottom margin, and then nothing is drawn.
        /// </summary>
        public bool AddRow(bool noCellFill, int fontSize, string fontName, Align[] alignments, string[] text)
        {
            int bottom = _rowY - _table.rowHeight;
            if (bottom < _pageSize.bottomMargin)
            {
                return false;
            }
            int x = _table.xPos;
            for (int i = 0; i < _table.numColumns && i < _table.columnWidths.Length; i++)
            {
                int width = _table.columnWidths[i];
                if (!noCellFill)
                {
                    _cells.Append(_cellColor.Operator("rg")).Append(' ').Append(x).Append(' ').Append(bottom).Append(' ').Append(width).Append(' ').Append(_table.rowHeight).Append(" re f\n");
                }
                string cell = (text != null && i < text.Length) ? text[i] ?? string.Empty : string.Empty;
                if (cell.Length > 0)
                {
                    Align align = (alignments != null && i < alignments.Length) ? alignments[i] : Align.LeftAlign;
                    double textWidth = TextWidth(cell, fontSize);
                    double textX = align == Align.LeftAlign ? x + _padding
                        : align == Align.RightAlign ? x + width - _padding - textWidth
                        : x + (width - textWidth) / 2;
                    double textY = bottom + (_table.rowHeight - fontSize * 0.7) / 2;
                    _cells.Append("0 g BT /").Append(fontName).Append(' ').Append(fontSize).Append(" Tf ")
                        .Append(PdfObjectTable.Number(textX)).Append(' ').Append(PdfObjectTable.Number(textY)).Append(" Td ")
                        .Append(PdfObjectTable.Literal(cell)).Append(" Tj ET\n");
                }
                x += width;
            }
            _rowY = bottom;
            _rows++;
            return true;
        }

        /// <summary>Strokes the grid of the rows drawn and gives the table's operators.</summary>
        public string EndTable(ColorSpec lineColor)
        {
            StringBuilder grid = new StringBuilder();
            if (_table != null && _rows > 0)
            {
                int top = _table.yPos;
                int right = _table.xPos + _table.Width;
                grid.Append(lineColor.Operator("RG")).Append(" 0.5 w\n");
                for (int row = 0; row <= _rows; row++)
                {
                    int y = top - row * _table.rowHeight;
                    grid.Append(_table.xPos).Append(' ').Append(y).Append(" m ").Append(right).Append(' ').Append(y).Append(" l S\n");
                }
                int x = _table.xPos;
                for (int i = 0; i <= _table.columnWidths.Length; i++)
                {
                    grid.Append(x).Append(' ').Append(top).Append(" m ").Append(x).Append(' ').Append(_rowY).Append(" l S\n");
                    if (i < _table.columnWidths.Length)
                    {
                        x += _table.columnWidths[i];
                    }
                }
            }
            string operators = _cells.ToString() + grid;
            _cells.Length = 0;
            _rows = 0;
            return operators;
        }

        /// <summary>The text's width, taking a Times character as half the font size wide.</summary>
        private static double TextWidth(string text, int fontSize)
        {
            return text.Length * fontSize * 0.5;
        }
    }
}
