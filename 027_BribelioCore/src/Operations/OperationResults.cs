using System;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// Makes the common <see cref="OperationResult"/> values.
  /// </summary>
  public static class OperationResults
  {
    /// <summary>
    /// Gets a successful result with an empty message.
    /// </summary>
    public static OperationResult Succeeded
    {
      get { return new OperationResult(true); }
    }

    /// <summary>
    /// Gets a successful result carrying <paramref name="message"/>.
    /// </summary>
    public static OperationResult SucceededWith(string message)
    {
      return new OperationResult(true, message);
    }

    /// <summary>
    /// Gets a failed result carrying <paramref name="message"/>.
    /// </summary>
    public static OperationResult FailedWith(string message)
    {
      return new OperationResult(false, message);
    }
  }
}
