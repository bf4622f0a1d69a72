/*
 * Tracks paging state and derives page counts and row ranges from it. RecordsPerPage is 50 after
 * the parameterless constructor, and CurrentPage starts at 1. Assigning RecordsPerPage or
 * TotalRecords recomputes TotalPages, while StartRow and EndRow are worked out on every read from
 * RecordsPerPage and CurrentPage.
 */
using System;

namespace Jallavik.Cms
{

    [Serializable()]
    public class PagingInfo
    {
        private int _RecordsPerPage;
        private int _CurrentPage = 1;
        private int _TotalPages;
        private int _TotalRecords;
        private int _StartRow;
        private int _EndRow;

        public PagingInfo()
        {
            _RecordsPerPage = 50;
        }

        public PagingInfo(int recordsPerPage)
        {
            _RecordsPerPage = recordsPerPage;
        }

        public PagingInfo(int recordsPerPage, int currentPage)
        {
            _CurrentPage = currentPage;
            _RecordsPerPage = recordsPerPage;
        }

        public int RecordsPerPage
        {
            get
            {
                return _RecordsPerPage;
            }
            set
            {
                _RecordsPerPage = value;
                //Set immediately when changed, otherwise we will have to go get the data again.
                SetTotalPages();
            }
        }

        public int CurrentPage
        {
            get
            {
                return _CurrentPage;
            }
            set
            {
                // Only the lower bound is enforced: 0 or any negative value becomes 1, and values
                // beyond TotalPages are kept as given.
                if (value < 1)
                {
                    value = 1;
                }
                _CurrentPage = value;
            }
        }

        public int TotalPages
        {
            get
            {
                return _TotalPages;
            }
            set
            {
                // A value set here holds only until RecordsPerPage or TotalRecords is next
                // assigned, which recomputes it.
                _TotalPages = value;
            }
        }

        public int TotalRecords
        {
            get
            {
                return _TotalRecords;
            }
            set
            {
                _TotalRecords = value;
                //Set immediately when changed since we are getting the data ahead.
                SetTotalPages();
            }
        }

        public int StartRow
        {
            get
            {
                try
                {
                    // First row of the current page, counted from 1: with 50 per page on page 3,
                    // 50 * 2 + 1 gives 101. An OverflowException, such as Math.Abs raises for
                    // int.MinValue, makes it return 1.
                    return (Math.Abs((_RecordsPerPage * (_CurrentPage - 1)) + 1));
                }
                catch (OverflowException)
                {
                    return 1;
                }
            }
        }

        public int EndRow
        {
            get
            {
                try
                {
                    // Last row of the page: a StartRow of 101 at 50 per page gives 100 + 50 = 150,
                    // whether or not that many records exist; on overflow it returns
                    // RecordsPerPage.
                    return Math.Abs((StartRow - 1) + _RecordsPerPage);
                }
                catch (OverflowException)
                {
                    return _RecordsPerPage;
                }
            }
        }

        private void SetTotalPages()
        {
            // Both counts must be positive, otherwise TotalPages becomes 0; the non-short-circuit
            // & evaluates both sides either way.
            if ((RecordsPerPage > 0) & (_TotalRecords > 0))
            {
                // Decimal division keeps the fraction so Ceiling rounds up: 101 records at 50 per
                // page gives 2.02, which becomes 3 pages.
                decimal calc = Convert.ToDecimal(_TotalRecords) / Convert.ToDecimal(_RecordsPerPage);
                _TotalPages = (int)(Math.Ceiling(calc));
            }
            else
            {
                _TotalPages = 0;
            }
        }
    }
}
