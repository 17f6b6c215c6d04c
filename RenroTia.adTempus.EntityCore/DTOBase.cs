/*
 * Base for serializable data-transfer objects that carry an identity, a lifecycle state and a
 * layout version, and that read and write themselves as XML through a shared
 * DTOSerializationContext. Writing puts identity attributes on an element the caller has already
 * opened, and the context's WrittenObjects turns any second visit to the same object into a ref
 * attribute, so cyclic graphs end. Reading registers each id in ReadObjects before any child
 * element is read. It then hands each child element to the virtual TryReadXml chain and skips
 * whatever no level claims. The static ReadRelatedDTO resolves nil, ref and Class-tagged elements,
 * using DTOFactory to create the right subclass.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// ADTObjects sub-typed as DTO objects are light-weight, serializable representations of business objects
    /// </summary>
    public abstract class DTOBase
    {
        /// <summary>
        /// Written only when State is Stub, but TryReadXml reads it back whenever the element
        /// appears.
        /// </summary>
        public string StubDescription;
    
        static DTOBase()
        {
        }
       
        /// <summary>
        /// Every new instance gets a fresh Guid, so identity and equality hold from construction;
        /// both version fields start equal, so by default the written Version matches DTOVersion.
        /// </summary>
        protected DTOBase()
        {
            State = DTOState.New;
            UniqueID = Guid.NewGuid();
            IsDeserializing = false;
            DTOVersion = 502;
            TargetDTOVersion = 502;
        }

        #region Properties

        /// <summary>
        /// Set here and by ReadXml from the Version attribute; unlike TargetDTOVersion, code
        /// outside the assembly can only read it.
        /// </summary>
        public int DTOVersion { get; internal set; }

        // Used when serializing to indicate the desired serialization version, and when deserializing to
        // indicate the version of the xml being deserialized.
        public int TargetDTOVersion { get; set; }

        public DTOState State { get; set; }

        #endregion

        #region ObjectType metadata

        /// <summary>
        /// Returns a friendly but NOT localized name of the class.
        /// </summary>
        public string ClassFriendlyName
        {
            get
            {
                return Resources.ResourceManager.GetClassName(ClassKeyName);
            }
        }

        /// <summary>
        /// Written as the Class attribute and handed back to DTOFactory.CreateDTO by
        /// ReadRelatedDTO, so a key the factory rejects makes that relation read as null.
        /// </summary>
        public abstract string ClassKeyName { get; }

        #endregion

        #region Unique ID

        /// <summary>
        /// Replaced by ReadXml from the id attribute; Equals and GetHashCode both use it, so
        /// changing it while the object sits in a hash-based collection strands it under the old
        /// hash.
        /// </summary>
        public Guid UniqueID { get; private set; }

        #endregion

        #region State Helpers

        public bool IsStub
        {
            get { return State == DTOState.Stub; }
        }

        public bool IsReference
        {
            get { return State == DTOState.ReferenceOnly; }
        }

        public bool IsNew
        {
            get { return State == DTOState.New; }
        }

        public bool IsFetched
        {
            get { return State == DTOState.Fetched; }
        }

        /// <summary>
        /// True only from the start of ReadXml until its finally block.
        /// </summary>
        public bool IsDeserializing { get; private set; }

        #endregion

        /// <summary>
        /// Moves a Fetched or New object to Modified; any other state, including Stub and
        /// ReferenceOnly, stays as it is, and calls made while ReadXml runs are ignored so loading
        /// never marks an object dirty.
        /// </summary>
        public void SetDirty()
        {
            if (IsDeserializing)
            {
                return;
            }
            if ((State == DTOState.Fetched) || (State == DTOState.New))
            {
                State = DTOState.Modified;
            }
        }

        #region XML

        /// <summary>
        /// A fresh context means a ref is written only for an object already written within this
        /// same call.
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            WriteXml(new DTOSerializationContext(), writer);
        }

        public virtual void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // Checked before anything is written: a second visit writes only ref, which
            // ReadRelatedDTO later maps back to the instance read from the first, full occurrence.
            if (context.WrittenObjects.Contains(this))
            {
                // We have already written a full object representation, so we just need to write a UUID reference from here.
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }
            // Recorded before the body is written, so a cycle back to this object from one of its
            // relations emits a ref instead of recursing endlessly.
            context.WrittenObjects.Add(this);

            // An XmlWriter needs attributes before any child element, which is why subclasses call
            // this method before writing their own elements.
            writer.WriteAttributeString("id", UniqueID.ToString());
            writer.WriteAttributeString("Class", ClassKeyName);
            // State travels as its integer value and is cast back after int.Parse on read.
            writer.WriteAttributeString("State", ((int)State).ToString());
            // The Version attribute names the layout the body is written in.
            writer.WriteAttributeString("Version", TargetDTOVersion.ToString());
            // A stub carries only a description besides the identity attributes.
            if (IsStub)
            {
                XmlUtil.WriteValue(writer, TargetDTOVersion, "StubDescription", StubDescription);
            }
        }

        protected virtual void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
        {
        }

        /// <summary>
        /// Each call starts a fresh context, so ids and refs resolve only within the graph read by
        /// this one call.
        /// </summary>
        public virtual void ReadXml(XmlReader reader)
        {
            ReadXml(new DTOSerializationContext(), reader);
        }

        public virtual void ReadXml(DTOSerializationContext context, XmlReader reader)
        {
            // Set first so SetDirty calls made while fields are filled leave State alone; the
            // finally clears it even if parsing throws.
            IsDeserializing = true;
            try
            {
                string idValue = reader.GetAttribute("id");
                // Registered before any child element is read, so a descendant that refers back to
                // this object by ref finds it in ReadObjects.
                if (!String.IsNullOrEmpty(idValue))
                {
                    UniqueID = Guid.Parse(idValue);
                    context.ReadObjects.Add(UniqueID, this);
                }

                string stateValue = reader.GetAttribute("State");
                if (!String.IsNullOrEmpty(stateValue))
                {
                    // The integer is cast to DTOState as it stands, with no check against the
                    // enum's named members.
                    State = (DTOState)(int.Parse(stateValue));
                }

                string versionValue = reader.GetAttribute("Version");
                if (!String.IsNullOrEmpty(versionValue))
                {
                    // Attributes are read before any child element, so subclass code that branches
                    // on TargetDTOVersion already sees the stream's version. Example:
                    // Version="450" sets both fields to 450, switches DateCriterionDTO's Schedule
                    // to the collection layout, and a later write repeats 450 unless the caller
                    // changes TargetDTOVersion.
                    TargetDTOVersion = DTOVersion = int.Parse(versionValue);
                }
                // An empty element keeps the identity read above and leaves the fields at their defaults.
                if (reader.IsEmptyElement) { reader.Read(); return; }
                // Moves from the start tag to the first child node.
                reader.Read();
                // Each pass must leave the reader past the element it handled; a TryReadXml
                // override that returned true without consuming its element would meet the same
                // element again.
                while (!reader.EOF)
                {
                    // IsStartElement skips whitespace and comments first, so the other branch
                    // normally means this element's end tag.
                    if (reader.IsStartElement())
                    {
                        if (!TryReadXml(context, reader))
                        {
                            // Not handled by base class
                            // Handle sub class element, if not, assume it's an unknown element, presumable serialized from a newer version.
                            // In either case, it needs to be safely skipped.
                            XmlUtil.SkipCurrentElement(reader);
                        }
                    }
                    else
                    {
                        // We're done here, advance and bail out.
                        reader.Read();
                        break;
                    }
                }
                // Runs only after every child element has been read, so ref targets met in the
                // stream are available for fixups.
                AfterReadXml();
            }
            finally
            {
                IsDeserializing = false;
            }
        }

        /// <summary>
        /// Hook for sub-classes to do cross-reference fixups after reading XML.
        /// </summary>
        protected virtual void AfterReadXml()
        {
            // By default, do nothing.
        }

        /// <summary>
        /// Returns true when the element was consumed; overrides call this first and then try their
        /// own names, and false sends the element to be skipped.
        /// </summary>
        protected virtual bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            switch (reader.LocalName)
            {
                case "StubDescription":
                    StubDescription = XmlUtil.ReadValue(reader, StubDescription);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Subclass TryReadXml overrides fall through to this after their own names; false here
        /// means the element is skipped.
        /// </summary>
        protected virtual bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
        {
            return false;
        }

        /// <summary>
        /// Subclasses declare IXmlSerializable, and null is the usual answer for its GetSchema.
        /// </summary>
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Reads one relation element and leaves the reader past it. Order of checks: nil gives
        /// null; a ref gives the object already read with that id, or null if none has been read
        /// yet; a missing Class, or one DTOFactory rejects with ArgumentOutOfRangeException, is
        /// skipped and gives null; otherwise a new instance of that class reads the element.
        /// </summary>
        public static DTOBase ReadRelatedDTO(DTOSerializationContext context, XmlReader reader)
        {
            if (XmlUtil.IsNil(reader))
            {
                XmlUtil.SkipCurrentElement(reader);
                return null;
            }

            // Check to see if we're encoded as a reference
            string refValue = reader.GetAttribute("ref");
            if (!String.IsNullOrEmpty(refValue))
            {
                XmlUtil.SkipCurrentElement(reader);

                Guid parsedRef = Guid.Parse(refValue);
                if (context.ReadObjects.ContainsKey(parsedRef))
                {
                    return context.ReadObjects[parsedRef];
                }
                return null;
            }

            string classValue = reader.GetAttribute("Class");
            if (String.IsNullOrEmpty(classValue))
            {
                XmlUtil.SkipCurrentElement(reader);
                return null;
            }

            DTOBase relation; try { relation = DTOFactory.CreateDTO(classValue); } catch (ArgumentOutOfRangeException) { relation = null; }
            if (relation == null)
            {
                XmlUtil.SkipCurrentElement(reader);
                return null;
            }

            relation.ReadXml(context, reader);

            return relation;
        }

        /// <summary>
        /// Non-virtual helper that reads a collection element into a new collection;
        /// ReadScheduleDTO4x relies on it.
        /// </summary>
        protected DTOCollection<T> ReadRelatedCollection<T>(DTOSerializationContext context, XmlReader reader) where T : DTOBase
        {
            DTOCollection<T> collection = new DTOCollection<T>();
            collection.ReadXml(context, reader);
            return collection;
        }

        /// <summary>
        /// The cast throws InvalidCastException if the element's Class yields a DTO that is not a
        /// T. The flag is true in every case that returns, so a relation read as null is written
        /// back out, as a nil element.
        /// </summary>
        protected virtual void ReadRelatedDTO<T>(DTOSerializationContext context, XmlReader reader, string relationName, out T relatedDTO, out bool relatedDTOSet) where T : DTOBase
        {
            relatedDTO = (T)ReadRelatedDTO(context, reader);
            relatedDTOSet = true;
        }

        /// <param name="reader"> Positioned at start of an element containing the collection itself. </param>
        protected virtual void ReadRelatedCollection<T>(DTOSerializationContext context, XmlReader reader, string relationName, out DTOCollection<T> collection, out bool collectionSet) where T : DTOBase
        {
            // A fresh collection replaces any earlier one, and the flag becomes true even for an
            // empty collection.
            collection = new DTOCollection<T>();
            collection.ReadXml(context, reader);
            collectionSet = true;
        }

        /// <param name="writer"> Positioned just after start of element containing the property itself. </param>
        protected virtual void WriteRelatedDTO(DTOSerializationContext context, XmlWriter writer, string relationName, DTOBase relation)
        {
            // A null relation is still written, as an element with a nil attribute that
            // ReadRelatedDTO turns back into null, so an explicitly cleared relation stays
            // distinct from one never set.
            writer.WriteStartElement(relationName);
            if (relation == null)
            {
                XmlUtil.WriteNilAttribute(writer);
            }
            else
            {
                relation.WriteXml(context, writer);
            }
            writer.WriteEndElement();
        }

        /// <param name="writer"> Positioned just after start of element containing the property itself. </param>
        protected virtual void WriteRelatedCollection<T>(DTOSerializationContext context, XmlWriter writer, string relationName, DTOCollection<T> collection) where T : DTOBase
        {
            // Unlike WriteRelatedDTO, a null collection writes no element at all, so on read its
            // flag stays false.
            if (collection == null)
            {
                return;
            }
            
            writer.WriteStartElement(relationName);
            collection.WriteXml(context, writer);
            writer.WriteEndElement();
        }

        #endregion

        public override int GetHashCode()
        {
            // Hash and equality both come from UniqueID alone, which keeps them consistent with
            // each other.
            return UniqueID.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            if (object.ReferenceEquals(null, obj))
            {
                return false;
            }
            if (object.ReferenceEquals(this, obj))
            {
                return true;
            }
            DTOBase other = obj as DTOBase;
            if (object.ReferenceEquals(null, other))
            {
                return false;
            }
            // Types are not compared: any two DTOBase instances with the same UniqueID are equal,
            // whatever their classes.
            return this.UniqueID.Equals(other.UniqueID);
        }
    }
}
