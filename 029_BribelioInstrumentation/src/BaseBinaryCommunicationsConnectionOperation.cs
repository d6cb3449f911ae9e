using System;

using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Base class for all communication operation objects that communicate via a <see cref="BinaryCommunicationsConnection"/>
  /// instance.
  /// </summary>
  public abstract class BaseBinaryCommunicationsConnectionOperation<TResult> : BaseCommunicationsConnectionOperation<TResult> where TResult : OperationResult, new() {
    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    /// <param name="name">The name of the instance.</param>
    protected BaseBinaryCommunicationsConnectionOperation(String name) : base(name) {
    }

    /// <summary>
    /// Gets or sets the binary communications connection to execute operations against.
    /// </summary>
    /// <exception cref="InvalidOperationException">The connection cannot be changed while the operation is
    /// being executed.</exception>
    /// <exception cref="ArgumentNullException">The given <paramref name="value"/> cannot be null.</exception>
    public new BinaryCommunicationsConnection Connection {
      // The `as` cast yields null when the stored connection is not binary, so a non-binary
      // connection set through the base property reads as null here.
      get { return base.Connection as BinaryCommunicationsConnection; }
      // There is no type check on set; the same rule applies as for the getter.
      set { base.Connection = value; }
    }
  }
}
