/*
 * Serves one client over a WebSocket. Run reads each text message, which may span several frames,
 * parses it as a command, and passes its type and data to HandleClientRequest; the result goes
 * back in the same command object. HandleClientRequest first checks the stored session token
 * through IsAuthorized and turns away most commands until that token is valid. It then parses the
 * command's options into a typed class and calls the express wrapper, the user service or the
 * configuration service. Login, Logout and RefreshToken replace the stored token, and Login also
 * keeps its last result and a failure time so the attempt count carries between calls. All output,
 * whether a reply or an asynchronous logout notice from IsAuthorized, goes through send, which
 * writes camel-case JSON and holds a lock so only one send runs on the socket at a time.
 */
using System;
using System.Net.WebSockets;
using System.Text;
using System.Threading.Tasks;
using System.Threading;
using Newtonsoft.Json;
using DortaTra.WebServer.ExpressWrapper;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Authentication;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.Services.User;

namespace DortaTra.WebServer.WebSockets
{
    /// <summary>
    /// Handles commands received from a websocket for a particular client
    /// </summary>
    class WebSocketClient
    {
        /// <summary>
        /// Services given to the constructor: userService checks tokens and handles login, logout
        /// and user lookup, configService supplies the system configuration, and cipherService
        /// reads a token's payload in IsAuthorized.
        /// </summary>
        protected IUserService userService;
        protected IConfigurationService configService;
        protected ICipherService cipherService;
        
        /// <summary>
        /// Session token for this connection, null until a Login, Logout or RefreshToken result
        /// sets it. IsAuthorized tests it at the start of every request and may replace it with the
        /// token from a forced logout.
        /// </summary>
        protected string userToken;
        /// <summary>
        /// Last Login result for this connection. Its Attempt count is passed into the next Login,
        /// so the user service can count attempts across calls.
        /// </summary>
        protected LorledorAuthorizationResult previousAuthResult;
        /// <summary>
        /// Time of the last Login that ended with TooManyAttempts, or null after any other outcome.
        /// It is set in the same step as previousAuthResult, so that field is always set whenever
        /// this one is.
        /// </summary>
        protected DateTime? lastFailedLogin;

        private readonly ExpressWrapper.ExpressWrapper expressWrapper;
        private readonly JsonSerializerSettings serializerSettings;
        private readonly WebSocket webSocket;
        // A WebSocket takes one send at a time; the reply, the logout notice and broadcasts share it.
        private readonly SemaphoreSlim sendLock = new SemaphoreSlim(1, 1);

        /// <summary>
        /// Keeps the socket and services for the life of the connection. The camel-case settings
        /// built here are used both to read commands in Run and to write every outgoing message in
        /// encodeMessage.
        /// </summary>
        public WebSocketClient(
            WebSocket webSocket,
            ExpressWrapper.ExpressWrapper expressWrapper,
            IUserService userService,
            IConfigurationService configService,
            ICipherService cipherService)
        {
            this.webSocket = webSocket;
            this.expressWrapper = expressWrapper;
            this.userService = userService;
            this.configService = configService;
            this.cipherService = cipherService;
            this.serializerSettings = new JsonSerializerSettings
            {
                ContractResolver = new Newtonsoft.Json.Serialization.CamelCasePropertyNamesContractResolver()
            };
        }

