/*
 * Converts telephone codes from the data layer into destination models, and call types between two
 * enums. Every ToDestinationModel overload builds the base model first, then overwrites or adds
 * whichever of description, rate ID, distance and children flag it was given.
 */
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class DestinationsManagerExtension
    {
        #region Call types

        /// <summary>
        /// Casts through int, so the two enums must share numeric values. A number with no member
        /// in the target enum passes through unchanged.
        /// </summary>
        public static CallType CallTypeEnumToCallType(this EnumCallType ect)
        {
            return (CallType)(int)ect;
        }

        public static EnumCallType CallTypeToCallTypeEnum(this CallType ect)
        {
            return (EnumCallType)(int)ect;
        }

        #endregion

        #region Destinations
        /// <summary>
        /// Copies the stored fields one to one, and a null CallType becomes 0 rather than a
        /// converted value. RateID, Distance and HasChildren are not set here, so they keep the
        /// model's initial values unless an overload sets them.
        /// </summary>
        public static DestinationModel ToDestinationModel(this TelephoneCode tel)
        {
            return new DestinationModel
            {
                ID = tel.ID,
                Description = tel.Description,
                CallType = tel.CallType != null ? tel.CallType.Value.CallTypeEnumToCallType() : 0,
                CategoryID = tel.CategoryID,
                Code = tel.Code,
                ExtendedInfo = tel.ExtendedInfo,
                FromDate = tel.FromDate,
                ToDate = tel.ToDate,
                Latitude = tel.Latitude,
                Longitude = tel.Longitude,
                ParentID = tel.ParentID,
                ProviderID = tel.ProviderID
            };
        }

        #endregion

        #region Rating Destinations
        /// <summary>
        /// Replaces the telephone code's own description with the one given.
        /// </summary>
        public static DestinationModel ToDestinationModel(this TelephoneCode tel, string description)
        {
            DestinationModel model = tel.ToDestinationModel();
            model.Description = description;
            return model;
        }

        public static DestinationModel ToDestinationModel(this TelephoneCode tel, string description, int rateId)
        {
            DestinationModel model = tel.ToDestinationModel();
            model.Description = description;
            model.RateID = rateId;
            return model;
        }

        public static DestinationModel ToDestinationModel(this TelephoneCode tel, string description, int rateId, double distance)
        {
            DestinationModel model = tel.ToDestinationModel();
            model.Description = description;
            model.RateID = rateId;
            model.Distance = distance;
            return model;
        }

        /// <summary>
        /// The fullest overload: the description, rate, distance and children flag all come from
        /// the arguments.
        /// </summary>
        public static DestinationModel ToDestinationModel(this TelephoneCode tel, string description, int rateId, double distance, bool hasChildren)
        {
            DestinationModel model = tel.ToDestinationModel();
            model.Description = description;
            model.RateID = rateId;
            model.Distance = distance;
            model.HasChildren = hasChildren;
            return model;
        }

        /// <summary>
        /// Without a description argument, the model keeps the telephone code's own description.
        /// </summary>
        public static DestinationModel ToDestinationModel(this TelephoneCode tel, int rateId, double distance)
        {
            DestinationModel model = tel.ToDestinationModel();          
            model.RateID = rateId;
            model.Distance = distance;
            return model;
        }

        public static DestinationModel ToDestinationModel(this TelephoneCode tel, int rateId, double distance, bool hasChildren)
        {
            DestinationModel model = tel.ToDestinationModel();         
            model.RateID = rateId;
            model.Distance = distance;
            model.HasChildren = hasChildren;
            return model;
        }
        #endregion
    }
}
