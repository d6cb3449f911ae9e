using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.DirectoryServices.ActiveDirectory;
using System.Linq;
using System.Threading.Tasks;

namespace QuaveTix.Authentication
{
    public static class ActiveDirectoryHelper
    {
        private static bool isActiveDirectoryGroupsBeingQueried = false;
        private static ObservableCollection<ActiveDirectoryGroupSummary> _availableActiveDirectoryGroups = new ObservableCollection<ActiveDirectoryGroupSummary>();

        /// <summary>
        /// Raised when calling Query_AllGroups. Returns a list of ActiveDirectoryGroupSummary and is raised after the Active Directory querying is completed.
        /// </summary>
        public static event EventHandler<ActiveDirectoryGroupSummaryQueryCompletedEventArgs> ActiveDirectoryGroupSummaryQueryCompleted;

        /// <summary>
        /// Checks to see whether the given username/passwords match what is on the Active Directory. 
        /// If the username is a valid user and the password is correct, then true is returned. otherwise, false.
        /// </summary>
        /// <param name="domainName"></param>
        /// <param name="useSsl"></param>
        /// <param name="username"></param>
        /// <param name="clearTextPassword"></param>
        /// <returns></returns>
        public static bool IsValidCredentials(string domainName, bool useSsl, string username, string clearTextPassword)
        {
            try
            {
                // Port 636 is the LDAP-over-SSL port. Without SSL the default LDAP port is used.
                using (DirectoryEntry entry = new DirectoryEntry("LDAP://" + domainName + (useSsl ? ":636" : string.Empty), username, clearTextPassword))
                {
                    // Reading NativeObject forces the bind, so bad credentials or an unreachable
                    // server throw here and become false.
                    return entry.NativeObject != null;
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Find out the current computer's Active Directory domain.
        /// If the current computer isn't part of the Active Directory, then nothing is returned.
        /// </summary>
        /// <returns></returns>
        public static string GetComputerDomainName()
        {
            try
            {
                // Throws when the computer is not joined to a domain. Null is returned then.
                return Domain.GetComputerDomain().Name;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the domain context that is used when querying the Active Directory.
        /// </summary>
        /// <param name="domainName"></param>
        /// <param name="useSsl"></param>
        /// <param name="username"></param>
        /// <param name="clearTextPassword"></param>
        /// <returns></returns>
        public static PrincipalContext GetDomainContext(string domainName = null, bool useSsl = false, string username = null, string clearTextPassword = null)
        {
            ContextOptions contextOptions = ContextOptions.Negotiate;

            if (useSsl)
            {
                contextOptions |= ContextOptions.SecureSocketLayer;
            }

            // With no domain given it falls back to the computer's domain. That can still be null,
            // and PrincipalContext then picks a domain itself.
            if (domainName is null)
            {
                domainName = GetComputerDomainName();
            }

            // The default credentials are used only when both username and password are null. If
            // just one is null, an explicit, partly null pair is passed.
            if (username is null && clearTextPassword is null)
            {
                return new PrincipalContext(ContextType.Domain,
                    name: domainName,
                    container: default,
                    options: contextOptions);
            }
            else
            {
                return new PrincipalContext(ContextType.Domain,
                    name: domainName,
                    container: default,
                    options: contextOptions,
                    userName: username,
                    password: clearTextPassword);
            }
        }

        /// <summary>
        /// Queries Active Directory to query all users.
        /// Returns a list of UserPrincipal.
        /// </summary>
        /// <param name="domainContext"></param>
        /// <returns></returns>
        public static IList<UserPrincipal> QueryAllUsers(PrincipalContext domainContext)
        {
            using (var userPrincipalFilter = new UserPrincipal(domainContext))
            using (var searcher = new PrincipalSearcher(userPrincipalFilter))
            {
                // The list is materialised before the searcher is disposed. The returned
                // principals still belong to domainContext, which the caller keeps alive.
                return searcher.FindAll().Cast<UserPrincipal>().ToList();
            }
        }

        /// <summary>
        /// Queries the Active Directory for a User. Gets the UserPrincipal and the list of groups the user is a part of.
        /// </summary>
        /// <param name="domainName"></param>
        /// <param name="useSsl"></param>
        /// <param name="username"></param>
        /// <param name="clearTextPassword"></param>
        /// <returns></returns>
        public static (UserPrincipal user, List<string> groups) QueryUser(string domainName, bool useSsl, string username, string clearTextPassword)
        {
            try
            {
                // The context is left open: the returned user still loads its properties through it (user.Context).
                var context = GetDomainContext(domainName, useSsl, username, clearTextPassword);
                using (var userPrincipalFilter = new UserPrincipal(context))
                using (var searcher = new PrincipalSearcher(userPrincipalFilter))
                {
                    // The login name serves both as the bind account and as the sAMAccountName
                    // searched for, so the account looks itself up.
                    searcher.QueryFilter.SamAccountName = username;

                    var user = (UserPrincipal)searcher.FindOne();

                    // (null, null) means no such user or any failure, including bad credentials,
                    // because the catch below swallows all exceptions.
                    return user is null ? (null, null) : (user, user.GetGroups().Cast<GroupPrincipal>().Select(group => group.Name).ToList());
                }
            }
            catch
            {
                return (null, null);
            }
        }

        /// <summary>
        /// Queries Active Directory to find the user that matches the given username.
        /// If the current domain context is not part of the user's active directory, then null is returned instead.
        /// </summary>
        /// <param name="domainContext"></param>
        /// <param name="username"></param>
        /// <returns></returns>
        public static UserPrincipal QueryUser(PrincipalContext domainContext, string username)
        {
            using (var userPrincipalFilter = new UserPrincipal(domainContext))
            using (var searcher = new PrincipalSearcher(userPrincipalFilter))
            {
                searcher.QueryFilter.SamAccountName = username;

                // Returns null when no account matches. Exceptions are not caught here.
                return (UserPrincipal)searcher.FindOne();
            }
        }

        /// <summary>
        /// Query Active Directory for all the groups and its members.
        /// Returns a List of tuples containing a group and its list of members.
        /// </summary>
        /// <param name="domainContext"></param>
        /// <returns></returns>
        public static IList<(GroupPrincipal group, List<Principal> principalMembers)> QueryAllGroups(PrincipalContext domainContext)
        {
            using (var groupPrincipal = new GroupPrincipal(domainContext))
            using (var searcher = new PrincipalSearcher(groupPrincipal))
            {
                return searcher
                    .FindAll()
                    .Cast<GroupPrincipal>()
                    .Select(group => (group, group.GetMembers().ToList()))
                    .ToList();
            }
        }

        /// <summary>
        /// Queries for all Active Directory Groups. Raises ActiveDirectoryGroupSummaryQueryCompleted when AD has returned all its groups.
        /// </summary>
        /// <param name="domainName"></param>
        /// <param name="useSsl"></param>
        /// <param name="username"></param>
        /// <param name="clearTextPassword"></param>
        /// <param name="forceRefresh"></param>
        public static void QueryAllGroups(string domainName = null, bool useSsl = false, string username = null, string clearTextPassword = null, bool forceRefresh = false)
        {
            // A query already running makes this call a no-op. That call gets no completion event
            // and relies on the running query's event.
            if (isActiveDirectoryGroupsBeingQueried)
            {
                return;
            }
            else if (_availableActiveDirectoryGroups.Any() && !forceRefresh)
            {
                // Cached groups are reported at once, raised on the caller's thread.
                ActiveDirectoryGroupSummaryQueryCompleted?.Invoke(
                    null,
                    new ActiveDirectoryGroupSummaryQueryCompletedEventArgs()
                    {
                        ActiveDirectoryGroupSummaries = _availableActiveDirectoryGroups
                    });

                return;
            }

            // The flag is a plain static bool with no locking. Two threads calling at the same
            // moment can both start a query.
            isActiveDirectoryGroupsBeingQueried = true;

            // Run in Task so all the blocking code do not freeze the UI.
            Task.Run(() =>
            {
                try
                {
                    using (var context = GetDomainContext(domainName, useSsl, username, clearTextPassword))
                    {
                        // The collection is replaced, not updated. Anyone holding the old instance
                        // will not see new groups.
                        _availableActiveDirectoryGroups = new ObservableCollection<ActiveDirectoryGroupSummary>(
                            QueryAllGroups(context)
                            .Select(group => new ActiveDirectoryGroupSummary
                            {
                                Name = group.group.Name,
                                UserCount = group.principalMembers.Count
                            })
                        );
                    }
                }
                catch
                {
                    // A failed query keeps the previously cached groups, and the event below still fires.
                }
                finally
                {
                    // The finally clears the busy flag even on failure, and the completion event
                    // is raised afterwards in every case.
                    isActiveDirectoryGroupsBeingQueried = false;
                }

                // Raised on a thread-pool thread. WPF handlers must marshal to the UI thread
                // before touching bound collections.
                ActiveDirectoryGroupSummaryQueryCompleted?.Invoke(
                    null,
                    new ActiveDirectoryGroupSummaryQueryCompletedEventArgs()
                    {
                        ActiveDirectoryGroupSummaries = _availableActiveDirectoryGroups
                    });
            });
        }

        /// <summary>
        /// Queries for an Active Directory group and returns its metadata.
        /// </summary>
        /// <param name="groupName"></param>
        /// <param name="domainContext"></param>
        /// <returns></returns>
        public static ActiveDirectoryGroupSummary QueryGroup(string groupName, PrincipalContext domainContext = null)
        {
            // A context is disposed here only if it was created here. A caller-supplied context
            // stays open.
            var disposeContext = domainContext is null;

            try
            {
                if (disposeContext)
                {
                    domainContext = GetDomainContext();
                }

                using (var groupFilter = new GroupPrincipal(domainContext))
                using (var searcher = new PrincipalSearcher(groupFilter))
                {
                    searcher.QueryFilter.Name = groupName;

                    var group = (GroupPrincipal)searcher.FindOne();

                    // Null means no group with that name, or any failure.
                    return group is null ? null : new ActiveDirectoryGroupSummary
                    {
                        Name = group.Name,
                        UserCount = group.GetMembers().Count()
                    };
                }
            }
            catch
            {
                return null;
            }
            finally
            {
                if (disposeContext)
                {
                    domainContext?.Dispose();
                }
            }
        }
    }

    /// <summary>
    /// A class that contains what is needed to display a summary of
    /// a Windows Active Directory Group.
    /// </summary>
    public class ActiveDirectoryGroupSummary
    {
        public string Name { get; set; }
        public int UserCount { get; set; }
    }

    /// <summary>
    /// EventArgs containing list of ActiveDirectoryGroupSummary returned after querying Windows Active Directory for all groups.
    /// </summary>
    public class ActiveDirectoryGroupSummaryQueryCompletedEventArgs : EventArgs
    {
        public ObservableCollection<ActiveDirectoryGroupSummary> ActiveDirectoryGroupSummaries { get; set; }
    }
}
