/*
 * Moves observer settings between the collector's configuration and the web model, turning the
 * period and log level enums into ints and back.
 */
using QuataRo.FlowCollector.Configuration;
using QuataRo.Tariscope.Common;
using QuataRo.Tariscope.DAL;
using QuataRo.Tariscope.WebAdministration.Models;

namespace QuataRo.Tariscope.WebAdministration.Managers
{
    public static class ObserversManagerExtensions
    {
        public static ObserverConfigModel ToObserverConfigModel(this ObserverConfiguration config)
        {
            return new ObserverConfigModel
            {
                NewFilePeriod = (int)config.NewFilePeriod,
                LogLevel = (int)config.LogLevel,
                CdrPath = config.CdrPath,
                DataSourceConfiguration = config.DataSourceConfiguration,
                DataSourceType = config.DataSourceType,
                EquipmentId = config.EquipmentId,
                IsRemote = config.IsRemote,
            };
        }

        /// <summary>
        /// Writes into the given profile and returns that same object, so fields the model lacks
        /// keep their values in the profile. The int casts do not check range, so an unknown number
        /// gives an enum value with no named member.
        /// </summary>
        public static ObserverConfiguration ToObserverConfiguration(this ObserverConfigModel config, ObserverConfiguration profile)
        {
            profile.NewFilePeriod = (AutoCreatePeriod)config.NewFilePeriod;
            profile.LogLevel = (LogLevels)config.LogLevel;
            profile.CdrPath = config.CdrPath;
            profile.DataSourceConfiguration = config.DataSourceConfiguration;
            profile.DataSourceType = config.DataSourceType;
            profile.EquipmentId = config.EquipmentId;
            profile.IsRemote = config.IsRemote;

            return profile;
        }
    }
}
