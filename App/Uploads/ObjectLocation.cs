using System;

namespace App.Uploads {
	internal sealed class ObjectLocation {
	
		private TextBuilder bucketName = new TextBuilder();
		private TextBuilder objectKey = new TextBuilder();
		private TextBuilder uploadId = new TextBuilder();
		private TextBuilder versionId = new TextBuilder();

		public ObjectLocation() {
			ResetAll();
		}

		/// <summary>
		/// Fields are cleared before being set, so the object starts from the same state as the
		/// parameterless constructor.
		/// </summary>
		public ObjectLocation(string key, string upload, string version, string bucket) {
			ResetAll();
			SetObjectKey(key);
			this.SetUploadId(upload);
			this.SetVersionId(version);
			SetBucketName(bucket);
		}

		public void ResetAll() {
			this.bucketName.x();
			objectKey.x();
			uploadId.x();
			this.versionId.x();
		}

		public string GetBucketName() {
			return this.bucketName.a();
		}

		public void SetBucketName(string value) {
			this.bucketName.M(value);
		}

		public string GetObjectKey() {
			return objectKey.a();
		}

		public void SetObjectKey(string value) {
			objectKey.M(value);
		}

		public string GetUploadId() {
			return uploadId.a();
		}

		public void SetUploadId(string value) {
			uploadId.M(value);
		}

		public string GetVersionId() {
			return this.versionId.a();		
		}

		public void SetVersionId(string value) {
			this.versionId.M(value);
		}
	
		/// <summary>
		/// MemberwiseClone copies field references, so the clone shares all four TextBuilder
		/// instances, and a setter on either object changes both.
		/// </summary>
		public Object Clone() {
			return MemberwiseClone();
		}
	}
}
