/*
 * Holds the files found by a file condition or file trigger and serves all three found-file
 * interfaces from one array.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.Attributes;
namespace RenroTia.adTempus.ApplicationIntegration.Internal
{
    /// <exclude />
    [Serializable]
    [DataContract]
    [InternalUse]
    [KnownType(typeof(FoundFileInfo))]
    public class FoundFileParameters : ScriptParameters, IFileConditionParameters, IFoundFileParameters, IFileTriggerParameters
    {
        public FoundFileParameters()
        {
        }
        public FoundFileParameters(List<IFoundFileInfo> sourceFiles)
        {
            // Copies the list into a new array, so later changes to the list are not seen; a null
            // list throws NullReferenceException.
            files = sourceFiles.ToArray();
        }
        public FoundFileParameters(IFoundFileInfo sourceFile)
        {
            // Wraps one file in a one-element array; a null argument gives an array holding one
            // null entry.
            files = new IFoundFileInfo[1] { sourceFile };
        }

        /// <summary>
        /// Serialized as a private field; the KnownType(FoundFileInfo) attribute lets the
        /// serializer resolve the interface-typed elements.
        /// </summary>
        [DataMember]
        private IFoundFileInfo[] files;

        /// <exclude />
        public IFoundFileInfo[] FoundFiles
        {
            // Replaces a null array with an empty one and keeps it, so FoundFiles does not return
            // null, for example after the default constructor.
            get { if (files == null) { files = new IFoundFileInfo[0]; } return files; }
        }
    }
}
