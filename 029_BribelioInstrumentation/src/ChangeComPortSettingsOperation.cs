using System;

using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Operation that executes asynchronously to change the communications settings of the
  /// associated Communications Port connection.
  /// </summary>
  [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
  public class ChangeComPortSettingsOperation : BaseBinaryCommunicationsConnectionOperation<OperationResult> {
    private ComPortSettings m_settings;

    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    /// <param name="name">The name of the instance.</param>
    public ChangeComPortSettingsOperation(String name) : base(name) {
      // The settings start at default values, so the property is never null.
      m_settings = new ComPortSettings();
    }

    /// <summary>
    /// Gets or sets the Communications Port connection to send the data to.
    /// </summary>
    /// <exception cref="InvalidOperationException">The connection cannot be changed while the operation is
    /// being executed.</exception>
    /// <exception cref="ArgumentNullException">The given <paramref name="value"/> cannot be null.</exception>
    public new ComPortConnection Connection {
      // The getter returns null if the assigned connection is not a ComPortConnection, and
      // OnExecute then throws.
      get { return base.Connection as ComPortConnection; }
      set { base.Connection = value; }
    }

    /// <summary>
    /// Gets or sets the new settings to use for the communications port.
    /// </summary>
    public ComPortSettings Settings {
      get { return m_settings; }
      set {
        if (value == null) throw new ArgumentNullException("value");
        m_settings = value;
      }
    }

    /// <summary>
    /// Called to change the settings of the communications port.
    /// </summary>
    /// <param name="scope">Scope encapsulating the execution of the operation, which contains the
    /// relevant operation context information. Upon completion of this method, the appropriate
    /// completion method on the <paramref name="scope"/> (e.g. <see cref="ExecutionScope{TProgress,TResult}.Complete()"/>) must always be called.</param>
    protected override void OnExecute(ExecutionScope<OperationResult> scope) {
      if (this.Connection == null) {
        throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");
      }

      // Disposing the scope completes it; if ChangeSettings throws, Result stays unset.
      using (scope) {
        this.Connection.ChangeSettings(m_settings);

        scope.Result = OperationResults.Succeeded;
      }
    }
  }
}
