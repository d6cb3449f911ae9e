// Stands in for an ApexZ particle counter: what the instrument holds (calibration, configuration,
// users, current selections, sample buffer, audit trail, clock) and how each JSON command reads or
// changes it. Every answer is built from this state.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace ApexZInstrument
{
    public class InstrumentState
    {
        public const int MaxBufferSize = 20000;

        private readonly object sync = new object();
        private readonly Random random = new Random(7);
        private readonly Dictionary<string, List<JObject>> items = new Dictionary<string, List<JObject>>();
        private readonly List<JObject> buffer = new List<JObject>();
        private readonly List<JObject> auditTrail = new List<JObject>();
        private JObject calibration;
        private JObject settings;
        private JArray userGroups;
        private JObject current;
        private Session configOwner;
        private TimeSpan clockOffset = TimeSpan.Zero;
        private DateTime nextSampleAt;
        private int cyclesDone;

        /// <summary>
        /// The field that numbers the items of each collection.
        /// </summary>
        private static readonly Dictionary<string, string> KeyFields = new Dictionary<string, string>
        {
            { "recipe", "recipeNumber" }, { "preset", "presetNumber" }, { "group", "groupNumber" },
            { "room", "RoomNumber" }, { "location", "locationNumber" }, { "user", "userNumber" },
        };

        public string Firmware { get; }
        public int Generation { get; }
        public int Port { get; }
        public string Name { get; set; }
        public string Model { get; set; }
        public string SerialNumber { get; set; }
        public bool UsersEnabled
        {
            get { lock (sync) return (bool?)settings["authenticationParam"]?["enableUsers"] ?? false; }
            set { lock (sync) settings["authenticationParam"]["enableUsers"] = value; }
        }
        public string RunningState { get; private set; } = "IDLE";
        public bool RemoteControl { get; private set; }
        public string[] ChannelLabels { get; } = { "0.3", "0.5", "1.0", "3.0", "5.0", "10.0" };
        public string[] AnalogLabels { get; } = { "Temp", "RH" };

        /// <summary>
        /// Raised (outside the lock) with each new sample and each status change.
        /// </summary>
        public event Action<JObject> SampleTaken;
        public event Action StatusChanged;

        public InstrumentState(string firmware, int port, int sampleTime)
        {
            Firmware = firmware;
            Port = port;
            Generation = firmware.StartsWith("1.", StringComparison.Ordinal) ? 1 : 2;
            Name = "ApexZ-" + port.ToString(CultureInfo.InvariantCulture);
            Model = "ApexZ3";
            SerialNumber = "3" + port.ToString("000000", CultureInfo.InvariantCulture);
            Build(sampleTime);
            Audit("system", "Power on", "Instrument started with firmware " + firmware);
        }

        public DateTimeOffset Now => DateTimeOffset.Now + clockOffset;

        #region Initial state

        private JArray Repeat(JToken value) => new JArray(Enumerable.Range(0, ChannelLabels.Length).Select(i => value.DeepClone()));

        private JObject AlarmParam() => new JObject
        {
            ["alarmHighEnable"] = Repeat(true),
            ["alarmHighThreshold"] = new JArray(20000, 10000, 5000, 1000, 500, 100),
            ["alarmLowEnable"] = Repeat(false),
            ["alarmLowThreshold"] = Repeat(0),
            ["warningHighEnable"] = Repeat(true),
            ["warningHighThreshold"] = new JArray(15000, 7500, 3500, 700, 350, 70),
            ["warningLowEnable"] = Repeat(false),
            ["warningLowThreshold"] = Repeat(0),
        };

        private JObject SampleParam(int sampleTime) => new JObject
        {
            ["sampleTime"] = sampleTime, ["sampleDelay"] = 0, ["sampleHold"] = 0, ["sampleCycles"] = 0,
            ["sampleMode"] = "Automatic", ["sampleVolumeUnits"] = "ft3",
        };

        private void Build(int sampleTime)
        {
            calibration = new JObject
            {
                ["CalAt"] = DateTime.UtcNow.Date.AddMonths(-3).ToString("o"),
                ["DueAt"] = DateTime.UtcNow.Date.AddMonths(9).ToString("o"),
                ["InstrumentParam"] = new JObject { ["Model"] = Model, ["Type"] = "APC", ["SerialNumber"] = SerialNumber, ["SensorNumber"] = "S" + SerialNumber },
                ["FlowParam"] = new JObject { ["FlowRate"] = 1.0, ["FlowRateUnits"] = "CFM" },
                ["ChannelParam"] = new JObject
                {
                    ["ChannelLabels"] = new JArray(ChannelLabels),
                    ["ChannelThreshold"] = new JArray(300, 500, 1000, 3000, 5000, 10000),
                    ["PwdChannel"] = 1, ["PwdEnable"] = false, ["PwdValue"] = 0,
                },
            };
            settings = new JObject
            {
                ["instrumentName"] = Name,
                ["dateTimeParam"] = new JObject { ["timeZone"] = 0, ["daylightSavingTime"] = false, ["dateFormat"] = "yyyy-MM-dd", ["timeFormat"] = "HH:mm:ss" },
                ["zeroCountParam"] = new JObject { ["timer"] = 0, ["delayTimer"] = 0 },
                ["timeoutParam"] = new JObject { ["timer"] = 0 },
                ["authenticationParam"] = new JObject { ["enableUsers"] = false },
            };

            var locations = Enumerable.Range(1, 5).Select(n => new JObject
            {
                ["id"] = n, ["locationNumber"] = n, ["name"] = "Location " + n, ["type"] = "Cleanroom", ["roomNumber"] = n <= 3 ? 1 : 2,
            }).ToList();
            items["location"] = locations;
            items["user"] = new List<JObject>
            {
                User(1, "admin", "admin", 3), User(2, "power", "power", 2), User(3, "operator", "operator", 1),
            };

            if (Generation == 1)
            {
                items["recipe"] = Enumerable.Range(0, 3).Select(n => new JObject
                {
                    ["id"] = n, ["recipeNumber"] = n, ["name"] = n == 0 ? "Default" : "Recipe " + n,
                    ["sampleParam"] = SampleParam(sampleTime),
                    ["particleParam"] = MergeInto(new JObject { ["channelMax"] = ChannelLabels.Length, ["channelEnable"] = Repeat(true) }, AlarmParam()),
                    ["roomParam"] = new JObject
                    {
                        ["area"] = 20.0, ["areaUnits"] = "m2", ["classOrGrade"] = "7", ["airflow"] = "non-unidirectional",
                        ["roomStatus"] = "at-rest", ["roomType"] = "ISO 14644-1",
                    },
                    ["locations"] = new JArray(1, 2, 3),
                }).ToList();
                // Room 0 is the unit's own "No room" (see Find): not in its list of rooms, so no upload drops it.
                items["room"] = Enumerable.Range(1, 2).Select(n => new JObject
                {
                    ["Id"] = n, ["RoomNumber"] = n, ["Name"] = "Room " + n,
                    ["Locations"] = n == 1 ? new JArray(1, 2, 3) : new JArray(4, 5),
                    ["Recipes"] = n == 1 ? new JArray(0, 1, 2) : new JArray(),
                }).ToList();
                current = new JObject { ["recipe"] = 0, ["room"] = 0, ["location"] = 1, ["batch"] = "" };
            }
            else
            {
                items["preset"] = Enumerable.Range(0, 3).Select(n => new JObject
                {
                    ["id"] = n, ["presetNumber"] = n, ["name"] = n == 0 ? "Default" : "Preset " + n,
                    ["sampleParam"] = SampleParam(sampleTime),
                    ["channelParam"] = new JObject { ["channelMax"] = ChannelLabels.Length, ["channelEnable"] = Repeat(true) },
                    ["alarmParam"] = AlarmParam(),
                }).ToList();
                items["group"] = Enumerable.Range(0, 3).Select(n => new JObject
                {
                    ["id"] = n, ["groupNumber"] = n, ["name"] = n == 0 ? "Default" : "Group " + n,
                    ["locations"] = n == 0 ? new JArray(1, 2, 3, 4, 5) : n == 1 ? new JArray(1, 2, 3) : new JArray(4, 5),
                }).ToList();
                items["recipe"] = Enumerable.Range(0, 2).Select(n => new JObject
                {
                    ["id"] = n, ["recipeNumber"] = n, ["name"] = n == 0 ? "Default" : "Recipe " + n, ["repeatCount"] = 0,
                    ["steps"] = new JArray(new JObject { ["locationNumber"] = 1, ["presetNumber"] = 0 }, new JObject { ["locationNumber"] = 2, ["presetNumber"] = n }),
                }).ToList();
                userGroups = new JArray(Enumerable.Range(2, 2).Select(n => new JObject
                {
                    ["userGroupNumber"] = n, ["name"] = n == 2 ? "Supervisors" : "Operators",
                }));
                current = new JObject { ["preset"] = 0, ["location"] = 1, ["group"] = 0, ["batch"] = "", ["certification"] = null, ["recipe"] = null };
            }
        }

        private JObject User(int number, string name, string password, int level)
        {
            var user = new JObject
            {
                ["userNumber"] = number, ["userName"] = name, ["password"] = password, ["level"] = level,
                ["firstName"] = name, ["lastName"] = "", ["enabled"] = true,
                ["name"] = new JObject { ["first"] = name, ["last"] = "" }, ["locations"] = new JArray(1, 2, 3, 4, 5),
                ["accountType"] = "local", ["type"] = "factory",
            };
            if (Generation == 2)
                user["userGroup"] = new JArray(level);
            return user;
        }

        private static JObject MergeInto(JObject target, JObject source)
        {
            foreach (var property in source.Properties())
                target[property.Name] = property.Value.DeepClone();
            return target;
        }

        #endregion

        #region Helpers

        private JObject Find(string type, int number)
        {
            if (!items.TryGetValue(type, out var list)) return null;
            if (type == "room" && number == 0) return new JObject { ["Id"] = 0, ["RoomNumber"] = 0, ["Name"] = "No room", ["Locations"] = new JArray(), ["Recipes"] = new JArray() };
            return list.FirstOrDefault(i => (int?)i[KeyFields[type]] == number);
        }

        private JObject Current(string type)
        {
            var number = current[type];
            if (number == null || number.Type == JTokenType.Null) return null;
            if (number.Type == JTokenType.Object) return (JObject)number;
            return Find(type, (int)number);
        }

        private void Audit(string user, string action, string description)
        {
            auditTrail.Add(new JObject
            {
                ["id"] = auditTrail.Count + 1, ["timestamp"] = Now.UtcDateTime.ToString("o"),
                ["user"] = user ?? "", ["action"] = action, ["description"] = description,
            });
        }

        /// <summary>
        /// The parameters in force: the current recipe (1.x), or the current certification or preset (2.x).
        /// </summary>
        private JObject SamplingParameters()
        {
            if (Generation == 1) return Current("recipe");
            return Current("certification") ?? Current("preset");
        }

        public static Reply Ok(JToken data) => new Reply { Success = true, Data = data };
        public static Reply Error(string message) => new Reply { Success = false, Error = message };

        #endregion

        #region Read-outs

        public JObject Info()
        {
            lock (sync)
            {
                return new JObject
                {
                    ["Name"] = Name, ["ConnectionName"] = Name, ["ModelName"] = Model, ["SerialNumber"] = SerialNumber,
                    ["DataBufferDownload"] = true,
                    ["Firmware"] = new JObject { ["Mean"] = Firmware, ["Sib"] = "1.00.000", ["Power"] = "1.00.000" },
                    ["CurrentStatus"] = new JObject { ["RunningStatus"] = RunningState, ["UsersEnabled"] = UsersEnabled },
                    ["Port"] = Port.ToString(CultureInfo.InvariantCulture), ["DeviceIp"] = "127.0.0.1",
                };
            }
        }

        public JObject Status()
        {
            lock (sync)
            {
                var running = RunningState != "IDLE";
                var calDue = (DateTime)calibration["DueAt"] < DateTime.UtcNow;
                return new JObject
                {
                    ["time"] = Now.ToString("o"),
                    ["runningState"] = RunningState,
                    ["flowStatus"] = new JObject { ["flowRate"] = running ? 1.0 : 0.0 },
                    ["laserStatus"] = new JObject { ["laserPower"] = 95.0, ["laserCurrent"] = 60.0, ["laserSupply"] = 5.0 },
                    ["photoampStatus"] = new JObject { ["photoampSupply"] = 12.0, ["photoampBackground"] = 0.1, ["photoampHealth"] = 100.0 },
                    ["powerStatus"] = new JObject
                    {
                        ["acPresent"] = true, ["batteryCount"] = 1, ["batteryFuel"] = 100, ["batteryTimeToCharge"] = 0,
                        ["batteryTimeToDischarge"] = 480, ["batteryChargeCycles"] = 12, ["batteryTemperature"] = 25.0,
                    },
                    ["commStatus"] = new JObject
                    {
                        ["serial"] = new JObject { ["connected"] = false },
                        ["ethernet"] = new JObject { ["connected"] = true, ["ip"] = "127.0.0.1", ["subnet"] = "255.0.0.0", ["gateway"] = "127.0.0.1" },
                        ["wifi"] = new JObject { ["connected"] = false, ["ssid"] = "", ["signalStrength"] = 0, ["ip"] = "", ["subnet"] = "", ["gateway"] = "" },
                        ["usb"] = new JObject { ["connected"] = false, ["type"] = "" },
                        ["bluetooth"] = new JObject { ["connected"] = false },
                    },
                    ["linuxStatus"] = new JObject
                    {
                        ["cpuLoad"] = running ? 12.5 : 3.0, ["mem"] = 40.0, ["diskRemaining"] = 100.0 - 100.0 * buffer.Count / MaxBufferSize,
                        ["firmware"] = new JObject { ["main"] = Firmware, ["sib"] = "1.00.000", ["power"] = "1.00.000" },
                    },
                    ["instrumentStatus"] = new JObject
                    {
                        ["flowError"] = new JObject { ["all"] = false, ["badFlow"] = false, ["noFlow"] = false },
                        ["laserError"] = new JObject { ["all"] = false, ["laserCurrent"] = false, ["laserPower"] = false, ["laserSupply"] = false, ["laserLife"] = false },
                        ["photoampError"] = new JObject { ["all"] = false, ["photoampBackground"] = false, ["photoampSupply"] = false },
                        ["serviceError"] = new JObject { ["calDue"] = calDue },
                        ["instrumentError"] = new JObject { ["flowTempSensor"] = false },
                    },
                };
            }
        }

        private JObject CurrentSettings()
        {
            if (Generation == 1)
                return new JObject
                {
                    ["CurrentRecipe"] = Current("recipe"), ["CurrentRoom"] = Current("room"),
                    ["CurrentLocation"] = Current("location"), ["CurrentBatch"] = (string)current["batch"],
                };
            return new JObject
            {
                ["CurrentPreset"] = Current("preset"), ["CurrentLocation"] = Current("location"), ["CurrentGroup"] = Current("group"),
                ["CurrentBatch"] = (string)current["batch"], ["CurrentCertification"] = current["certification"]?.DeepClone(),
                ["CurrentRecipe"] = Current("recipe"), ["CurrentUserGroup"] = null,
            };
        }

        #endregion

        #region Commands

        /// <summary>
        /// Carries out one command for one connection.
        /// </summary>
        public Reply Handle(string command, JObject args, Session session)
        {
            Reply reply;
            var changed = false;
            lock (sync)
            {
                args = args ?? new JObject();
                switch (command)
                {
                    case "getInfo":
                        return Ok(Info());
                    case "getStatus":
                        return Ok(Status());
                    case "login":
                        reply = Login(args, session);
                        break;
                    case "logout":
                        Audit(session.User, "Logout", "User logged out");
                        session.User = null;
                        reply = Ok(true);
                        break;
                    case "getCalibration":
                        reply = Ok(calibration.DeepClone());
                        break;
                    case "getCurrentSettings":
                        reply = Ok(CurrentSettings());
                        break;
                    case "updateCurrentSettings":
                        reply = UpdateCurrentSettings(args["settings"] as JObject, session);
                        break;
                    case "getItem":
                        reply = GetItem((string)args["type"], (int?)args["number"] ?? 0, (bool?)args["includeDefault"] ?? false, (bool?)args["defaultItem"] ?? false);
                        break;
                    case "getItems":
                        reply = items.TryGetValue((string)args["type"] ?? "", out var all) ? Ok(new JArray(all.Select(i => i.DeepClone()))) : Error("Unknown item type.");
                        break;
                    case "updateItem":
                        reply = UpdateItem((string)args["type"], args["item"] as JObject, session);
                        break;
                    case "removeItem":
                        reply = RemoveItem((string)args["type"], (int?)args["number"] ?? -1, session);
                        break;
                    case "changeCurrent":
                        reply = ChangeCurrent((string)args["type"], args["value"], session);
                        changed = reply.Success;
                        break;
                    case "getConfig":
                        if ((bool?)args["exclusive"] == true)
                        {
                            if (configOwner != null && configOwner != session && !configOwner.Closed)
                                return Error("The configuration is being edited from another connection.");
                            configOwner = session;
                        }
                        reply = Ok(Config());
                        break;
                    case "updateConfig":
                        reply = UpdateConfig(args["config"] as JObject, session);
                        break;
                    case "getSettings":
                        reply = Ok(settings.DeepClone());
                        break;
                    case "updateSettings":
                        reply = UpdateSettings(args["settings"] as JObject, session);
                        break;
                    case "getSamples":
                        reply = GetSamples(args);
                        break;
                    case "getSampleCount":
                        var matching = Filter(args).ToList();
                        reply = Ok(new JObject { ["count"] = matching.Count, ["last"] = matching.LastOrDefault()?["timestamp"] });
                        break;
                    case "getLocationStats":
                        reply = Ok(LocationStats());
                        break;
                    case "getAuditTrail":
                        reply = GetAuditTrail(args);
                        break;
                    case "start":
                        reply = Start(session);
                        changed = reply.Success;
                        break;
                    case "stop":
                        reply = Stop(session?.User ?? "remote");
                        changed = reply.Success;
                        break;
                    case "setClock":
                        reply = SetClock((string)args["time"], session);
                        break;
                    case "setRemoteControl":
                        RemoteControl = (bool?)args["remote"] ?? false;
                        Audit(session.User, "Remote control", RemoteControl ? "Remote control enabled" : "Local control enabled");
                        reply = Ok(true);
                        break;
                    default:
                        reply = Error("Unknown command " + command + ".");
                        break;
                }
            }
            if (changed)
                StatusChanged?.Invoke();
            return reply;
        }

        private Reply Login(JObject args, Session session)
        {
            var name = (string)args["user"];
            var user = items["user"].FirstOrDefault(u => (string)u["userName"] == name && (bool?)u["enabled"] != false);
            if (user == null || (string)user["password"] != (string)args["password"])
            {
                Audit(name, "Login failed", "Wrong user name or password");
                return Ok(new JObject { ["success"] = false, ["user"] = null, ["message"] = "Invalid user name or password." });
            }
            session.User = name;
            Audit(name, "Login", "User logged in");
            return Ok(new JObject { ["success"] = true, ["user"] = user.DeepClone(), ["message"] = "" });
        }

        /// <summary>
        /// Item 0 of a collection is its default (template) item: it is only given when
        /// includeDefault is set; defaultItem falls back to it when the number is unknown.
        /// </summary>
        private Reply GetItem(string type, int number, bool includeDefault, bool defaultItem)
        {
            if (type == null || !items.ContainsKey(type)) return Error("Unknown item type.");
            var found = Find(type, number);
            if (found == null && defaultItem)
                found = Find(type, 0);
            if (found != null && (int)found[KeyFields[type]] == 0 && !includeDefault && type != "location" && type != "user")
                found = null;
            return found == null ? Error($"No {type} {number}.") : Ok(found.DeepClone());
        }

        private Reply UpdateItem(string type, JObject item, Session session)
        {
            if (type == null || !items.ContainsKey(type) || item == null) return Error("Unknown item type or no item.");
            if (RunningState != "IDLE") return Error("The instrument is sampling.");
            var number = (int?)item[KeyFields[type]];
            if (number == null) return Error($"The {type} has no {KeyFields[type]}.");
            var list = items[type];
            var index = list.FindIndex(i => (int?)i[KeyFields[type]] == number);
            var stored = (JObject)item.DeepClone();
            if (index >= 0) list[index] = stored; else list.Add(stored);
            // Items that are current are held by number, so they change with the stored copy.
            Audit(session.User, "Update " + type, $"{type} {number} {(index >= 0 ? "changed" : "added")}");
            return Ok(stored.DeepClone());
        }

        private Reply RemoveItem(string type, int number, Session session)
        {
            if (type == null || !items.ContainsKey(type)) return Error("Unknown item type.");
            if (number == 0 && type != "user") return Error($"The default {type} cannot be removed.");
            if (items[type].RemoveAll(i => (int?)i[KeyFields[type]] == number) == 0) return Error($"No {type} {number}.");
            if (current[type] != null && current[type].Type == JTokenType.Integer && (int)current[type] == number)
                current[type] = type == "location" ? (JToken)items["location"].Select(l => (int)l["locationNumber"]).DefaultIfEmpty(1).First() : 0;
            Audit(session.User, "Remove " + type, $"{type} {number} removed");
            return Ok(true);
        }

        private Reply ChangeCurrent(string type, JToken value, Session session)
        {
            if (type == "batch")
            {
                current["batch"] = (string)value ?? "";
                Audit(session.User, "Change batch", "Batch " + current["batch"]);
                return Ok(current["batch"]);
            }
            if (type == null || !items.ContainsKey(type) || !current.ContainsKey(type)) return Error("Unknown item type.");
            var number = value == null || value.Type == JTokenType.Null ? (int?)null : (int)value;
            if (number == null)
            {
                current[type] = null;
                return Ok(null);
            }
            var item = Find(type, number.Value);
            if (item == null) return Error($"No {type} {number}.");
            current[type] = number.Value;
            Audit(session.User, "Change " + type, $"Current {type} is {number}");
            return Ok(item.DeepClone());
        }

        private Reply UpdateCurrentSettings(JObject update, Session session)
        {
            if (Generation == 1 || update == null) return Error("Current settings cannot be written.");
            // Every selection named must exist; nothing changes unless all do.
            var wanted = new Dictionary<string, int?>();
            foreach (var pair in new[] { ("preset", "CurrentPreset", "presetNumber"), ("location", "CurrentLocation", "locationNumber"), ("group", "CurrentGroup", "groupNumber"), ("recipe", "CurrentRecipe", "recipeNumber") })
            {
                if (!update.ContainsKey(pair.Item2)) continue;
                var selected = update[pair.Item2] as JObject;
                var number = (int?)selected?[pair.Item3];
                if (selected != null && (number == null || Find(pair.Item1, number.Value) == null))
                    return Error($"No {pair.Item1} {number}.");
                wanted[pair.Item1] = number;
            }
            foreach (var pair in wanted)
                current[pair.Key] = pair.Value.HasValue ? (JToken)pair.Value.Value : null;
            if (update.ContainsKey("CurrentBatch")) current["batch"] = (string)update["CurrentBatch"] ?? "";
            if (update.ContainsKey("CurrentCertification")) current["certification"] = update["CurrentCertification"]?.Type == JTokenType.Object ? update["CurrentCertification"].DeepClone() : null;
            Audit(session.User, "Update current settings", string.Join(", ", wanted.Select(w => $"{w.Key} {w.Value?.ToString() ?? "none"}")));
            return Ok(new JObject { ["success"] = true, ["message"] = "", ["data"] = CurrentSettings() });
        }

        private JObject Config()
        {
            var config = new JObject
            {
                ["Locations"] = new JArray(items["location"].Select(i => i.DeepClone())),
                ["Recipes"] = new JArray(items["recipe"].Select(i => i.DeepClone())),
                ["Users"] = new JArray(items["user"].Select(i => i.DeepClone())),
                ["Settings"] = settings.DeepClone(),
            };
            if (Generation == 1)
            {
                config["Rooms"] = new JArray(items["room"].Select(i => i.DeepClone()));
                // What a configuration must match to be taken: the model, its channels and flow (l/min).
                config["Validation"] = new JObject
                {
                    ["channelLabels"] = new JArray(ChannelLabels), ["channelMax"] = ChannelLabels.Length, ["flowRate"] = 28.316, ["Model"] = Model,
                };
            }
            else
            {
                config["Presets"] = new JArray(items["preset"].Select(i => i.DeepClone()));
                config["Groups"] = new JArray(items["group"].Select(i => i.DeepClone()));
                config["UserGroups"] = userGroups.DeepClone();
            }
            return config;
        }

        /// <summary>
        /// Replaces each part the configuration carries; the answer says per part whether it was taken.
        /// </summary>
        private Reply UpdateConfig(JObject config, Session session)
        {
            if (config == null) return Error("No configuration.");
            if (configOwner != null && configOwner != session && !configOwner.Closed)
                return Error("The configuration is being edited from another connection.");
            if (RunningState != "IDLE") return Error("The instrument is sampling.");
            var results = new JObject();
            foreach (var part in new[] { ("Locations", "location"), ("Recipes", "recipe"), ("Rooms", "room"), ("Users", "user"), ("Presets", "preset"), ("Groups", "group") })
            {
                if (!(config[part.Item1] is JArray list) || !items.ContainsKey(part.Item2)) continue;
                var key = KeyFields[part.Item2];
                var valid = list.All(i => i is JObject o && o[key] != null) && list.Select(i => (int)i[key]).Distinct().Count() == list.Count;
                if (valid)
                    items[part.Item2] = list.Select(i => (JObject)i.DeepClone()).ToList();
                results[part.Item1] = valid;
            }
            if (config["Settings"] is JObject newSettings)
                results["Settings"] = UpdateSettings(newSettings, session).Success;
            if (config["UserGroups"] is JArray groups && Generation == 2)
            {
                userGroups = (JArray)groups.DeepClone();
                results["UserGroups"] = true;
            }
            Audit(session.User, "Update configuration", string.Join(", ", results.Properties().Select(p => p.Name + (((bool)p.Value) ? "" : " (refused)"))));
            return Ok(results);
        }

        private Reply UpdateSettings(JObject newSettings, Session session)
        {
            if (newSettings == null) return Error("No settings.");
            MergeInto(settings, newSettings);
            if (settings["instrumentName"] != null) Name = (string)settings["instrumentName"];
            Audit(session.User, "Update settings", string.Join(", ", newSettings.Properties().Select(p => p.Name)));
            return Ok(settings.DeepClone());
        }

        private IEnumerable<JObject> Filter(JObject args)
        {
            var start = ParseTime(args["start"]);
            var end = ParseTime(args["end"]);
            var locations = (args["locations"] as JArray)?.Select(l => (int)l).ToList();
            return buffer.Where(s =>
            {
                var time = DateTimeOffset.Parse((string)s["timestamp"], CultureInfo.InvariantCulture);
                return (start == null || time >= start) && (end == null || time <= end) &&
                       (locations == null || locations.Contains((int)s["location"]["locationNumber"]));
            });
        }

        private static DateTimeOffset? ParseTime(JToken value)
        {
            if (value == null || value.Type == JTokenType.Null) return null;
            return DateTimeOffset.Parse((string)value, CultureInfo.InvariantCulture);
        }

        private Reply GetSamples(JObject args)
        {
            var page = (int?)args["page"] ?? 1;
            var pageSize = (int?)args["pageSize"] ?? 1000;
            if (page < 1 || pageSize < 1) return Error("Pages are counted from 1 and hold at least one record.");
            return Ok(new JArray(Filter(args).Skip((page - 1) * pageSize).Take(pageSize).Select(s => s.DeepClone())));
        }

        private JArray LocationStats()
        {
            return new JArray(buffer.GroupBy(s => (int)s["location"]["locationNumber"]).OrderBy(g => g.Key).Select(g => new JObject
            {
                ["location"] = g.First()["location"].DeepClone(),
                ["group"] = g.Last()["group"]?.DeepClone(),
                ["recipe"] = g.Last()["recipe"]?.DeepClone(),
                ["count"] = g.Count(),
                ["firstRecord"] = g.First()["timestamp"],
                ["lastRecord"] = g.Last()["timestamp"],
            }));
        }

        private Reply GetAuditTrail(JObject args)
        {
            var start = ParseTime(args["start"]);
            var end = ParseTime(args["end"]);
            return Ok(new JArray(auditTrail.Where(a =>
            {
                var time = DateTimeOffset.Parse((string)a["timestamp"], CultureInfo.InvariantCulture);
                return (start == null || time >= start) && (end == null || time <= end);
            }).Select(a => a.DeepClone())));
        }

        private Reply Start(Session session)
        {
            if (UsersEnabled && session.User == null) return Error("Log in first.");
            if (RunningState != "IDLE") return Ok(true);
            var parameters = SamplingParameters();
            if (parameters == null) return Error("Nothing to sample with.");
            RunningState = "SAMPLING";
            cyclesDone = 0;
            var sampleParam = parameters["sampleParam"];
            nextSampleAt = DateTime.UtcNow.AddSeconds(Math.Max(1, (int?)sampleParam?["sampleTime"] ?? 60) + ((int?)sampleParam?["sampleDelay"] ?? 0));
            Audit(session.User, "Start", "Sampling started");
            return Ok(true);
        }

        private Reply Stop(string user)
        {
            if (RunningState == "IDLE") return Ok(true);
            RunningState = "IDLE";
            Audit(user, "Stop", "Sampling stopped");
            return Ok(true);
        }

        private Reply SetClock(string time, Session session)
        {
            if (!DateTimeOffset.TryParse(time, CultureInfo.InvariantCulture, DateTimeStyles.None, out var wanted))
                return Error("Unreadable time.");
            clockOffset = wanted - DateTimeOffset.Now;
            Audit(session.User, "Set clock", "Clock set to " + wanted.ToString("o"));
            return Ok(true);
        }

        #endregion

        #region Sampling

        /// <summary>
        /// Takes a sample when one is due; called several times a second.
        /// </summary>
        public void Tick()
        {
            JObject sample = null;
            var stopped = false;
            lock (sync)
            {
                if (RunningState == "IDLE" || DateTime.UtcNow < nextSampleAt) return;
                var parameters = SamplingParameters();
                if (parameters == null) return;
                sample = TakeSample(Now, parameters, Current("location"));
                var sampleParam = parameters["sampleParam"];
                nextSampleAt = DateTime.UtcNow.AddSeconds(Math.Max(1, (int?)sampleParam?["sampleTime"] ?? 60) + ((int?)sampleParam?["sampleHold"] ?? 0));
                var cycles = (int?)sampleParam?["sampleCycles"] ?? 0;
                if (cycles > 0 && ++cyclesDone >= cycles)
                {
                    Stop("system");
                    stopped = true;
                }
            }
            SampleTaken?.Invoke(sample);
            if (stopped) StatusChanged?.Invoke();
        }

        /// <summary>
        /// Fills the buffer with count samples, one sample time apart, ending now, spread over the
        /// first three locations.
        /// </summary>
        public void FillHistory(int count)
        {
            lock (sync)
            {
                var parameters = SamplingParameters();
                var sampleTime = Math.Max(1, (int?)parameters["sampleParam"]?["sampleTime"] ?? 60);
                for (var i = count; i >= 1; i--)
                    TakeSample(Now.AddSeconds(-i * sampleTime), parameters, Find("location", 1 + (i % 3)));
            }
        }

        private JObject TakeSample(DateTimeOffset time, JObject parameters, JObject location)
        {
            var channelMax = Generation == 1 ? (int)parameters["particleParam"]["channelMax"] : (int)parameters["channelParam"]["channelMax"];
            var alarms = Generation == 1 ? parameters["particleParam"] : parameters["alarmParam"];
            var enables = (Generation == 1 ? parameters["particleParam"]["channelEnable"] : parameters["channelParam"]["channelEnable"]).Select(e => (bool)e).ToList();

            // Cumulative counts: each larger size sees fewer particles.
            var counts = new long[channelMax];
            long running = 0;
            for (var i = channelMax - 1; i >= 0; i--)
            {
                running += random.Next(0, 40 * (channelMax - i));
                counts[i] = enables[i] ? running : 0;
            }
            bool Over(string enable, string threshold, Func<long, int, bool> test) =>
                Enumerable.Range(0, channelMax).Any(i => (bool)alarms[enable][i] && test(counts[i], (int)alarms[threshold][i]));
            var alarm = Over("alarmHighEnable", "alarmHighThreshold", (c, t) => c > t) || Over("alarmLowEnable", "alarmLowThreshold", (c, t) => c < t);
            var warning = Over("warningHighEnable", "warningHighThreshold", (c, t) => c > t) || Over("warningLowEnable", "warningLowThreshold", (c, t) => c < t);

            var sample = new JObject
            {
                ["timestamp"] = time.UtcDateTime.ToString("o"),
                ["location"] = location?.DeepClone(),
                ["batch"] = (string)current["batch"],
                ["channelLabels"] = new JArray(ChannelLabels.Take(channelMax)),
                ["channelData"] = new JArray(counts),
                ["analogLabels"] = new JArray(AnalogLabels),
                ["analogData"] = new JArray(Math.Round(20 + random.NextDouble() * 2, 1), Math.Round(40 + random.NextDouble() * 5, 1)),
                ["validAnalogs"] = new JArray(true, true),
                ["recordStatus"] = new JObject { ["flow"] = false, ["laser"] = false, ["service"] = false, ["alarm"] = alarm, ["warning"] = warning },
            };
            if (Generation == 1)
            {
                sample["recipe"] = parameters.DeepClone();
                sample["room"] = Current("room")?.DeepClone();
            }
            else
            {
                var certification = Current("certification");
                sample["preset"] = certification == null ? parameters.DeepClone() : null;
                sample["certification"] = certification?.DeepClone();
                sample["group"] = Current("group")?.DeepClone();
                sample["recipe"] = Current("recipe")?.DeepClone();
            }
            buffer.Add(sample);
            if (buffer.Count > MaxBufferSize) buffer.RemoveAt(0);
            return sample;
        }

        #endregion
    }

    public class Reply
    {
        public bool Success { get; set; }
        public JToken Data { get; set; }
        public string Error { get; set; }
    }

    /// <summary>
    /// One websocket connection: who is logged in on it.
    /// </summary>
    public class Session
    {
        public string User { get; set; }
        public bool Closed { get; set; }
    }
}
