using Jallavik.Cms.Common;
using AA = Jallavik.Cms.Activity.DataIO;
using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Extensibility;
namespace Jallavik.Cms.Activity
{
    /// <summary>
    /// Manages CMS commetns on an Activity
    /// </summary>
    public class ActivityComment : CmsBusinessObject, IActivityComment
    {
        private AA.ActivityCommentDal _ActivityCommentDalInstance;
        private List<ActivityCommentStrategy> _ActivityCommentStrategyList;
        //constructors
        public ActivityComment() { }
        public ActivityComment(EkRequestInformation requestInformation) : base(requestInformation) { }

        #region private helpers

        internal AA.ActivityCommentDal ActivityCommentDal
        {
            get
            {
                if (RequestInformation == null)
                    throw new System.InvalidOperationException("RequestInformation cannot be null.");

                if (_ActivityCommentDalInstance == null)
                {
                    _ActivityCommentDalInstance = new AA.ActivityCommentDal(RequestInformation);
                }
                return _ActivityCommentDalInstance;
            }
        }
        #endregion
        #region ActivityComment

        /// <summary>
        /// Add an Activity Comment based on the parameters specified by the Activity
        /// </summary>
        /// <returns>The new Activity Comment</returns>
        public ActivityCommentData Add(ActivityCommentData commentData)
        {
            Validatepermission(commentData);
            this.ValidateDataObject(commentData);
            ActivityCommentDal.Add(commentData);
            return commentData;
        }
           
        
        /// <summary>
        /// Update the Activity Comment parameters specified by the Activity
        /// </summary>
        /// <returns>The new Activity Comment</returns>
        public ActivityCommentData Update(ActivityCommentData commentData)
        {
            Validatepermission(GetItem(commentData.Id) ?? commentData);
            Validatepermission(commentData);
            this.ValidateDataObject(commentData);
            ActivityCommentDal.Update(commentData);
            OnAfterUpdateActivityComment(commentData);
            return commentData;
        }
        /// <summary>
        /// Deletes an activity comment based on an identifier
        /// </summary>
        /// <param name="id">The identifier of the activity comment that will be deleted</param>
        public void Delete(long id)
        {
             ActivityCommentData commentData = new ActivityCommentData();
             commentData = GetItem(id);
             Validatepermission(commentData);
             ActivityCommentDal.Delete(id);
             OnAfterDeleteActivityComment(id);
        }

        /// <summary>
        /// Returns the Activity Comment specified by the Activity Comment Identifier
        /// </summary>
        /// <param name="id">The Activity Comment Identifier</param>
        /// <returns>The Activity Comment</returns>
        public ActivityCommentData GetItem(long id)
        {
            ActivityCommentCriteria criteria = new ActivityCommentCriteria();
            criteria.AddFilter(ActivityCommentProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<ActivityCommentData> list = GetList(criteria);
            if (list.Count != 0)
                return list[0];
            else
                return null;
        }

        /// <summary>
        /// Returns a list of Activity Comments based on the specified parameters
        /// </summary>
        /// <param name="criteria">The filter parameters</param>
        /// <returns>A list of Activity Comments</returns>
        public List<ActivityCommentData> GetList(Criteria<ActivityCommentProperty> criteria)
        {
            return ActivityCommentDal.GetList(criteria);
        }

        List<ActivityCommentData> IActivityComment.GetListRef(ref Criteria<ActivityCommentProperty> criteria)
        {
            return GetList(criteria);
        }
        #endregion
     

        #region private helpers

        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            ActivityCommentData activityComment = (data as ActivityCommentData);
            if (activityComment.UserId < 1)//Default to the current user when the comment has no user set
            {
                activityComment.UserId = RequestInformation.UserId;
            }
            base.ValidateDataObject(data);
        }

        #endregion

        private void Validatepermission(ActivityCommentData commentData )
        {
            if (commentData.UserId != RequestInformation.UserId && commentData.UserId > 0 && !IsAdmin())
                throw new Exception(MessageHelper.GetMessage("com: user does not have permission"));
        }

        protected List<ActivityCommentStrategy> ActivityCommentStrategyList
        {
            get
            {
                if (_ActivityCommentStrategyList == null)
                {
                    _ActivityCommentStrategyList = ObjectFactory.GetStrategyList<ActivityCommentStrategy>("ActivityComment");
                }

                return _ActivityCommentStrategyList;
            }
        }

        protected void OnAfterDeleteActivityComment(long id)
        {
            foreach (var strategy in ActivityCommentStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(id, RequestInformation);
                strategy.OnAfterDeleteActivityComment(id, args);
            }
        }

        protected void OnAfterUpdateActivityComment(ActivityCommentData activityCommentList)
        {
            foreach (var strategy in ActivityCommentStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(activityCommentList.Id, RequestInformation);
                strategy.OnAfterUpdateActivityComment(activityCommentList, args);
            }
        }
    }
}
