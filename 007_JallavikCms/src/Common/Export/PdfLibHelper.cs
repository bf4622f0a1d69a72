/*
 * Builds a single-page PDF in memory through a row-and-column table API on top of the PdfLibrary
 * dictionary types. PdfLibHelper keeps the most recently begun HelperPage and supplies localized
 * messages for the current request. HelperPage writes the file header at construction; callers
 * then add tables. BeginTable stores the alignment, AddColumn queues cells, EndRow turns the
 * queued cells into a table row and moves a downward offset, and EndTable hands the finished table
 * to the content dictionary. EndPage appends the remaining objects, the cross-reference table and
 * the trailer, then closes the stream, after which File holds the document.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Export.PdfLibrary;
using Jallavik.Cms.Common.Export;

namespace Jallavik.Cms.Common.Export
{
    internal class PdfLibHelper
    {
        /// <summary>
        /// The page begun last. EndPage acts on it, so EndPage must follow a BeginPage or it meets
        /// a null page.
        /// </summary>
        private HelperPage _helperPage;

        #region Properties

        /// <summary>
        /// Gets the RequestInformation property.
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            // Resolved from the current request on each read, as one helper serves every export
            // of its provider.
            get 
            {
                return ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            }
        }

        #endregion
        #region constructor

        public PdfLibHelper()
        { }
 
        #endregion

        /// <summary>
        /// Each call replaces the previous page, which is then no longer reachable through Page.
        /// </summary>
        public HelperPage BeginPage()
        {
            _helperPage = new HelperPage();
            return _helperPage;
        }

        public void EndPage()
        {
            _helperPage.EndPage();
        }

        public HelperPage Page
        {
            get { return _helperPage; }
        }
       
        /// <summary>
        /// The message helper is created for each message so it picks up the current request's
        /// information.
        /// </summary>
        public string GetLocalizedMessage(string resourceString)
        {
            return new EkMessageHelper(RequestInformation).GetMessage(resourceString);
        }

        #region HelperColumn
        /// <summary>
        /// One queued cell; the two-argument constructor defaults to center alignment.
        /// </summary>
        protected class HelperColumn
        {
            public string text;
            public int width;
            public Align alignment;

            public HelperColumn(string t, int w) : this (t, w, Align.CenterAlign) {}
            
            public HelperColumn(string t, int w, Align a)
            {
                text = t;
                width = w;
                alignment = a;
            }
        }
        #endregion

        #region HelperPage
        public class HelperPage
        {
            /// <summary>
            /// Y position of the next row, counting down from the top. It starts at 792 - 20 = 772
            /// and drops by the row height after each written row, or by the spacing amount.
            /// </summary>
            private int _offset;
            private PageSize _pSize;
            private CatalogDict _catalogDict;
            private PageTreeDict _pageTreeDict;
            private FontDict _timesRoman;
            private InfoDict _infoDict;
            private int _fontSize;
            private int _rowHeight;
            private Utility _pdfUtility;
            private PageDict _page;
            private MemoryStream _file;
            private int _size;
            private ContentDict _content;
            private TextAndTables _textAndTable;
            private TableParams _table;
            private bool _tableExists;
            private ColorSpec _cellColor;
            private ColorSpec _lineColor;
            private Align _tableAlign;
            private int _tablePadding;
            /// <summary>
            /// Cells of the row being built; null between rows.
            /// </summary>
            private List<HelperColumn> _columns;
           
            public HelperPage()
            {
                _catalogDict = new CatalogDict();
                _pageTreeDict = new PageTreeDict();
                _timesRoman = new FontDict();
                _infoDict = new InfoDict();
                // The font is registered under the resource name T1, the same name EndRow passes
                // to AddRow, so the two must change together.
                _timesRoman.CreateFontDict("T1", "Times-Roman");
                _fontSize = 10;
                _rowHeight = 20;
                _tablePadding = 3;
                _infoDict.SetInfo("title", "author", "company");
                _pdfUtility = new Utility();
                _file = new MemoryStream();
                _size = 0;
                // The header is written first so it starts the stream. Every later object write
                // uses the stream length as that object's position.
                _file.Write(_pdfUtility.GetHeader("1.5", out _size), 0, _size);
                _page = new PageDict();
                _content = new ContentDict();
                _pSize = new PageSize(612, 792);
                _pSize.SetMargins(10, 10, 10, 10);
                _page.CreatePage(_pageTreeDict.objectNum, _pSize);
                _pageTreeDict.AddPage(_page.objectNum);
                _page.AddResource(_timesRoman, _content.objectNum);
                _offset = _pSize.yHeight - _rowHeight;
                _textAndTable = new TextAndTables(_pSize);
                // Default colors, so a table that never sets its own still has both.
                this.TableBackgroundRGB(220, 220, 220);
                this.TableBorderRGB(100, 100, 100);
            }
            /// <summary>
            /// A row fits when rowHeight plus the bottom margin still lies above the page bottom at
            /// the current offset, and the offset is not above the top margin. With the defaults,
            /// offsets from 30 to 782 pass: at 772 the first test gives 772 - 30 = 742, which
            /// passes, while at 10 it gives -20 and fails.
            /// </summary>
            public bool InsidePage()
            {
                if (_offset - (_rowHeight + _pSize.bottomMargin) < 0)
                    return false;
                if (_pSize.yHeight - _pSize.topMargin < _offset)
                    return false;

                return true;
            }

            public void BeginTable()
            {
                this.BeginTable(Align.CenterAlign);
            }

            /// <summary>
            /// Only records the alignment; the table itself is created by the first EndRow that
            /// follows.
            /// </summary>
            public void BeginTable(Align tableAlign)
            {
                _tableAlign = tableAlign;
            }

            public void EndTable()
            {
                // With no written rows there is nothing to close, so this does nothing. The border
                // color in effect now, not the one at BeginTable time, is applied.
                if (_tableExists)
                {
                    _content.SetStream(_textAndTable.EndTable(_lineColor));
                    _tableExists = false;
                }
            }

            public void TableBorderRGB(int red, int green, int blue)
            {
                _lineColor = new ColorSpec(red, green, blue);
            }

            public void TableBackgroundRGB(int red, int green, int blue)
            {
                _cellColor = new ColorSpec(red, green, blue);
            }

            public void AddColumn(string columnText, int width)
            {
                this.AddColumn(columnText, width, Align.CenterAlign);
            }

            public void AddColumn(string columnText, int width, Align alignment)
            {
                if (_columns == null)
                {
                    _columns = new List<HelperColumn>();
                }

                _columns.Add(new HelperColumn(columnText, width, alignment));
            }

            /// <summary>
            /// Reports only whether a row would fit. Columns can still be queued when it returns
            /// false, and EndRow then discards them.
            /// </summary>
            public bool BeginRow()
            {
                return InsidePage();
            }

            public bool EndRow()
            {
                bool stat = false;
                if (_columns != null && InsidePage())
                {
                    int icol = 0;
                    stat = true;

                    // The first row of a table fixes its column count and widths, and takes the
                    // background color and alignment in effect at that moment; later rows reuse
                    // these parameters.
                    if (!_tableExists)
                    {
                        int[] colWidths = new int[_columns.Count];
                        foreach (HelperColumn column in _columns)
                        {
                            colWidths[icol++] = column.width;
                        }

                        _table = new TableParams(_columns.Count, colWidths);
                        _table.yPos = _offset;
                        _table.xPos = 100;
                        _table.rowHeight = _rowHeight;
                        stat = _textAndTable.SetParams(_table, _cellColor, _tableAlign, _tablePadding);
                        _tableExists = true;
                    }

                    ArrayList aligns = new ArrayList(_columns.Count);
                    string[] text = new string[_columns.Count];
                    icol = 0;

                    foreach (HelperColumn column in _columns)
                    {
                        aligns.Add(column.alignment);
                        text[icol++] = column.text;
                    }
                    // stat stays true only when the row (and, on the first row, the table
                    // parameters) was written, so the return value means "row written".
                    stat &= _textAndTable.AddRow(false, _fontSize, "T1", (Align[])(aligns.ToArray(typeof(Align))), text);
                    _offset -= _rowHeight;
                }
                // Queued cells are cleared in every case, so a row that did not fit is dropped
                // rather than carried into the next row.
                _columns = null;

                // True only when the row was written and there is still room for another.
                return stat && this.InsidePage();
            }

            public bool AddSpacing()
            {
                return this.AddSpacing(_rowHeight);
            }

            public bool AddSpacing(int spacing)
            {
                // Spacing moves the offset only while the offset is on the page; the return value
                // tells whether there is room after the move.
                if (InsidePage())
                {
                    _offset -= spacing;
                }
                return InsidePage();
            }

            /// <summary>
            /// Objects are appended in a fixed order. Each writer gets the current stream length,
            /// which is the byte position where that object starts; the cross-reference table
            /// follows them and the trailer names the catalog and info objects.
            /// </summary>
            public void EndPage()
            {
                _size = 0;
                _file.Write(_page.GetPageDict(_file.Length, out _size), 0, _size);
                _file.Write(_content.GetContentDict(_file.Length, out _size), 0, _size);
                _file.Write(_catalogDict.GetCatalogDict(_pageTreeDict.objectNum, _file.Length, out _size), 0, _size);
                _file.Write(_pageTreeDict.GetPageTree(_file.Length, out _size), 0, _size);
                _file.Write(_timesRoman.GetFontDict(_file.Length, out _size), 0, _size);
                _file.Write(_infoDict.GetInfoDict(_file.Length, out _size), 0, _size);
                _file.Write(_pdfUtility.CreateXrefTable(_file.Length, out _size), 0, _size);
                _file.Write(_pdfUtility.GetTrailer(_catalogDict.objectNum, _infoDict.objectNum, out _size), 0, _size);
                // After Close the stream takes no more writes, so EndPage can run only once per
                // page. File.ToArray still returns the bytes.
                _file.Close();
            }

            public MemoryStream File
            {
                get{return _file;}
            }
        }
        #endregion
    }
}
