using System;

namespace QuaveTix.Annotations
{
    /// <summary>
    /// Indicates that the marked method is a source code template.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class SourceTemplateAttribute : Attribute
    {
    }

}
