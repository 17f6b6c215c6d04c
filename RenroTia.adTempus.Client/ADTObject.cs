using System.Reflection;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// An object of the scheduler as the client sees it: wraps the DTO the server returned and
    /// knows the data context it came from.
    /// </summary>
    public class ADTObject
    {
        internal ADTObject(DataContext dataContext, ADTObjectDTO dto)
        {
            DataContext = dataContext;
            DTO = dto;
        }

        /// <summary>
        /// Wraps a DTO in the client class made for its kind, or in an ADTObject; null stays null.
        /// </summary>
        internal static ADTObject Wrap(DataContext dataContext, ADTObjectDTO dto)
        {
            if (dto == null)
                return null;
            if (dto is JobDTO)
                return new Job(dataContext, (JobDTO) dto);
            if (dto is JobGroupDTO)
                return new JobGroup(dataContext, (JobGroupDTO) dto);
            if (dto is SecurityEntityDTO)
                return new SecurityEntity(dataContext, (SecurityEntityDTO) dto);
            return new ADTObject(dataContext, dto);
        }

        internal ADTObjectDTO DTO { get; set; }

        /// <summary>
        /// The data context, and through it the scheduler, this object belongs to.
        /// </summary>
        public DataContext DataContext { get; private set; }

        /// <summary>
        /// The object's identifier.
        /// </summary>
        public OID OID
        {
            get { return DTO.GetOID(); }
        }

        /// <summary>
        /// The friendly name of the object's class.
        /// </summary>
        public string ClassName
        {
            get { return DTO.ClassFriendlyName; }
        }

        /// <summary>
        /// The object's name, for the kinds of object that have one; otherwise null.
        /// </summary>
        public virtual string Name
        {
            get
            {
                PropertyInfo property = DTO.GetType().GetProperty("Name", typeof(string));
                return property == null ? null : (string) property.GetValue(DTO, null);
            }
        }

        /// <summary>
        /// The user's description of the object.
        /// </summary>
        public string Description
        {
            get { return DTO.Description; }
        }

        /// <summary>
        /// The text that lists and reports show for the object (<see cref="GetDescription"/>).
        /// </summary>
        public string BindingDescription
        {
            get { return GetDescription(); }
        }

        /// <summary>
        /// Describes the object: its name, else its description, else its class name.
        /// </summary>
        public string GetDescription()
        {
            if (!string.IsNullOrEmpty(Name))
                return Name;
            return string.IsNullOrEmpty(Description) ? ClassName : Description;
        }
    }
}
