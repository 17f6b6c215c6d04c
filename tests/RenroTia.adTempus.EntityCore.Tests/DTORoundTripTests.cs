/*
 * Round-trips every concrete DTO type through XML to check that its serialization is stable. Write
 * wraps a DTO's own WriteXml output in an element named by its class key, and Read parses that
 * text back through DTOBase.ReadRelatedDTO. Most checks compare a second write of the read object
 * against the first write. ClassKeys finds the types by reflection and feeds each one to the
 * theory twice, once empty and once filled with values from Sample and Concrete. The facts cover
 * shared references and cycles, version 400 output, and an unknown class inside a collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using RenroTia.adTempus.EntityCore;
using Xunit;

namespace EntityCoreTests
{
    public class DTORoundTripTests
    {
        /// <summary>
        /// Writes the DTO inside an element named by its class key.
        /// </summary>
        internal static string Write(DTOBase dto)
        {
            // Leaving out the XML declaration keeps the string to the one element, which the tests
            // parse with XElement.Parse and search with Contains.
            var xml = new StringBuilder();
            using (var writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                // The outer element is opened here rather than by WriteXml, so WriteXml writes
                // into an element that is already open and Read sees it as the root.
                writer.WriteStartElement(dto.ClassKeyName);
                dto.WriteXml(writer);
                writer.WriteEndElement();
            }
            // The using block has already disposed the writer, which flushes it; reading the
            // builder inside the block could miss buffered output.
            return xml.ToString();
        }

        internal static DTOBase Read(string xml)
        {
            using (var reader = XmlReader.Create(new StringReader(xml)))
            {
                // MoveToContent moves past anything before the root element, so ReadRelatedDTO
                // starts on the DTO's own element; each Read gets a new DTOSerializationContext,
                // so nothing carries over from one document to the next.
                reader.MoveToContent();
                return DTOBase.ReadRelatedDTO(new DTOSerializationContext(), reader);
            }
        }

        public static IEnumerable<object[]> ClassKeys()
        {
            // Takes only non-abstract, non-generic DTOBase types from the assembly that declares
            // DTOBase; each must have a public parameterless constructor, or Activator throws and
            // the whole data source fails. Each key yields the rows (key, false) and (key, true).
            return typeof(DTOBase).Assembly.GetTypes()
                .Where(t => typeof(DTOBase).IsAssignableFrom(t) && !t.IsAbstract && !t.IsGenericType)
                .Select(t => ((DTOBase)Activator.CreateInstance(t)).ClassKeyName)
                .SelectMany(k => new[] { new object[] { k, false }, new object[] { k, true } });
        }

        /// <summary>
        /// Nullable&lt;T&gt; is unwrapped first, so int? gets 7 like int does. The string holds
        /// &lt;, &amp; and &gt; so that XML escaping is exercised, and any type not listed here
        /// gets null.
        /// </summary>
        private static object Sample(Type type)
        {
            type = Nullable.GetUnderlyingType(type) ?? type;
            if (type == typeof(string)) return "text <&> 1";
            if (type == typeof(bool)) return true;
            if (type == typeof(int)) return 7;
            if (type == typeof(long)) return 70000000000L;
            if (type == typeof(decimal)) return 12.5m;
            if (type == typeof(Guid)) return new Guid("0f8fad5b-d9cb-469f-a165-70867728950e");
            if (type == typeof(DateTime)) return new DateTime(2024, 5, 6, 7, 8, 9, DateTimeKind.Utc);
            if (type == typeof(DateTimeOffset)) return new DateTimeOffset(2024, 5, 6, 7, 8, 9, TimeSpan.FromHours(2));
            if (type == typeof(int[])) return new[] { 3, 4 };
            if (type.IsEnum) return Enum.ToObject(type, 1);
            if (typeof(DTOBase).IsAssignableFrom(type)) return Concrete(type);
            if (typeof(IDTOList).IsAssignableFrom(type))
            {
                var items = (IDTOList)Activator.CreateInstance(type);
                // Takes the list type's first generic argument as its element type, as with
                // DTOCollection<T>, and adds one concrete instance of it.
                items.Add(Concrete(type.GetGenericArguments()[0]));
                return items;
            }
            // Arrays are excluded because an array type has no parameterless constructor for
            // Activator; int[] is handled above.
            if (typeof(System.Collections.IList).IsAssignableFrom(type) && !type.IsArray) return Activator.CreateInstance(type);
            return null;
        }

        private static object Concrete(Type type)
        {
            // Picks the first non-abstract type assignable to the given type, in GetTypes order
            // from that type's assembly; this can be the type itself or a subclass. First throws
            // InvalidOperationException if there is none.
            return Activator.CreateInstance(type.Assembly.GetTypes().First(t => type.IsAssignableFrom(t) && !t.IsAbstract));
        }

        /// <summary>
        /// Every class the factory creates reads back to the same XML, empty and with each settable
        /// property and field set (relations to an empty object, DTO lists to one, other lists empty), and writes no element twice.
        /// </summary>
        [Theory]
        [MemberData(nameof(ClassKeys))]
        public void EveryFactoryClassRoundTrips(string classKey, bool withFields)
        {
            // The factory must create exactly the type GetType reports for the key, and that
            // object must give the same key back.
            DTOBase dto = DTOFactory.CreateDTO(classKey);
            Assert.Equal(DTOFactory.GetType(classKey), dto.GetType());
            Assert.Equal(classKey, dto.ClassKeyName);
            if (withFields)
            {
                // GetProperties and GetSetMethod see only public members, so only public,
                // non-indexed properties with a public setter that are not declared on DTOBase are
                // filled.
                foreach (var p in dto.GetType().GetProperties().Where(p => p.DeclaringType != typeof(DTOBase)
                    && p.GetSetMethod() != null && p.GetIndexParameters().Length == 0))
                {
                    p.SetValue(dto, Sample(p.PropertyType));
                }
                // Public fields whose names end in Set are left at their defaults.
                foreach (var f in dto.GetType().GetFields().Where(f => f.DeclaringType != typeof(DTOBase) && !f.Name.EndsWith("Set")))
                {
                    f.SetValue(dto, Sample(f.FieldType));
                }
            }

            string xml = Write(dto);
            DTOBase read = Read(xml);

            Assert.IsType(dto.GetType(), read);
            Assert.Equal(dto.UniqueID, read.UniqueID);
            // Comparing the re-written text with the first write catches any value that reading
            // loses or changes, without a per-type equality check.
            Assert.Equal(xml, Write(read));
            var names = XElement.Parse(xml).Elements().Select(e => e.Name).ToList();
            // Only the root's direct children are compared, so one field written twice shows up as
            // a duplicate name.
            Assert.Equal(names.Distinct().Count(), names.Count);
        }

        [Fact]
        public void ObjectReferencedTwiceAndCycleReadBackAsOneObject()
        {
            // The process has no field set, so it is written as an empty element the second
            // occurrence refers to.
            var process = new ProcessTriggerProcessDTO();
            // The same process is listed twice, and trigger.Job below closes a cycle job → trigger
            // → job.
            var trigger = new ProcessTriggerDTO { Processes = new DTOCollection<ProcessTriggerProcessDTO> { process, process } };
            var job = new JobDTO { Name = "cycle", Triggers = new DTOCollection<TriggerDTO> { trigger } };
            trigger.Job = job;

            var read = (JobDTO)Read(Write(job));

            var readTrigger = (ProcessTriggerDTO)Assert.Single(read.Triggers);
            // Assert.Same checks identity, so the back-reference must resolve to the job object
            // already read, not a copy; the same goes for the second process.
            Assert.Same(read, readTrigger.Job);
            Assert.Equal(2, readTrigger.Processes.Count);
            Assert.Equal(process.UniqueID, readTrigger.Processes[0].UniqueID);
            Assert.Same(readTrigger.Processes[0], readTrigger.Processes[1]);
        }

        [Fact]
        public void LegacyDateCriterionKeepsItsSchedule()
        {
            // With TargetDTOVersion 400 the test expects the schedule nested inside a Schedule
            // element, and it expects the version itself to be read back.
            var criterion = new DateCriterionDTO { Interval = 2, Schedule = new ScheduleDTO(), TargetDTOVersion = 400 };

            string xml = Write(criterion);
            var read = (DateCriterionDTO)Read(xml);

            Assert.Contains("<Schedule><Schedule ", xml);
            Assert.Equal(400, read.TargetDTOVersion);
            Assert.Equal(2, read.Interval);
            Assert.Equal(criterion.Schedule.OID, read.Schedule.OID);
        }

        [Fact]
        public void UnknownClassInCollectionIsSkipped()
        {
            var step = new JobStepDTO { Name = "kept" };
            var job = new JobDTO { Steps = new DTOCollection<JobStepDTO> { step } };
            // Puts an element with an unknown Class ahead of the real step; reading must skip it
            // whole, child elements included, and keep the known step.
            string xml = Write(job).Replace("<Steps>",
                "<Steps><FutureThing id=\"" + Guid.NewGuid() + "\" Class=\"FutureThing\"><Name>x</Name></FutureThing>");

            var read = (JobDTO)Read(xml);

            Assert.Equal("kept", Assert.Single(read.Steps).Name);
        }

        [Fact]
        public void LegacyFileServiceProviderCarriesItsDefinition()
        {
            // With TargetDTOVersion 400 the output must contain a SerializedServiceDefinition
            // element. The read object must mark it as set and still show ServerAddress and Port.
            var provider = new FileServiceProviderDTO { ServiceType = "ftp", ServerAddress = "files.example", Port = 2121, TargetDTOVersion = 400 };

            string xml = Write(provider);
            var read = (FileServiceProviderDTO)Read(xml);

            Assert.Contains("<SerializedServiceDefinition>", xml);
            Assert.True(read.SerializedServiceDefinitionSet);
            Assert.Equal("files.example", read.ServerAddress);
            Assert.Equal(2121, read.Port);
        }
    }
}
