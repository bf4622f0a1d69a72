using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Widget.Multivariate
{
    /// <summary>
    /// IMultivariateExperimentModel Contract for web services.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IMultivariateExperimentModel
    {
        /// <summary>
        /// Creates an experiment
        /// </summary>
        /// <param name="experimentPageID">The page defining the experiment</param>
        /// <param name="targetPageID">The page being tested in the experiment</param>
        /// <param name="maxConversions">The maximum number of conversions before the test completes for all combinations</param>
        /// <returns>A multivariatetest experiment data object that is tied to the supplied target page</returns>
        [OperationContract]
        MultivariateExperimentData Create(long experimentPageID, long targetPageID, int maxConversions);

        /// <summary>
        /// Updates an existing experiment
        /// </summary>
        /// <param name="experimentPageID">The page defining the experiment being updated</param>
        /// <param name="targetPageID">The target page being updated</param>
        /// <param name="maxConversions">The updated max number of conversions before the test completes for the page</param>
        [OperationContract]
        void Update(long experimentPageID, long targetPageID, int maxConversions);

        /// <summary>
        /// Finds an experiment for the supplied experiment id
        /// </summary>
        /// <param name="id">The experiment id</param>
        /// <returns>The experiment if it exists.  Null otherwise</returns>
        [OperationContract(Name="FindById")]
        MultivariateExperimentData Find(long id);

        /// <summary>
        /// Finds an experiment for the supplied experiment/target page
        /// </summary>
        /// <param name="experimentPageID">The page id of the experiment</param>
        /// <param name="targetPageID">The page id of the target</param>
        /// <returns>The experiment if it exists. Null otherwise</returns>
        [OperationContract(Name="FindByExperimentAndPage")]
        MultivariateExperimentData Find(long experimentPageID, long targetPageID);

        /// <summary>
        /// Find all the experiments that are defined by the supplied experiment page id
        /// </summary>
        /// <param name="experimentPageID">The page id of the experiment</param>
        /// <returns>A list of experiments or empty list if none exist</returns>
        [OperationContract]
        List<MultivariateExperimentData> FindByExperimentPageID(long experimentPageID);

        /// <summary>
        /// Find all the experiments where the supplied target page is the corresponding target
        /// </summary>
        /// <param name="targetPageID">The page id of the target</param>
        /// <returns>A list of experiments or empty list if none exist</returns>
        [OperationContract]
        List<MultivariateExperimentData> FindByTargetPageID(long targetPageID);

        /// <summary>
        /// Removes an experiment
        /// </summary>
        /// <param name="id">The experiment id</param>
        [OperationContract(Name="RemoveById")]
        void Remove(long id);
 
        /// <summary>
        /// Removes an experiment
        /// </summary>
        /// <param name="experimentPageID">The page that defines the experiment being removed</param>
        /// <param name="targetPageID">The page containing the target being removed</param>
        [OperationContract(Name="RemoveByExperimentAndPage")]
        void Remove(long experimentPageID, long targetPageID);

        /// <summary>
        /// Removes all experiments related to the supplied target page
        /// </summary>
        /// <param name="targetPageID">The page where the target lives</param>
        [OperationContract]
        void RemoveByTargetPageID(long targetPageID);

        /// <summary>
        /// Removes all experiments related to the supplied experiment page
        /// </summary>
        /// <param name="experimentPageID">The page where the experiment resides</param>
        [OperationContract]
        void RemoveByExperimentPageID(long experimentPageID);
    }
}
