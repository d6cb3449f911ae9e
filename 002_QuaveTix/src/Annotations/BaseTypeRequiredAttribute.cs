using System;

namespace QuaveTix.Annotations
{
    /// <summary>
    /// When applied to an attribute, specifies a requirement for any type marked with the attribute to derive from or implement the specified interface(s).
    /// </summary>
    /// <example>[BaseTypeRequired(typeof(IComponent))] 
    /// public class ComponentAttribute : Attribute</example>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    [BaseTypeRequired(typeof(Attribute))]
    public sealed class BaseTypeRequiredAttribute : Attribute
    {
        [NotNull]
        public Type BaseType { get; private set; }
        /// <summary>
        /// NotNull is only a marker here; a null baseType is stored without any check.
        /// </summary>
        public BaseTypeRequiredAttribute([NotNull] System.Type baseType)
        {
           BaseType = baseType;
        }
    }
}
