using System;

namespace QuaveTix.Annotations
{
    /// <summary>
    /// Indicates that a delegate parameter is invoked during method execution and not saved for further usage.
    /// Example of method with delegate parameter marked as instant handle:
    /// <code>
    /// public T InstantlyExecutedMethod&lt;T&gt;([InstantHandle] Func&lt;T&gt; func)
    /// {
    ///     return func();
    /// }
    /// </code>
    /// </summary>
    [AttributeUsage(AttributeTargets.Parameter)]
    public sealed class InstantHandleAttribute : Attribute
    {
    }
}
