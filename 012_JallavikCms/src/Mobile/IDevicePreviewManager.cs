using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Mobile
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// <see cref="DevicePreview"/> management.
    /// </summary>
    public interface IDevicePreviewManager : ICmsObject
    {
        /// <summary>
        /// Adds a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="preview">A <see cref="DevicePreview"/>.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        /// <returns>The <see cref="DevicePreview"/> <paramref name="preview"/> added.</returns>
        DevicePreviewData Add(DevicePreviewData preview);

        /// <summary>
        /// Updates a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="preview">A <see cref="DevicePreview"/>.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        /// <returns>The <see cref="DevicePreview"/> <paramref name="preview"/> updated.</returns>
        DevicePreviewData Update(DevicePreviewData preview);

        /// <summary>
        /// Deletes a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreview.Id"/> to delete.</param>
        /// <exception cref="System.Exception"></exception>
        void Delete(long id);

        /// <summary>
        /// Updates whether the specified <see cref="DevicePreview.Id"/> is enabled.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreview.Id"/> to update.</param>
        /// <param name="enablePreview">Whether the <see cref="DevicePreview"/> is enabled.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        void Update(long id, bool enablePreview);

        /// <summary>
        /// Gets all <see cref="DevicePreviewData"/>.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        /// <returns>a <see cref="System.Collections.Generic.List{T}"/> of <see cref="DevicePreviewData"/>.</returns>
        List<DevicePreviewData> GetAll();

        /// <summary>
        /// Gets a <see cref="DevicePreviewData"/> based off its <paramref name="id"/>.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreviewData.Id"/>.</param>
        /// <exception cref="System.Exception"></exception>
        /// <returns>The <see cref="DevicePreviewData"/> with <see cref="DevicePreviewData.Id"/> = <paramref name="id"/>.</returns>
        DevicePreviewData GetItem(long id);

        /// <summary>
        /// Gets a <see cref="System.Collections.Generic.List{T}"/> of <see cref="DevicePreviewData"/> based off <paramref name="criteria"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="Jallavik.Cms.Common.Criteria{T}"/> to use.</param>
        /// <exception cref="System.Exception"></exception>
        /// <returns>a <see cref="System.Collections.Generic.List{T}"/> of <see cref="DevicePreviewData"/> from <paramref name="criteria"/>.</returns>
        List<DevicePreviewData> GetList(Criteria<DevicePreviewProperty> criteria);

        /// <summary>
        /// Gets all <see cref="DevicePreviewData"/> based off its <paramref name="breakpointId"/>.
        /// </summary>
        /// <param name="breakpointId">The <see cref="Jallavik.Cms.Common.Breakpoint" /> associated with the <see cref="Jallavik.Cms.Common.DevicePreview" />.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        /// <returns>The <see cref="DevicePreviewData"/> with <paramref name="breakpointId"/>.</returns>
        List<DevicePreviewData> GetList(long breakpointId);

        /// <summary>
        /// Gets all <see cref="DevicePreviewData"/> based off its <paramref name="breakpointId"/> and <paramref name="templateId"/>.
        /// </summary>
        /// <param name="breakpointId">The <see cref="Jallavik.Cms.Common.Breakpoint" /> associated with the <see cref="Jallavik.Cms.Common.DevicePreview" />.</param>
        /// <param name="templateId">The <see cref="DevicePreview.TemplateId" />.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        /// <returns>The <see cref="DevicePreviewData"/> with <paramref name="breakpointId"/> and <paramref name="templateId"/>.</returns>
        List<DevicePreviewData> GetList(long breakpointId, long templateId);
        
        /// <summary>
        /// Gets a list of all Device Preview Templates.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        /// <returns>A list of Device Preview Templates.</returns>
        List<DevicePreviewTemplateData> GetTemplates();
    }
}
