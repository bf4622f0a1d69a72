namespace Jallavik.Cms.PageBuilder
{
    using Jallavik.Cms.Common;
    using System.ServiceModel;

    /// <summary>
    /// Interface that defines the Page Model
    /// </summary>
    [ServiceContract(SessionMode = System.ServiceModel.SessionMode.Allowed)]
    public interface IPageModel: ICmsObject
    {
        /// <summary>
        /// Creates a new page
        /// </summary>
        /// <param name="title">Title of the page</param>
        /// <param name="folderid">Folder where the page should be created</param>
        /// <param name="aliasname">The friendly url for the page</param>
        /// <param name="languageid">Language of the page</param>
        /// <param name="wireframeid">ID of the Wirefram to use with the page</param>
        /// <param name="metaInfoXml">Page meta</param>
        /// <param name="summary">Summary of the page</param>
        /// <param name="pageinfo">Returns the page object</param>
        /// <returns>Whether or not the page was created successfully</returns>
        [OperationContract]
        bool Create(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo, bool isAllowToSearch, string imageMeta = "");

        /// <summary>
        /// Creates a master layout
        /// </summary>
        /// <param name="title">Title of the page</param>
        /// <param name="folderid">Folder where the page should be created</param>
        /// <param name="aliasname">The friendly url for the page</param>
        /// <param name="languageid">Language of the page</param>
        /// <param name="wireframeid">ID of the Wirefram to use with the page</param>
        /// <param name="metaInfoXml">Page meta</param>
        /// <param name="summary">Summary of the page</param>
        /// <param name="pageinfo">Returns the page object</param>
        /// <returns>Whether or not the page was created successfully</returns>
        [OperationContract]
        bool CreateMasterLayout(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo);

        /// <summary>
        /// Saves the page
        /// </summary>
        /// <param name="pageinfo">The page data to be saved</param>
        /// <returns>Whether or not the page was saved</returns>
        [OperationContract]
        bool Save(PageData pageinfo);

        /// <summary>
        /// Checks in the page
        /// </summary>
        /// <param name="pageinfo">The page data to be checked in</param>
        /// <returns>Whether or not the page was checked in</returns>
        [OperationContract]
        bool CheckIn(PageData pageinfo);

        /// <summary>
        /// Checks out the page
        /// </summary>
        /// <param name="pageinfo">The page data to be checked out</param>
        /// <returns>Whether or not the page was checked out</returns>
        [OperationContract]
        bool CheckOut(PageData pageinfo);

        /// <summary>
        /// Reverts the page
        /// </summary>
        /// <param name="pageinfo">The page data to be reverted</param>
        /// <returns>Whether or not the page was reverted</returns>
        [OperationContract]
        bool Revert(PageData pageinfo);

        /// <summary>
        /// Publishes the page
        /// </summary>
        /// <param name="pageinfo">The page data to be published</param>
        /// <returns>Whether or not the page was published</returns>
        [OperationContract]
        bool Publish(PageData pageinfo);

        /// <summary>
        /// Gets the given page
        /// </summary>
        /// <param name="id">The ID of the page</param>
        /// <param name="pageinfo">Returns the given page's data</param>
        /// <param name="contentdata">Returns the common content data of the given page</param>
        /// <param name="preview">Determines whether or not to show the content in preview</param>
        /// <returns>Whether or not the page was found</returns>
        [OperationContract(Name = "GetContentDataAndPageData")]
        bool Get(long id, out PageData pageinfo, out Jallavik.Cms.Common.ContentBase contentdata, bool preview);

        /// <summary>
        /// Gets the given page
        /// </summary>
        /// <param name="id">The ID of the page</param>
        /// <param name="pageinfo">Returns the given page's data</param>
        /// <param name="preview">Determines whether or not to show the content in preview</param>
        /// <returns>Whether or not the page was found</returns>
        [OperationContract(Name = "GetPageData")]
        bool Get(long id, out PageData pageinfo, bool preview);

        /// <summary>
        /// Deletes the given page
        /// </summary>
        /// <param name="pageinfo">Page data of the page to delete</param>
        /// <returns>Whether or not the page was deleted</returns>
        [OperationContract]
        bool Delete(PageData pageinfo);

        /// <summary>
        /// Copies the given page
        /// </summary>
        /// <param name="input">The page to be copied</param>
        /// <param name="folderid">The folder to put the new page into</param>
        /// <param name="aliasname">The friendly url of the new page</param>
        /// <param name="languageid">The language of the new page</param>
        /// <param name="wireframeid">ID of the Wirefam to use with the page</param>
        /// <param name="metaInfoXml">Page meta</param>
        /// <param name="summary">Summary of the page</param>
        /// <param name="output">The page being copied</param>
        /// <returns>Whether or not the page was copied</returns>
        [OperationContract]
        bool Copy(PageData input, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData output, bool isAllowToSearch);
    }
}
