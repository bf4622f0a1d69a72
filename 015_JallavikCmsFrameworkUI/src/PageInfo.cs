/*
 * Paging state with a zero-based page index and ten results per page by default. From these it
 * derives one-based start and end counts and the page total.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class PageInfo
    {
        public PageInfo ()
        {
            ResultCount = 0;
            PageCount = 0;
            CurrentPageIndex = 0;
            ResultsPerPage = 10;
        }

        public int ResultCount { get; set; }
        public int PageCount { get; set; }
        public int CurrentPageIndex { get; set; }
        public int ResultsPerPage { get; set; }

        public int StartCount 
        { 
            get 
            {
                if (ResultCount <= 0) { return 0; }
                // Example: with a page index of 2 and 10 per page, this gives 2 * 10 + 1 = 21.
                return ResultsPerPage * CurrentPageIndex + 1; 
            } 
        }
        
        public int EndCount 
        {
            get
            {
                // Caps at ResultCount. Example: 25 results, index 2, 10 per page gives a cap of
                // 30, which exceeds 25, so EndCount is 25.
                return ResultCount > (CurrentPageIndex + 1) * ResultsPerPage ? (CurrentPageIndex + 1) * ResultsPerPage : ResultCount;
            }
        }

        public int NumberOfPages 
        { 
            get 
            {
                if (ResultsPerPage == 0) { return 0; }
                // Rounds up: 25 results at 10 per page gives 2 + 1 = 3 pages. A size of zero
                // returns 0 before any division.
                return ResultCount / ResultsPerPage + (ResultCount % ResultsPerPage == 0 ? 0 : 1);
            } 
        }
    }
}
