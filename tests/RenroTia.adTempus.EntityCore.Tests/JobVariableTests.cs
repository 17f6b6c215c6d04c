/*
 * Covers job variables. JobVariableDictionary wraps a DTOCollection, treats names without regard
 * to case, and expands tokens and inline functions when a value is read. JobVariableHelper expands
 * tokens with format strings, converts typed values to and from their stored text, and compares
 * two variable sets. Clone and DTOCollection merging are also checked.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using Xunit;

namespace EntityCoreTests
{
    public class JobVariableTests
    {
        private static JobVariableDTO Variable(string name, string value)
        {
            return new JobVariableDTO { Name = name, Value = value };
        }

        [Fact]
        public void DictionaryAddsReplacesAndExpandsOnRead()
        {
            var source = new DTOCollection<JobVariableDTO> { Variable("Dir", "C:\\data"), Variable("File", "%dir%\\%Name%.txt") };
            var variables = new JobVariableDictionary(source);
            // The dictionary is expected to raise this event when a value it reads holds a %=…%
            // inline function; the handler swaps in the result, so Fn reads as X.
            variables.InlineFunctionExpansionRequired += (s, e) => e.Text = e.Text.Replace("%=Upper(x)%", "X");

            variables["Name"] = "out";
            // Names ignore case, so "dir" replaces "Dir" instead of adding to the set: Dir, File,
            // Name and Fn make the count 4. The third argument sets AddToEnvironment.
            variables.Add("dir", "D:\\in", true);
            variables.Add("Fn", "%=Upper(x)%");

            Assert.Equal(4, variables.Count);
            // File's stored value %dir%\%Name%.txt is expanded on read, using the replaced Dir and
            // the Name added after File.
            Assert.Equal("D:\\in\\out.txt", variables["File"]);
            Assert.True(variables.GetVariable("Dir").AddToEnvironment);
            Assert.Equal("X", variables["Fn"]);
            // A missing name reads as an empty string rather than throwing.
            Assert.Equal("", variables["missing"]);
            Assert.True(variables.ContainsKey("NAME"));
        }

        [Fact]
        public void ExpandTokensAppliesFormatsAndNestedTokens()
        {
            var count = new JobVariableDTO { Name = "Count", IntegerValue = 7 };
            var day = new JobVariableDTO { Name = "Day", DateTimeValue = new DateTime(2024, 5, 6, 7, 8, 9) };
            // Braces carry a format: Count{D3} turns 7 into 007, and Day{yyyyMMdd} gives an
            // eight-digit date. %name% expands to this value, whose own tokens are then expanded
            // too.
            var name = Variable("Name", "run_%Day{yyyyMMdd}%_%Count{D3}%");
            // A variable that refers to itself must not loop; %Self% is expected to stay literal
            // in the output, like %Unknown%.
            var self = Variable("Self", "again %Self%");
            var variables = new JobVariableDictionary(new DTOCollection<JobVariableDTO> { count, day, name, self });

            bool changed;
            string text = JobVariableHelper.ExpandTokens(new StringBuilder("%name%.log %Unknown% %Self%"), variables, out changed).ToString();

            // changed reports that at least one token was replaced.
            Assert.True(changed);
            Assert.Equal("run_20240506_007.log %Unknown% %Self%", text);
        }

        [Fact]
        public void TypedValuesAreKeptInTheStoredString()
        {
            var variable = new JobVariableDTO { Name = "v", BooleanValue = true };
            // BooleanValue true is stored as the string "1" and also sets VariableType to Boolean.
            Assert.Equal("1", variable.Value);
            Assert.Equal(JobVariableType.Boolean, variable.VariableType);

            // TrySet returns false and changes nothing for text that is not valid for the type; on
            // success it sets both the value and the type.
            Assert.False(variable.TrySet(JobVariableType.Integer, "many"));
            Assert.True(variable.TrySet(JobVariableType.Integer, "42"));
            Assert.Equal(42, JobVariableHelper.ValueAsObject(variable));
            Assert.Equal(JobVariableType.Integer, variable.VariableType);

            variable.DateTimeValue = new DateTime(2024, 1, 2, 3, 4, 5, 6);
            // The 6 milliseconds must survive, so the stored text keeps sub-second precision.
            Assert.Equal(new DateTime(2024, 1, 2, 3, 4, 5, 6), JobVariableHelper.GetDateTimeValue(variable));
            Assert.False(JobVariableHelper.ValidForType(JobVariableType.Decimal, "1.2.3"));
        }

        [Fact]
        public void CompareCollectionsListsChangesAndDeletions()
        {
            var source = new[] { Variable("Same", "1"), Variable("Changed", "old"), Variable("Gone", "x") };
            var target = new[] { Variable("same", "1"), Variable("CHANGED", "new"), Variable("Added", "y") };
            var changes = new ArrayList();
            var deletions = new ArrayList();

            JobVariableHelper.CompareCollections(source, target, changes, deletions);

            // Matching is by name without regard to case. The unchanged Same is left out, CHANGED
            // is listed under its target name, Added counts as a change, and Gone, found only in
            // the source, is a deletion.
            Assert.Equal(new[] { "CHANGED", "Added" }, changes.Cast<IJobVariable>().Select(v => v.Name));
            Assert.Equal("Gone", Assert.Single(deletions.Cast<IJobVariable>()).Name);
        }

        [Fact]
        public void CloneAndMergeCopyTheVariables()
        {
            var original = new JobVariableDTO { Name = "v", Value = "1", VariableType = JobVariableType.Integer, AddToEnvironment = true };

            var copy = original.Clone();
            // The expected contents show the null entry dropped by the constructor and the
            // JobStepDTO skipped by AddFrom because it is not a JobVariableDTO.
            var merged = new DTOCollection<JobVariableDTO>(new List<JobVariableDTO> { original, null });
            merged.AddFrom(new List<DTOBase> { copy, new JobStepDTO() });

            // Clone gives the copy a new OID while copying name, value, type and environment flag.
            Assert.NotEqual(original.OID, copy.OID);
            Assert.Equal(new object[] { "v", "1", JobVariableType.Integer, true }, new object[] { copy.Name, copy.Value, copy.VariableType, copy.AddToEnvironment });
            Assert.Equal(new[] { original, copy }, merged);
        }
    }
}
