namespace Jallavik.Cms.Common.Export.PdfLibrary
{
    /*----------------------------------------------------------
     *                    namespace global
     *---------------------------------------------------------*/
    public enum Align { LeftAlign, CenterAlign, RightAlign };
}
