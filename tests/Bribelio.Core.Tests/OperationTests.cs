using System;
using System.Collections.Generic;
using Bribelio.Core.Collections;
using Bribelio.Core.Operations;
using Bribelio.Core.Transactions;
using Xunit;

namespace Bribelio.Core.Tests
{
  public class OperationTests
  {
    private class Device : TransactionalObject
    {
      public Device() : base(false) { }
      public ExecutionScope<OperationResult> Begin(string name) { return BeginOperation<OperationResult>(name); }
    }

    private class FixedOperation : Operation<OperationResult>
    {
      public FixedOperation(string name, bool succeeds) : base(name) { m_succeeds = succeeds; }
      public int Runs;
      protected override void OnExecute(ExecutionScope<OperationResult> scope)
      {
        ++Runs;
        scope.Result = m_succeeds ? OperationResults.Succeeded : OperationResults.FailedWith(Name + " failed");
        scope.Dispose();
      }
      private bool m_succeeds;
    }

    [Fact]
    public void OperationOutsideATransactionGetsItsOwnAndOneAtATime()
    {
      var device = new Device();
      var ended = new List<string>();
      device.EndedTransaction += (s, e) => ended.Add("transaction");
      device.EndedOperation += (s, e) => ended.Add(e.Status.Name + (device.IsExecutingOperation ? " busy" : " idle"));

      var scope = device.Begin("Read");
      Assert.True(device.IsExecutingTransaction);
      Assert.Throws<InvalidOperationException>(() => device.Begin("Write"));

      scope.Result = OperationResults.Succeeded;
      scope.Dispose();

      Assert.Equal(new[] { "Read idle", "transaction" }, ended);
      Assert.False(device.IsExecutingTransaction);
      Assert.True(device.LastOperation.Result.HasSucceeded);
    }

    [Fact]
    public void QueuedTransactionRequestWaitsForTheOpenTransaction()
    {
      var device = new Device();
      var outer = device.BeginTransaction("Outer");
      bool accepted = false;
      device.TransactionRequests.Enqueue(() => { accepted = true; device.BeginTransaction("Queued").Dispose(); });

      Assert.False(accepted);
      outer.Complete();
      outer.Dispose();
      Assert.True(accepted);
      Assert.Equal(0, device.TransactionRequests.Count);
    }

    [Fact]
    public void SequenceStopsAtTheFirstFailure()
    {
      var first = new FixedOperation("first", true);
      var second = new FixedOperation("second", false);
      var third = new FixedOperation("third", true);
      var sequence = new OperationSequence("all");
      sequence.Sequence.Add(first);
      sequence.Sequence.Add(second);
      sequence.Sequence.Add(third);

      var status = sequence.Execute();

      Assert.True(status.HasEnded);
      Assert.Equal("second failed", status.Result.Message);
      Assert.Equal(0, third.Runs);
    }

    [Fact]
    public void TransactionOperationRetriesUpToMaxRetries()
    {
      var failing = new FixedOperation("flaky", false);
      var operation = new TransactionOperation("retry") { OperationToExecute = failing, MaxRetries = 2 };

      Assert.True(operation.Execute().Result.HasFailed);
      Assert.Equal(3, failing.Runs);
      Assert.Throws<ArgumentOutOfRangeException>(() => new DelayOperation("d").DelayTime = TimeSpan.Zero);
    }

    [Fact]
    public void SetsKeepTheirOrderAndRefuseDuplicates()
    {
      var sorted = new Bribelio.Core.Collections.SortedSet<int>();
      sorted.AddRange(new[] { 5, 1, 3, 1 });
      Assert.Equal(new[] { 1, 3, 5 }, sorted);
      Assert.True(sorted.Remove(3));
      Assert.Equal(-1, sorted.IndexOf(3));

      var strings = new StringSet();
      strings.AddRange(new[] { "b", "a", "b" });
      strings.Insert(0, "a");
      var view = new ReadOnlyStringSet(strings);
      strings.Add("c");
      Assert.Equal("a, b, c", view.ToString());
      Assert.True(view.Equals(new[] { "a", "b", "c" }));
      Assert.True(view.NotEquals(new[] { "c", "b", "a" }));
    }
  }
}
