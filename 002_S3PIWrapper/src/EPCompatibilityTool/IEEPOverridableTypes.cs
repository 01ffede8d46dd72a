using System;
using System.Collections;

namespace S3PIWrapper.EPCompatibilityTool
{
    /// <summary>
    /// The resource type ids whose entries get EP flags, enumerated one by one.
    /// </summary>
    public interface IEEPOverridableTypes<T> : IEnumerable, IEnumerator
    {
    }
}
