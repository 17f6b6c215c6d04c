/*
 * Bundles the server-wide settings for the XML DTO format as three DTO collections: class options,
 * server options and job variables. Each collection has a Set flag. Its setter raises that flag,
 * and so does its getter when the getter has to create an empty collection. WriteXml writes a
 * collection only when its flag is true, so a collection never touched produces no element, while
 * one that was only read produces an empty one. Reading fills each collection and its flag through
 * ReadRelatedCollection, and unknown elements go to CustomReadXml.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class ServerSettingsDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
    {
        private DTOCollection<ClassOptionDTO> m_ClassOptions;
        public bool ClassOptionsSet; 
        private DTOCollection<OptionDTO> m_ServerOptions;
        public bool ServerOptionsSet; 
        private DTOCollection<JobVariableDTO> m_JobVariables;
        public bool JobVariablesSet; 
        public ServerSettingsDTO()
        {
        }

        public override string ClassKeyName
        {
            get
            {
                return "ServerSettings";
            }
        }

        [IgnoreDataMember]
        [System.Xml.Serialization.XmlIgnore]
        public override ClassID CID
        {
            get
            {
                return ClassID.ServerSettings;
            }
        }
        public DTOCollection<ClassOptionDTO> ClassOptions
        {  
            get
            {
                // Lazy creation marks the collection as set. For example, code that only reads
                // settings.ClassOptions.Count still causes an empty ClassOptions element on the
                // next write.
                if (this.m_ClassOptions == null)
                {
                    this.m_ClassOptions = new DTOCollection<ClassOptionDTO>();
                    this.ClassOptionsSet = true;
                }
                return this.m_ClassOptions; 
            }
            set 
            { 
                // Assigning null raises the flag but leaves no collection. WriteXml then reads
                // through the getter, which replaces the null with a new empty collection, so the
                // null is written as an empty collection.
                this.m_ClassOptions = value;
                this.ClassOptionsSet = true;
            }
        }
        public DTOCollection<OptionDTO> ServerOptions
        {  
            get
            {
                if (this.m_ServerOptions == null)
                {
                    this.m_ServerOptions = new DTOCollection<OptionDTO>();
                    this.ServerOptionsSet = true;
                }
                return this.m_ServerOptions; 
            }
            set 
            { 
                this.m_ServerOptions = value;
                this.ServerOptionsSet = true;
            }
        }
        public DTOCollection<JobVariableDTO> JobVariables
        {  
            get
            {
                if (this.m_JobVariables == null)
                {
                    this.m_JobVariables = new DTOCollection<JobVariableDTO>();
                    this.JobVariablesSet = true;
                }
                return this.m_JobVariables; 
            }
            set 
            { 
                this.m_JobVariables = value;
                this.JobVariablesSet = true;
            }
        }
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
            {
                //handled by base class
            }
            else switch (reader.LocalName) 
            {

                case "ClassOptions":
                        
                        // The collection and its flag are both set through out parameters here, so
                        // the lazy getter plays no part while reading.
                        this.ReadRelatedCollection<ClassOptionDTO>(context, reader, "ClassOptions", out this.m_ClassOptions, out this.ClassOptionsSet);
                        break;
                    case "ServerOptions":
                        
                        this.ReadRelatedCollection<OptionDTO>(context, reader, "ServerOptions", out this.m_ServerOptions, out this.ServerOptionsSet);
                        break;
                    case "JobVariables":
                        
                        this.ReadRelatedCollection<JobVariableDTO>(context, reader, "JobVariables", out this.m_JobVariables, out this.JobVariablesSet);
                        break;
                    default:
                return CustomReadXml(context, reader);
            }

            return true;
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            //Write a reference instead if already written
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            //no further data for relations to known entities
            if (this.IsReference)
            {
                return;
            }
            if (this.ClassOptionsSet)
            {
                // The property is used here, not the field. The flag check plus the getter's lazy
                // creation mean a non-null collection is always passed.
                this.WriteRelatedCollection<ClassOptionDTO>(context, writer, "ClassOptions", this.ClassOptions);
            }
            if (this.ServerOptionsSet)
            {
                this.WriteRelatedCollection<OptionDTO>(context, writer, "ServerOptions", this.ServerOptions);
            }
            if (this.JobVariablesSet)
            {
                this.WriteRelatedCollection<JobVariableDTO>(context, writer, "JobVariables", this.JobVariables);
            }

            CustomWriteXml(context, writer);
        }

    }
}
