using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using RenroTia.adTempus.Shared;
using JetBrains.Annotations;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// A special dictionary object to encapsulate adTempus job variables
    /// </summary>
    [Serializable]
    public class JobVariableDictionary : IJobVariableDictionary
    {
        #region Public Properties
        /// <summary>
        /// List the variables contained by this collection
        /// </summary>
        public List<IJobVariable> Variables { get; private set; }
        #endregion

        #region Public Constructor(s)
        /// <summary>
        /// Populate the variables collection from an existing data transport object collection
        /// <br/> Since the job variables are <em>in</em> the job
        /// </summary>
        /// <param name="source">The source of the data objects (job variables)</param>
        public JobVariableDictionary([NotNull] DTOCollection<JobVariableDTO> source)
        {
            // The dictionary starts with the DTOs from the source collection, in the same order.
            if (source == null)
                throw new ArgumentNullException("source");

            Variables = new List<IJobVariable>();

            // Items are added as they are, with no check for duplicate names, so a repeated name
            // is found only at its first occurrence.
            foreach (JobVariableDTO dto in source)
                Variables.Add((JobVariableDTO)dto);
        }
        #endregion

        #region IJobVariableDictionary Members
        /// <summary>
        /// The number of variables in this collection
        /// </summary>
        public int Count
        {
            // Duplicate names each count, because the list is not de-duplicated.
            get { return Variables.Count; }
        }

        /// <summary>
        /// Expand any token replacements found in the incoming source value
        /// </summary>
        /// <param name="source">TSource from which to expand the tokens</param>
        /// <returns>The source string with its tokens expanded -- Null if source is null</returns>
        [CanBeNull]
        private String ExpandTokens([CanBeNull] String source)
        {
            // Null and empty values come back unchanged, so an empty value never reaches the token
            // helper or the event.
            if (String.IsNullOrEmpty(source))
                return source;

            bool expanded;
            // Tokens are expanded before inline functions, so a token whose value contains "%=" is
            // then expanded as a function by the check below.
            var result = JobVariableHelper.ExpandTokens(new StringBuilder(source), this, out expanded).ToString();
            
            // The event is raised only when "%=" is present, so values without inline functions
            // skip the subscriber calls.
            if (result.Contains("%="))
                result = ExpandInlineFunctions(result);

            return result;
        }

        private string ExpandInlineFunctions(string source)
        {
            var args = new InlineFunctionExpansionEventArgs { Text = source };
            // With no subscribers, the text comes back with its inline functions left in place.
            InlineFunctionExpansionRequired?.Invoke(this, args);

            return args.Text;
        }

        /// <summary>
        /// Occurs when a call to the indexer needs to expand an inline function
        /// </summary>
        public event EventHandler<InlineFunctionExpansionEventArgs> InlineFunctionExpansionRequired;

        /// <summary>
        /// Retrieve the value of a Job Variable, or add or replace it when set
        /// </summary>
        /// <param name="index">Key which identifies the variable reference to work with</param>
        /// <returns>The value of the variable at the indicated index -- Null if index is valid but references no value</returns>
        [CanBeNull]
        public String this[[NotNull] Object index]
        {
            get
            {
                if (index == null)
                    throw new ArgumentNullException("index");

                int intIndex;
                // An index object whose string form parses as an integer is treated as a position,
                // so a variable named "5" cannot be read by name here. It can still be read
                // through GetVariable(string).
                if (Int32.TryParse(index.ToString(), out intIndex))
                {
                    // Positions are checked against the current list length. An out-of-range
                    // position throws, while an unknown name does not.
                    if ((intIndex < 0) || (intIndex >= Variables.Count))
                        throw new ArgumentOutOfRangeException();

                    return ExpandTokens(Variables.ElementAt(intIndex).Value);
                }

                var strIndex = index.ToString();
                IJobVariable result;
                if (GetVariableByName(strIndex, out result))
                {
                    return ExpandTokens(result.Value);
                }

                // An unknown name returns an empty string, never null. Only an index that is valid
                // but points to a variable with a null value returns null.
                return ""; // we need to return an empty string rather than null
            }
            // Setting always goes by name, even for numeric indexes: this["0"] = x writes to a
            // variable named "0", not to position 0.
            set
            {
                if (index == null)
                    throw new ArgumentNullException("index");

                // A new DTO has its own OID, so the OID match in AddOrReplace is expected to miss
                // and the name match decides the result. When the name matches, AddToEnvironment
                // is reset to false.
                var newItem = new JobVariableDTO
                                {
                                    Name = index.ToString(),
                                    Value = value,
                                    AddToEnvironment = false
                                };

                AddOrReplace(newItem);
            }
        }

        /// <summary>
        /// Retrieve the variable a specific OID (if any)
        /// </summary>
        /// <param name="oid">The unique ID of the variable being requested</param>
        /// <param name="variable">The definition of the variable -- Null if not found</param>
        /// <returns>True if the variable is found, else false</returns>
        private bool GetVariableByOID(Guid oid, out JobVariableDTO variable)
        {
            // Only JobVariableDTO items have an OID. Other IJobVariable implementations are
            // skipped and can never match.
            foreach (IJobVariable existing in Variables)
            {
                var curPos = existing as JobVariableDTO;
                if (curPos == null) continue;

                if (!curPos.OID.Equals(oid)) continue;

                variable = curPos;
                return true;
            }

            variable = null;
            return false;
        }

        /// <summary>
        /// Names are compared without regard to case, and the first match in list order wins.
        /// </summary>
        private bool GetVariableByName(String name, out IJobVariable variable)
        {
            foreach (IJobVariable existing in Variables)
            {
                if (!StringUtil.CaseInsensitiveStringEquals(existing.Name, name))
                    continue;
                
                variable = existing;
                return true;
            }

            variable = null;
            return false;
        }

        /// <summary>
        /// Add a specified variable if it does not exist -- Replace it if it does
        /// </summary>
        /// <param name="newValue">Variable to add or replace in the collection</param>
        /// <returns>The <em>IJobVariable</em> at the indicated position</returns>
        private IJobVariable AddOrReplace(IJobVariable newValue)
        {
            // check if this is a JobVariableDTO object
            // if so and a variable with the same OID exists
            // we just update that variable's value.
            JobVariableDTO jvNewValue = newValue as JobVariableDTO;
            if (jvNewValue != null)
            {
                JobVariableDTO existingVariable;
                if (GetVariableByOID(jvNewValue.OID, out existingVariable))
                {
                    // update the existing variable with the new value
                    existingVariable.Value = jvNewValue.Value;
                    // On an OID match, AddToEnvironment is copied only when it was set explicitly
                    // on the incoming DTO. Otherwise the existing flag is kept.
                    if (jvNewValue.AddToEnvironmentSet)
                    {
                        existingVariable.AddToEnvironment = jvNewValue.AddToEnvironment;
                    }
                    return existingVariable;
                }
            }

            // check if a variable with the same Name exists
            IJobVariable existingVariable2;
            if (!GetVariableByName(newValue.Name, out existingVariable2))
            {
                // The incoming instance itself is stored, not a copy, so later changes made to it
                // by the caller show up in the collection.
                Variables.Add(newValue);
                return newValue;
            }

            // update the existing variable with the new value
            existingVariable2.Value = newValue.Value;
            // On a name match, AddToEnvironment is always overwritten. This differs from the OID
            // match above.
            existingVariable2.AddToEnvironment = newValue.AddToEnvironment;

            return existingVariable2;
        }


        /// <summary>
        /// Add a key/value tuple to the collection
        /// </summary>
        /// <param name="Key">The key used to identify the item in the collection</param>
        /// <param name="value">The actual value of the item in the collection</param>
        /// <returns>The variable that was added or updated</returns>
        [NotNull]
        public IJobVariable Add([NotNull] String Key, String value)
        {
            if (Key == null)
                throw new ArgumentNullException("Key");

            // Variables added this way get AddToEnvironment set to false. An existing variable
            // with the same name has its flag reset to false.
            return Add(Key, value, false);
        }

        [NotNull]
        public IJobVariable Add([NotNull] String Key, String value, Boolean addToEnvironment)
        {
            if (Key == null)
                throw new ArgumentNullException("Key");

            var newVar = new JobVariableDTO
                {
                    Name = Key,
                    Value = value,
                    AddToEnvironment = addToEnvironment
                };
            return AddOrReplace(newVar);
        }

        /// <summary>
        /// Add a key to the collection assigning a default value of an empty string
        /// </summary>
        /// <param name="Key">The key used to identify the item in the collection</param>
        /// <returns>The newly added variable</returns>
        [NotNull]
        public IJobVariable Add([NotNull] String Key)
        {
            if (Key == null)
                throw new ArgumentNullException("Key");

            // Unlike the other Add overloads, this one refuses an existing name instead of
            // replacing it.
            if (ContainsKey(Key))
            {
                throw new ArgumentException("The collection already contains a variable named \"" + Key + "\"");
            }

            // Value is left at the DTO default, which is described as an empty string.
            var newVar = new JobVariableDTO
                {
                    Name = Key,
                    AddToEnvironment = false
                };
            return AddOrReplace(newVar);
        }

        /// <summary>
        /// Determine if a key is in the collection
        /// </summary>
        /// <param name="Key">The key to search for</param>
        /// <returns>True if the key/value tuple is currently in the collection</returns>
        public Boolean ContainsKey(String Key)
        {
            // A null key is not checked here. Whether it matches depends on
            // StringUtil.CaseInsensitiveStringEquals.
            IJobVariable var;
            return GetVariableByName(Key, out var);
        }

        /// <summary>
        /// Returns the variable at the specified position in the collection
        /// </summary>
        /// <param name="index">The index at which the requested key/value pair is located</param>
        /// <returns>The variable at the indicated position</returns>
        public IJobVariable GetVariable(int index)
        {
            if ((index < 0) || (index >= Variables.Count))
                throw new ArgumentOutOfRangeException();

            // Returns the stored variable itself, not an expanded copy, so tokens in its Value are
            // still unexpanded.
            return Variables[index];
        }

        /// <summary>
        /// Returns the variable having the specified name
        /// </summary>
        /// <param name="index">The key to search for</param>
        /// <returns>The variable having the specified key -- Null if not found</returns>
        [CanBeNull]
        public IJobVariable GetVariable([NotNull] String index)
        {
            // Unlike the indexer, a missing name returns null here, and the value is not expanded.
            if (index == null)
                throw new ArgumentNullException("index");

            IJobVariable result;
            if (!GetVariableByName(index, out result))
            {
                return null;
            }

            return result;
        }
        #endregion

        #region IJobVariableContainer Members
        /// <summary>
        /// Any IJobVariable is accepted. Non-DTO items can only be matched by name later, never by
        /// OID.
        /// </summary>
        public IJobVariable Add([NotNull] IJobVariable item)
        {
            if (item == null)
                throw new ArgumentNullException("item");

            return AddOrReplace(item);
        }

        [NotNull]
        public List<IJobVariable> GetValues()
        {
            var result = new List<IJobVariable>();

            foreach (IJobVariable value in Variables)
            {
                result.Add(value);
            }

            return result;
        }
        #endregion

        #region IEnumerable<IJobVariable> Members
        /// <summary>
        /// Enumerates the live list, so changing the collection while enumerating throws
        /// InvalidOperationException.
        /// </summary>
        IEnumerator<IJobVariable> IEnumerable<IJobVariable>.GetEnumerator()
        {
            return Variables.GetEnumerator();
        }
        #endregion

        #region IEnumerable Members
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return Variables.GetEnumerator();
        }
        #endregion
    }
}