        /// <summary>
        /// Runs one command and returns the object that becomes the reply's Data. Cases that catch
        /// their own exceptions return an object with an Error string. Cases without a try, and the
        /// unknown-type default, let the exception reach Run, which clears Data and sets the
        /// message's Error field instead.
        /// </summary>
        public object HandleClientRequest(LorledorCommands messageType, object options)
        {
            object result = null;
            // IsAuthorized is the first operand, so it runs for every request, including the five
            // commands allowed without a valid token. Any forced logout and broadcast it performs
            // happens before the command is handled.
            if(!this.IsAuthorized() && 
                messageType != LorledorCommands.Login && 
                messageType != LorledorCommands.Logout &&
                messageType != LorledorCommands.GetSystemConfig &&
                messageType != LorledorCommands.ChangePassword &&
                messageType != LorledorCommands.GetSystemStatus)
            {
                // The refusal is returned as Data rather than thrown, so the reply keeps its
                // command type and carries this error object with an empty stack.
                result = new {
                    Error = new LorledorMessageError("Connection is not authorized.")
                    {
                        Name = "Unauthorized connection.",
                        Stack = ""
                    }
                };
                return result;
            }
            switch (messageType)
            {
                case LorledorCommands.AckAlarms:
                    try
                    {
                        // options holds whatever the command message's Data was parsed into. Its
                        // ToString text is parsed a second time into the typed options class, and
                        // a malformed shape lands in the catch below.
                        LorledorAcknowledgementOptions ackOptions = JsonConvert.DeserializeObject<LorledorAcknowledgementOptions> (((dynamic)options).ToString());
                        result = expressWrapper.AckAlarms(ackOptions.AlarmIdList, ackOptions.Message, ackOptions.Username, ackOptions.Password);
                    }
                    catch (Exception ex)
                    {
                        result = new {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.ChangePassword:
                    try
                    {
                        LorledorUserLoginOptions user = JsonConvert.DeserializeObject<LorledorUserLoginOptions>(((dynamic)options).ToString());
                        result = expressWrapper.ChangePassword(user.Username, user.Password, user.NewPassword, user.NewPassword2);
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.GetAckMessages:
                    // not paged
                    try
                    {
                        result = expressWrapper.GetAcknowledgementMessages();
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.GetDataPoints:
                    {
                        // There is no try here, so a parse failure or wrapper exception goes up to
                        // Run and comes back in the message's Error field, not inside Data.
                        LorledorFilterDataPointOptions locationOptions = JsonConvert.DeserializeObject<LorledorFilterDataPointOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetDataPoints(locationOptions.Page, locationOptions.PageSize, locationOptions.Locations, locationOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetDataPointCount:
                    {
                        LorledorFilterDataPointOptions locationOptions = JsonConvert.DeserializeObject<LorledorFilterDataPointOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetDataPointCount(locationOptions.Locations, locationOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetAlarmFilters:
                    result = expressWrapper.GetAlarmFilters();
                    break;
                case LorledorCommands.GetAlarmLog:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAlarmLog(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Page, alarmOptions.PageSize, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetAlarmLogCount:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAlarmLogCount(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetAlarmReportCount:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAlarmReportCount(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetAlarmReportData:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAlarmReportData(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetConformanceReportAllowed:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetConformanceReportAllowed(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetUnAckAlarms:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAllUnAckAlarms(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Page, alarmOptions.PageSize, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetUnAckAlarmCount:
                    {
                        LorledorFilterAlarmOptions alarmOptions = JsonConvert.DeserializeObject<LorledorFilterAlarmOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetAllUnAckAlarmCount(alarmOptions.StartDate, alarmOptions.EndDate, alarmOptions.Locations, alarmOptions.DataTypes);
                        break;
                    }
                case LorledorCommands.GetEventLog:
                    {
                        LorledorFilterEventOptions eventOptions = JsonConvert.DeserializeObject<LorledorFilterEventOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetEventLog(eventOptions.StartDate, eventOptions.EndDate, eventOptions.Page, eventOptions.PageSize, eventOptions.EventTypes, eventOptions.Users);
                        break;
                    }
                case LorledorCommands.GetEventLogCount:
                    {
                        LorledorFilterEventOptions eventOptions = JsonConvert.DeserializeObject<LorledorFilterEventOptions> (((dynamic)options).ToString());
                        result = expressWrapper.GetEventLogCount(eventOptions.StartDate, eventOptions.EndDate, eventOptions.EventTypes, eventOptions.Users);
                        break;
                    }
                case LorledorCommands.GetEventLogTypes:
                    result = expressWrapper.GetEventLogTypes();
                    break;
                case LorledorCommands.GetEventLogUsers:
                    result = expressWrapper.GetEventLogUsers();
                    break;
                case LorledorCommands.GetSystemConfig:
                    // Allowed before login by the check above, as is GetSystemStatus.
                    result = configService.GetSystemConfiguration();
                    break;
                case LorledorCommands.GetSystemStatus:
                    result = expressWrapper.GetSystemStatus();
                    break;
                case LorledorCommands.GetUsers:
                    try
                    {
                        LorledorFilterUserOptions userOptions = JsonConvert.DeserializeObject<LorledorFilterUserOptions> (((dynamic)options).ToString());
                        // A parse failure here is reported inside Data as an Error string, unlike
                        // the filter commands above, which report it in the message's Error field.
                        result = userService.FindUsers(userOptions.Username, userOptions.PartialMatch, userOptions.Page, userOptions.PageSize, userOptions.DescOrder);
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.GetUsersCount:
                    try
                    {
                        LorledorFilterUserOptions userOptions = JsonConvert.DeserializeObject<LorledorFilterUserOptions> (((dynamic)options).ToString());
                        result = userService.CountUsers(userOptions.Username, userOptions.PartialMatch);
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.GetHistoricData:
                    try
                    {
                        LorledorHistoricDataOptions historicOptions = JsonConvert.DeserializeObject<LorledorHistoricDataOptions> (((dynamic)options).ToString());
                        // Records and Count come from two wrapper calls over the same id and time
                        // range. Only Records is paged, so Count gives the total. With no Page
                        // object, paging defaults to skip 0 and take 1000, so the call becomes
                        // GetRecords(id, start, end, 0, 1000).
                        result = new LorledorHistoricDataResult()
                        {
                            Records = expressWrapper.GetRecords(historicOptions.Id, historicOptions.StartDateTime, historicOptions.EndDateTime, (historicOptions.Page?.Skip ?? 0), (historicOptions.Page?.Take ?? 1000)),
                            Count = expressWrapper.CountRecords(historicOptions.Id, historicOptions.StartDateTime, historicOptions.EndDateTime)
                        };
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = ex.Message
                        };
                    }
                    break;
                case LorledorCommands.Login:
                    try
                    {
                        // After a TooManyAttempts result, the attempt count is reset once more
                        // than 120 seconds have passed. For example, with a lockout at t = 0, a
                        // new Login at t = 60 still sends the old Attempt; at t = 121 the
                        // difference is 121 > 120, so 0 is sent.
                        if(this.lastFailedLogin != null)
                        {
                            var diff = DateTime.Now.Subtract(this.lastFailedLogin.Value);
                            if( diff.TotalSeconds > 120)
                            {
                                this.previousAuthResult.Attempt = 0;
                            }
                        }
                        LorledorUserLoginOptions user = JsonConvert.DeserializeObject<LorledorUserLoginOptions>(((dynamic)options).ToString());
										    // The attempt count from the previous result, or 0 on
										    // the first Login, lets the user service track
										    // repeated failures. The token from options is passed
										    // along with the credentials.
										    var loginResult = this.userService.Login(user.Username, user.Password, user.token, this.previousAuthResult?.Attempt ?? 0);
                        // The stored token is replaced with whatever the result carries, even on
                        // failure, so a failed Login also changes what IsAuthorized checks next.
                        this.userToken = loginResult.Token;
                        previousAuthResult = loginResult;
                        // Any result other than TooManyAttempts clears the lockout time, so the
                        // 120-second reset above applies only right after a lockout.
                        this.lastFailedLogin = loginResult.ErrorCode == LorledorAuthorizationErrorCode.TooManyAttempts ? (DateTime?)DateTime.Now : null;
					                  result = loginResult;
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = new LorledorMessageError(ex.Message)
                            {
                                Stack = ex.StackTrace
                            }
                        };
                    }
                    break;
                case LorledorCommands.Logout:
                    try
                    {
                        LorledorUser user = null;
                        try
                        {
                            // When options is missing or does not parse, user stays null and
                            // Logout is still called with null.
                            user = JsonConvert.DeserializeObject<LorledorUser>(((dynamic)options).ToString());
                        } catch(Exception)
                        {
                            // it's ok if no params were sent
                        }
                        var logoutResult = this.userService.Logout(user);
                        // The token from the logout result replaces the session token, so later
                        // requests are checked against it.
                        this.userToken = logoutResult.Token;
                        result = logoutResult;
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = new LorledorMessageError(ex.Message)
                            {
                                Stack = ex.StackTrace
                            }
                        };
                    }
                    break;
                // Not in the list of commands allowed without authorization, so it runs only while
                // the current token is still valid.
                case LorledorCommands.RefreshToken:
                    try
                    {
                        LorledorUserLoginOptions user = JsonConvert.DeserializeObject<LorledorUserLoginOptions>(((dynamic)options).ToString());
                        // Calls Login with only the token from options and an attempt count of 0.
                        // It leaves previousAuthResult and the lockout time untouched.
                        var loginResult = this.userService.Login(null, null, user.token, 0);
                        this.userToken = loginResult.Token;
                        result = loginResult;
                    }
                    catch (Exception ex)
                    {
                        result = new
                        {
                            Error = new LorledorMessageError(ex.Message)
                            {
                                Stack = ex.StackTrace
                            }
                        };
                    }
                    break;
                default:
                    // Run catches this and returns the message with empty Data and this text as
                    // Error.
                    throw new Exception("Unknown Request");
            }
            return result;
        }

        /// <summary>
        /// Returns the user service's verdict on the stored token. When a non-empty token fails the
        /// check, it also logs the token's user out, stores the token from that logout, and queues
        /// an AuthorizationUpdate broadcast carrying the logout result.
        /// </summary>
        public bool IsAuthorized()
        {
            var isAuthorized = this.userService.TokenIsValid(userToken);

				    // If the token is not valid, logout the user
				    if (!isAuthorized && !string.IsNullOrEmpty(userToken))
				    {
                // get the token info
                var tokenPayload = this.cipherService.GetTokenPayload(userToken, false);
						    // A null payload gives a null user, and Logout is still called with
						    // it.
						    var currentUser = tokenPayload != null ? this.userService.FindUser(tokenPayload.Id) : null;
						    var authResult = this.userService.Logout(currentUser);
						    this.userToken = authResult.Token;

                // notify clients of logout
                Task.Factory.StartNew<Task>(async () =>
                {
                    // The StartNew task is not awaited, so IsAuthorized returns at once. The
                    // broadcast may go out before or after the reply to the current request, and
                    // sendLock keeps the two from overlapping on the socket.
                    var message = new LorledorBroadcastMessage
                    {
                        Data = authResult,
                        Type = LorledorBroadcasts.AuthorizationUpdate
                    };
                    // SendMessage returns false instead of throwing if the socket is not Open or
                    // the send fails.
                    await this.SendMessage(message);
                });
            }

            return isAuthorized;
        }

        /// <summary>
        /// Receive loop for the connection. Each pass reads, handles and answers one full message,
        /// and the method returns true once the socket state is no longer Open.
        /// </summary>
        public async Task<bool> Run()
        {
            while (webSocket.State == WebSocketState.Open)
            {
                var token = CancellationToken.None;
                // A new 4096-byte buffer is allocated for every message; the frames of a longer
                // message are read into it in turn until EndOfMessage.
                var buffer = new ArraySegment<Byte>(new Byte[4096]);
                // With CancellationToken.None, the receive waits until data or a close arrives.
                var received = await webSocket.ReceiveAsync(buffer, token);
                var messageBytes = new System.IO.MemoryStream();
                // Only received.Count bytes are copied, because the buffer is reused and its tail
                // may hold bytes from an earlier frame.
                messageBytes.Write(buffer.Array, buffer.Offset, received.Count);
                while (!received.EndOfMessage)
                {
                    received = await webSocket.ReceiveAsync(buffer, token);
                    messageBytes.Write(buffer.Array, buffer.Offset, received.Count);
                }
                // The type of the final frame decides the branch. Binary and Close messages are
                // read and dropped, and after a Close the socket leaves the Open state, so the
                // while test ends the loop.
                switch (received.MessageType)
                {
                    case WebSocketMessageType.Text:
                        var request = Encoding.UTF8.GetString(messageBytes.ToArray());

                        // Property names are matched with the camel-case settings. Type selects
                        // the command and Data carries its options.
                        var cmdJson = JsonConvert.DeserializeObject<LorledorCommandMessage>(request, serializerSettings);
                        try
                        {
                          // The reply reuses the request object, so it keeps the same Type and its
                          // other parsed fields, with Data replaced by the result.
                          cmdJson.Data = this.HandleClientRequest(cmdJson.Type, cmdJson.Data);
                        }
                        catch (Exception ex)
                        {
                            // On an exception, Data is cleared and the message text goes into
                            // Error, so the client still gets a reply for this command.
                            cmdJson.Data = string.Empty;
                            cmdJson.Error = ex.Message;
                        }
                        // Goes through send, so the reply waits for any broadcast already holding
                        // the lock.
                        await send(cmdJson, received.MessageType, token);
                        break;

                    default:
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Sends a message outside the request loop, such as the logout broadcast. It returns true
        /// only if the socket was Open and the send completed, and false if the socket was not Open
        /// or the send threw.
        /// </summary>
        public async Task<bool> SendMessage(Object message)
        {
            try
            {
                if (webSocket.State == WebSocketState.Open)
                {
                    await send(message, WebSocketMessageType.Text, CancellationToken.None);
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Sends one whole message; the lock keeps a second send off the socket until it is done.
        /// </summary>
        private async Task send(Object message, WebSocketMessageType messageType, CancellationToken token)
        {
            await sendLock.WaitAsync();
            try
            {
                // The whole JSON text goes out as a single message with endOfMessage true, so the
                // client receives it as one complete message.
                await webSocket.SendAsync(encodeMessage(message), messageType, true, token);
            }
            finally
            {
                // Released in finally, so a failed send does not leave the lock held and block
                // every later send.
                sendLock.Release();
            }
        }

        /// <summary>
        /// Turns a message into UTF-8 JSON bytes. The camel-case resolver writes property names
        /// with a lower-case first letter, so Error becomes error and Stack becomes stack, for
        /// anonymous objects too.
        /// </summary>
        private ArraySegment<Byte> encodeMessage(Object message)
        {
            var data = JsonConvert.SerializeObject(message, serializerSettings);
            return new ArraySegment<Byte>(Encoding.UTF8.GetBytes(data));
        }
    }
}
