using System;

namespace QuaveTix.Annotations
{
    /// <summary>
    /// Indicates that the marked type should not be used with the default equality operator.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Interface)]
    public sealed class CannotApplyEqualityOperatorAttribute : Attribute
    {
    }
}
