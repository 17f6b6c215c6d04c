/*
 * Holds four text values for a stored object (bucket name, object key, upload ID and version ID),
 * each in its own TextBuilder, which is read and written through paired getters and setters.
 */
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
		/// Takes the key first and the bucket last, which differs from the field order; Clone
		/// passes its values in this same order.
		/// </summary>
		public ObjectLocation(string key, string upload, string version, string bucket) {
			ResetAll();
			SetObjectKey(key);
			this.SetUploadId(upload);
			this.SetVersionId(version);
			SetBucketName(bucket);
		}

		/// <summary>
		/// Clears each field in place rather than replacing the builders, so the same four
		/// instances stay in use for the object's life.
		/// </summary>
		public void ResetAll() {
			this.bucketName.Clear();
			objectKey.Clear();
			uploadId.Clear();
			this.versionId.Clear();
		}

		public string GetBucketName() {
			return this.bucketName.GetString();
		}

		public void SetBucketName(string value) {
			this.bucketName.Assign(value);
		}

		public string GetObjectKey() {
			return objectKey.GetString();
		}

		public void SetObjectKey(string value) {
			objectKey.Assign(value);
		}

		public string GetUploadId() {
			return uploadId.GetString();
		}

		public void SetUploadId(string value) {
			uploadId.Assign(value);
		}

		public string GetVersionId() {
			return this.versionId.GetString();		
		}

		public void SetVersionId(string value) {
			this.versionId.Assign(value);
		}
	
		/// <summary>
		/// The clone gets its own four TextBuilder instances, so a setter on either object leaves the
		/// other unchanged.
		/// </summary>
		public Object Clone() {
			return new ObjectLocation(GetObjectKey(), GetUploadId(), GetVersionId(), GetBucketName());
		}
	}
}
