using System.Collections.Generic;

namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// A named job variable with a typed value held as text.
    /// </summary>
    public interface IJobVariable
    {
        /// <summary>
        /// The variable's name.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// The value as text.
        /// </summary>
        string Value { get; set; }

        /// <summary>
        /// True if the variable is also put in the environment of programs the job runs.
        /// </summary>
        bool AddToEnvironment { get; set; }

        /// <summary>
        /// The data type of the value.
        /// </summary>
        JobVariableType VariableType { get; set; }
    }

    /// <summary>
    /// Holds job variables that tokens can be expanded from.
    /// </summary>
    public interface IJobVariableContainer
    {
        /// <summary>
        /// Adds <paramref name="item"/>, or replaces the variable of the same name, and returns the stored variable.
        /// </summary>
        IJobVariable Add(IJobVariable item);

        /// <summary>
        /// The variables held.
        /// </summary>
        List<IJobVariable> GetValues();
    }

    /// <summary>
    /// The job variables of a running job, looked up by name or position.
    /// </summary>
    public interface IJobVariableDictionary : IJobVariableContainer, IEnumerable<IJobVariable>
    {
        /// <summary>
        /// The number of variables.
        /// </summary>
        int Count { get; }

        /// <summary>
        /// The value of the variable named or numbered by <paramref name="index"/>.
        /// </summary>
        string this[object index] { get; set; }

        /// <summary>
        /// Adds an empty variable named <paramref name="key"/>.
        /// </summary>
        IJobVariable Add(string key);

        /// <summary>
        /// Adds or replaces the variable <paramref name="key"/> with <paramref name="value"/>.
        /// </summary>
        IJobVariable Add(string key, string value);

        /// <summary>
        /// Adds or replaces the variable <paramref name="key"/>, also setting whether it goes to the environment.
        /// </summary>
        IJobVariable Add(string key, string value, bool addToEnvironment);

        /// <summary>
        /// True if a variable of that name exists.
        /// </summary>
        bool ContainsKey(string key);

        /// <summary>
        /// The variable at <paramref name="index"/>.
        /// </summary>
        IJobVariable GetVariable(int index);

        /// <summary>
        /// The variable named <paramref name="name"/>, or null.
        /// </summary>
        IJobVariable GetVariable(string name);
    }

    /// <summary>
    /// A collection member that carries its own position number.
    /// </summary>
    public interface ISequencedCollectionMember
    {
        /// <summary>
        /// Sets the member's position in the collection named <paramref name="parentNavigatorName"/>.
        /// </summary>
        void SetSequenceNumber(string parentNavigatorName, int newSequenceNumber);
    }
}
