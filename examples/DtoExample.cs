/*
 * Builds a job in a group, with two steps, a schedule trigger and two variables, and round-trips
 * it through XML in memory. It prints both the XML and the values read back. The steps and the
 * trigger point back to the job. The printed "same job" flag shows whether those back references
 * come back as the very object that was read.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using RenroTia.adTempus.EntityCore;

namespace Examples
{
    /// <summary>
    /// The entity-layer part: a small job graph written as XML and read back.
    /// </summary>
    public static class DtoExample
    {
        /// <summary>
        /// Builds a job in a group with two steps, a schedule trigger and two variables, writes it
        /// as XML, reads it back and prints the XML and the values read.
        /// </summary>
        public static int Run()
        {
            JobGroupDTO group = new JobGroupDTO { Name = "Nightly" };
            // The group is printed after reading through read.Group.Name, so reading must restore
            // it as non-null or that line throws.
            JobDTO job = new JobDTO { Name = "Backup", Group = group, Priority = 3 };
            // Each step sets Job to its owner, which makes the graph cyclic.
            job.Steps = new DTOCollection<JobStepDTO>
            {
                new JobStepDTO { StepNumber = 1, Name = "Copy", Enabled = true, Job = job, Task = new ProgramExecutionTaskDTO { ExecutionTarget = "robocopy", CommandLineParameters = "%Source% %Target%" } },
                new JobStepDTO { StepNumber = 2, Name = "Verify", Enabled = true, Job = job, Task = new ProgramExecutionTaskDTO { ExecutionTarget = "verify.cmd", MaxRunTime = 600 } },
            };
            // Interval 1 appears in the output as "every 1 day(s)".
            ScheduleDTO schedule = new ScheduleDTO { Name = "Every day", Enabled = true, DateCriterion = new DateCriterionDTO { Interval = 1, StartDate = new DateTime(2024, 1, 1) } };
            job.Triggers = new DTOCollection<TriggerDTO>
            {
                new ScheduleTriggerDTO { Name = "At night", Enabled = true, Job = job, Schedules = new DTOCollection<ScheduleDTO> { schedule } },
            };
            // Target refers to Source by the token %Source%, and step 1's command line uses both
            // tokens.
            job.JobVariables = new DTOCollection<JobVariableDTO>
            {
                new JobVariableDTO { Name = "Source", Value = "/data" },
                new JobVariableDTO { Name = "Target", Value = "/backup/%Source%" },
            };

            StringBuilder xml = new StringBuilder();
            // Indent makes the printed XML readable, and omitting the declaration leaves the job
            // element as the first node.
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { Indent = true, OmitXmlDeclaration = true }))
            {
                // WriteXml writes only the job's contents, so the caller supplies the enclosing
                // element, named by ClassKeyName.
                writer.WriteStartElement(job.ClassKeyName);
                job.WriteXml(writer);
                writer.WriteEndElement();
            }
            Console.WriteLine(xml);

            JobDTO read;
            using (XmlReader reader = XmlReader.Create(new StringReader(xml.ToString())))
            {
                // MoveToContent places the reader on that root element before ReadRelatedDTO reads
                // it, with a fresh context for this one read.
                reader.MoveToContent();
                read = (JobDTO)DTOBase.ReadRelatedDTO(new DTOSerializationContext(), reader);
            }

            Console.WriteLine();
            Console.WriteLine("Read back: job '{0}' (priority {1}) in group '{2}'", read.Name, read.Priority, read.Group.Name);
            foreach (JobStepDTO step in read.Steps)
            {
                // This cast and the trigger cast below expect the concrete types written above to
                // come back.
                ProgramExecutionTaskDTO task = (ProgramExecutionTaskDTO)step.Task;
                Console.WriteLine("  step {0} '{1}': {2} {3} (same job: {4})", step.StepNumber, step.Name, task.ExecutionTarget, task.CommandLineParameters, ReferenceEquals(step.Job, read));
            }
            ScheduleTriggerDTO trigger = (ScheduleTriggerDTO)read.Triggers[0];
            ScheduleDTO readSchedule = trigger.Schedules[0];
            Console.WriteLine("  trigger '{0}': schedule '{1}', every {2} day(s) from {3:yyyy-MM-dd}", trigger.Name, readSchedule.Name, readSchedule.DateCriterion.Interval, readSchedule.DateCriterion.StartDate);
            // Built from the variables read back; its indexer gives the value printed as expanded
            // beside the raw one.
            JobVariableDictionary variables = new JobVariableDictionary(read.JobVariables);
            foreach (JobVariableDTO variable in read.JobVariables)
            {
                Console.WriteLine("  variable {0} = '{1}', expanded '{2}'", variable.Name, variable.Value, variables[variable.Name]);
            }
            return 0;
        }
    }
}
