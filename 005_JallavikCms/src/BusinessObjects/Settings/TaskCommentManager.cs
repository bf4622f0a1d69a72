/*
 * Manages task comments, with a permission check in front of each write and one specific
 * foreign-key failure turned into a readable error. Add and Update check the caller through
 * CheckUserLogin, validate the object and pass it to a lazily created TaskCommentManagerDal.
 * Delete first loads the stored comment with GetItem, so the check can compare its owner with the
 * caller. Reads go straight to the DAL without a permission check. Each public operation logs its
 * start and end, with the end call in a finally block.
 */
namespace Jallavik.Cms.BusinessObjects.Settings
{
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings;

    public class TaskCommentManager : CmsBusinessObject, ITaskCommentManager
    {
        /// <summary>
        /// Created on first use by the TaskCommentManagerDal property and reused afterwards.
        /// </summary>
        TaskCommentManagerDal _taskCommentManagerDal = null;

        public TaskCommentManager() : base() { }
        public TaskCommentManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private TaskCommentManagerDal TaskCommentManagerDal
        {
            get
            {
                // If RequestInformation is still null on first access, InvalidObjectException is
                // thrown instead of creating a DAL.
                if (null == _taskCommentManagerDal)
                {
                    if (null == this.RequestInformation)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _taskCommentManagerDal = new TaskCommentManagerDal(this.RequestInformation);
                }
                return _taskCommentManagerDal;
            }
        }

        /// <summary>
        /// Method to add a TaskComment object
        /// </summary>
        /// <param name="taskCommentData">Data to insert</param>
        /// <returns>The newly inserted object</returns>
        public TaskCommentData Add(TaskCommentData taskCommentData)
        {
            Log.WriteStartMethod();
            try
            {
                // The permission check runs before validation, so an unauthorized caller gets a
                // permission error even when the object is also invalid.
                CheckUserLogin(taskCommentData, "Add");
                this.ValidateDataObject(taskCommentData);
                TaskCommentManagerDal.Add(taskCommentData);
            }
            catch (SqlException sqle)
            {
                // SQL Server names the violated constraint in the error message. A match on
                // comments_tbl_FK00 is reported as an invalid UserId, and any other SQL error is
                // rethrown unchanged.
                if (sqle.Message.Contains("comments_tbl_FK00"))
                {
                    throw new CmsException("Invalid UserId supplied for TaskCommentData.UserId");
                }
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
            // Returns the same instance passed in.
            return taskCommentData;
        }

        /// <summary>
        /// Updates a TaskComment in the system.
        /// </summary>
        /// <param name="TaskCommentData">Data to update</param>
        /// <returns>The updated TaskComment</returns>
        public TaskCommentData Update(TaskCommentData taskCommentData)
        {
            Log.WriteStartMethod();
            try
            {
                CheckUserLogin(taskCommentData, "Update");
                ValidateDataObject(taskCommentData);
                TaskCommentManagerDal.Update(taskCommentData);
            }
            catch (SqlException sqle)
            {
                // Same constraint translation as in Add.
                if (sqle.Message.Contains("comments_tbl_FK00"))
                {
                    throw new CmsException("Invalid UserId supplied for TaskCommentData.UserId");
                }
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return taskCommentData;
        }

        /// <summary>
        /// Deletes the TaskComment from the CMS.
        /// </summary>
        /// <param name="id">The id of the TaskComment to delete</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            // The new instance is immediately replaced by the loaded comment. The delete rule
            // compares the caller with the stored comment's UserId, not with anything the caller
            // supplies.
            TaskCommentData taskCommentData = new TaskCommentData();
            taskCommentData = this.GetItem(id);
            try
            {
                CheckUserLogin(taskCommentData, "Delete");
                TaskCommentManagerDal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retreives a TaskComment with matching id from the CMS.
        /// </summary>
        /// <param name="id">The id of the TaskComment to retreive</param>
        /// <returns>The data retreived</returns>
        public TaskCommentData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                TaskCommentCriteria criteria = new TaskCommentCriteria();
                // A single equality filter on Id. The first match is returned, and no match gives
                // null.
                criteria.AddFilter(TaskCommentProperty.Id, CriteriaFilterOperator.EqualTo, id);
                List<TaskCommentData> list = this.GetList(criteria);
                if (list.Count > 0)
                {
                    return list[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of TaskComment based on the passed in criteria
        /// </summary>
        /// <param name="criteria">The criteria to use for selection</param>
        /// <returns>A list of TaskComment data</returns>
        public List<TaskCommentData> GetList(TaskCommentCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // No permission check applies to reads, and the DAL's list is returned unchanged.
                return TaskCommentManagerDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Forwards the same criteria instance to GetList, and the ref variable is never
        /// reassigned.
        /// </summary>
        List<TaskCommentData> ITaskCommentManager.GetListRef(ref TaskCommentCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Forwards to the base class validation with no extra rules. Calls in Add and Update with
        /// a TaskCommentData argument bind to this method.
        /// </summary>
        protected void ValidateDataObject(TaskCommentData data)
        {
            base.ValidateDataObject(data);
        }
        /// <summary>
        /// Throws CmsException when the caller may not perform methodName, which is compared
        /// case-insensitively through ToUpper. Any other name passes once the logged-in check
        /// succeeds.
        /// </summary>
        private void CheckUserLogin(TaskCommentData taskCommentData, string methodName)
        {
            // A CallerId of zero or less counts as not logged in and is rejected for every
            // operation.
            if (this.RequestInformation.CallerId <= 0)
            {
                throw new CmsException("Current user does not have the permission");
            }
            if (methodName.ToUpper() == "DELETE")
            {
                // Delete is allowed for admins, the comment's owner, or LibraryAuthor role
                // members, whether or not the caller is a membership user. For example, caller 7
                // deleting a comment owned by 9 passes only as an admin or a LibraryAuthor.
                if (!this.IsAdmin() && (this.RequestInformation.CallerId != taskCommentData.UserId) && !(this.IsARoleMember(EkEnumeration.CmsRoleIds.LibraryAuthor)))
                {
                    throw new CmsException("Current user does not have the permission");
                }
            }
            else if (methodName.ToUpper() == "ADD")
            {
                // A membership user may only add a comment whose UserId is their own, whatever
                // roles they hold, so caller 7 adding with UserId 9 is rejected. Other users must
                // be an admin, a LibraryAuthor or the named owner.
                if (this.RequestInformation.IsMembershipUser == 1 && this.RequestInformation.CallerId != taskCommentData.UserId)
                {
                    throw new CmsException("Current user does not have the permission");
                }
                else if ((this.RequestInformation.IsMembershipUser != 1) && !this.IsAdmin() && !(this.IsARoleMember(EkEnumeration.CmsRoleIds.LibraryAuthor)) && (this.RequestInformation.CallerId != taskCommentData.UserId))
                {
                    throw new CmsException("Current user does not have the permission");
                }
            } 
            else if (methodName.ToUpper() == "UPDATE")
             {
                 // Update follows the same rules as Add and checks against the UserId on the
                 // supplied object, not on the stored comment.
                 if (this.RequestInformation.IsMembershipUser == 1 && this.RequestInformation.CallerId != taskCommentData.UserId)
                 {
                     throw new CmsException("Current user does not have the permission");
                 }
                 else if ((this.RequestInformation.IsMembershipUser != 1) && !this.IsAdmin() && !(this.IsARoleMember(EkEnumeration.CmsRoleIds.LibraryAuthor)) && (this.RequestInformation.CallerId != taskCommentData.UserId))
                {
                    throw new CmsException("Current user does not have the permission");
                }
             }
        }
    }
}
