/*
 * Carries six string settings as plain get/set pairs with no checks: two catalog names, a server
 * id, and private, public and uploaded-file locations. Each value is null until it is set.
 */
using System;

namespace Jallavik.ASM.JallavikServices
{
	/// <summary>
	/// Runtime serialization of this type stores the private fields by name, so renaming any of
	/// them breaks reading data written earlier.
	/// </summary>
	[Serializable]
	public class CustomServiceConfigInfo
	{
		private string _publishCatalogName;
		private string _privateCatalogName;
		private string _serverId;
		private string _privateAssetLoc;
		private string _publicAssetLoc;
		private string _uploadedFilesLoc;

		public string PublishCatalogName
		{
			get
			{
				return _publishCatalogName;
			}
			set
			{
				_publishCatalogName = value;
			}
		}

		public string PrivateCatalogName
		{
			get
			{
				return _privateCatalogName;
			}
			set
			{
				_privateCatalogName = value;
			}
		}

		public string ServerId
		{
			get
			{
				return _serverId;
			}
			set
			{
				_serverId = value;
			}
		}

		public string PrivateAssetLocation
		{
			get
			{
				return _privateAssetLoc;
			}
			set
			{
				_privateAssetLoc = value;
			}
		}

		public string PublicAssetLocation
		{
			get
			{
				return _publicAssetLoc;
			}
			set
			{
				_publicAssetLoc = value;
			}
		}

        public string UploadedFilesLoc
		{
			get
			{
                return _uploadedFilesLoc;
			}
			set
			{
                _uploadedFilesLoc = value;
			}
		}
	}
}
