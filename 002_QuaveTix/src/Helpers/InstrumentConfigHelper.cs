/*
 * Creates blank instrument configurations for the Z3 and Z50 model types and classifies an
 * existing config by its model text. Each builder deserializes a fixed Validation block, then
 * BuildConfig gives the config empty room, recipe and user lists and a set of numbered locations.
 * GetConfigType and GetPrettyString are extension methods that map model text to the enum and the
 * enum to a display name.
 */
using ApexZDriver.Communication;
using ApexZDriver.Instrument;
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using System.Linq;
using Location = ApexZDriver.v101.Concretes.Location;
using Newtonsoft.Json;

namespace QuaveTix.Helpers
{
    public static class InstrumentConfigHelper
    {
        /// <summary>
        /// Unknown and any other value return null rather than a config.
        /// </summary>
        public static InstrumentConfig GenerateNewConfig(ApexConfigType type)
        {
            switch (type)
            {
                case ApexConfigType.ApexZ3:
                    return BuildZ3Config();
                case ApexConfigType.ApexZ50:
                    return BuildZ50Config();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Matching is case-insensitive through ToLower, and "z3" is tested first; for example
        /// "ApexZ50" lowercases to "apexz50", which has no "z3" and so maps to ApexZ50. A null
        /// Validation or Model throws.
        /// </summary>
        public static ApexConfigType GetConfigType(this InstrumentConfig item)
        {
            if (item.Validation.Model.ToLower().Contains("z3"))
                return ApexConfigType.ApexZ3;
            return item.Validation.Model.ToLower().Contains("z50") ?
                       ApexConfigType.ApexZ50 :
                       ApexConfigType.Unknown;
        }


        /// <summary>
        /// Unknown gives an empty string; values outside the enum give null.
        /// </summary>
        public static string GetPrettyString(this ApexConfigType type)
        {
            switch (type)
            {
                case ApexConfigType.ApexZ3:
                    return "ApexZ3";
                case ApexConfigType.ApexZ50:
                    return "ApexZ50";
                case ApexConfigType.Unknown:
                    return string.Empty;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Each step assigns a new list over whatever was there, and the same instance is returned
        /// so builders can chain.
        /// </summary>
        private static InstrumentConfig BuildConfig(InstrumentConfig config)
        {
            BuildRooms(config);
            BuildRecipies(config);
            BuildLocations(config);
            BuildUsers(config);
            return config;
        }

        private static void BuildLocations(InstrumentConfig config)
        {
            config.Locations = new List<Location>();
            // The loop runs from 1 to 999, giving 999 locations; D3 pads the number, so 7 becomes
            // "Location 007".
            for (var i = 1; i < 1000; i++)
                config.Locations.Add(new Location
                {
                    locationNumber = i,
                    name = $@"Location {i:D3}",
                    type = "userGenerated"
                });
        }

        private static void BuildRecipies(InstrumentConfig config)
        {
            config.Recipes = new List<Recipe>();
        }

        private static void BuildRooms(InstrumentConfig config)
        {
            config.Rooms = new List<Room>();
        }

        private static void BuildUsers(InstrumentConfig config)
        {
            config.Users = new List<User>();
        }

        private static InstrumentConfig BuildZ3Config()
        {
            // The model text "ApexZ3" is what GetConfigType later maps back to ApexZ3.
            return BuildConfig(new InstrumentConfig
            {
                Validation = JsonConvert.DeserializeObject<Validation>("{\"channelLabels\":[\"0.3\",\"0.5\",\"1.0\",\"3.0\",\"5.0\",\"10.0\",\"15.0\",\"20.0\"],\"channelMax\":6,\"flowRate\":28.316,\"model\":\"ApexZ3\"}")
            });
        }

        private static InstrumentConfig BuildZ50Config()
        {
            // Differs from the Z3 block in its first two channel labels, its flow rate and its
            // model text "ApexZ50".
            return BuildConfig(new InstrumentConfig
            {
                Validation = JsonConvert.DeserializeObject<Validation>("{\"channelLabels\":[\"0.5\",\"0.7\",\"1.0\",\"3.0\",\"5.0\",\"10.0\",\"15.0\",\"20.0\"],\"channelMax\":6,\"flowRate\":100,\"model\":\"ApexZ50\"}")
            });
        }
    }
}
