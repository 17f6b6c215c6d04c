/*
 * Checks transport data types directly, without a server. SessionProperties must keep its defaults
 * when DataContractSerializer reads a message that lacks those members.
 * ObjectImportResultCollection must round-trip through its own XML, and ObjectLinkInfo equality
 * must depend on the right members.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Transport;
using Xunit;

namespace TransportTests
{
    /// <summary>
    /// The transport's own rules for what crosses the wire.
    /// </summary>
    public class WireFormatTests
    {
        [Fact]
        public void SessionPropertiesMissingFromTheMessageKeepTheirDefaults()
        {
            // The namespace must match the type's data contract namespace for the serializer to
            // accept the element; only HostComputer is present.
            string xml = "<SessionProperties xmlns=\"http://schemas.datacontract.org/2004/07/RenroTia.adTempus.Transport\"><HostComputer>srv</HostComputer></SessionProperties>";
            SessionProperties properties = (SessionProperties) new DataContractSerializer(typeof(SessionProperties)).ReadObject(XmlReader.Create(new StringReader(xml)));
            Assert.Equal("srv", properties.HostComputer);
            // DataContractSerializer runs no constructors or field initializers, so FeatureLevel
            // 50000, AllowInteractiveJobs true and ClientName "" must be restored by the type
            // during deserialization.
            Assert.Equal(50000, properties.FeatureLevel);
            Assert.True(properties.AllowInteractiveJobs);
            Assert.Equal("", properties.ClientName);
            properties.InstalledFeatures.Add("Reports", null);
            // InstalledFeatures must also exist after deserialization, and its keys must match
            // without regard to case.
            Assert.True(properties.InstalledFeatures.ContainsKey("REPORTS"));
        }

        [Fact]
        public void ImportResultsRoundTripThroughTheirXml()
        {
            MessageCollection messages = new MessageCollection();
            messages.Add(new Message { Text = "password needed" });
            ObjectImportResultCollection results = new ObjectImportResultCollection
            {
                new ObjectImportResult { ImportedObject = new JobDTO { Name = "Backup" }, ImportResult = ImportResult.EscrowPasswordRequired, Messages = messages }
            };
            StringWriter text = new StringWriter();
            using (XmlWriter writer = XmlWriter.Create(text))
            {
                // As with DTOs, the caller writes the wrapper element; on reading, MoveToContent
                // positions the reader on it before ReadXml.
                writer.WriteStartElement("results");
                results.WriteXml(writer);
                writer.WriteEndElement();
            }
            ObjectImportResultCollection read = new ObjectImportResultCollection();
            XmlReader reader = XmlReader.Create(new StringReader(text.ToString()));
            reader.MoveToContent();
            read.ReadXml(reader);
            ObjectImportResult result = Assert.Single(read);
            Assert.Equal(ImportResult.EscrowPasswordRequired, result.ImportResult);
            // ImportedObject comes back as a JobDTO, so its concrete class must travel in the XML.
            Assert.Equal("Backup", ((JobDTO) result.ImportedObject).Name);
            Assert.Equal("password needed", Assert.Single(result.Messages.Items).Text);
        }

        [Fact]
        public void ObjectLinksAreEqualByTheirObjectsTypeComputersAndInheritance()
        {
            Guid a = Guid.NewGuid(), b = Guid.NewGuid();
            ObjectLinkInfo link = new ObjectLinkInfo { LinkType = ObjectLinkType.JobTrigger, ObjectAOID = new OID(ClassID.Job, a), ObjectBOID = new OID(ClassID.Job, b), LinkDescription = "one" };
            ObjectLinkInfo same = new ObjectLinkInfo { LinkType = ObjectLinkType.JobTrigger, ObjectAOID = new OID(ClassID.Job, a), ObjectBOID = new OID(ClassID.Job, b), LinkDescription = "two" };
            // The descriptions differ yet the links are equal, so LinkDescription is not part of
            // equality, and equal links must also give equal hash codes.
            Assert.Equal(link, same);
            Assert.Equal(link.GetHashCode(), same.GetHashCode());
            same.IsInherited = true;
            // IsInherited takes part in equality.
            Assert.NotEqual(link, same);
        }
    }
}
