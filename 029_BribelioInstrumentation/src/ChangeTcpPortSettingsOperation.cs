/*
 * Applies a new IPEndPoint to a TcpPortConnection as a single operation step. Settings default to
 * loopback port 502 and reject null. Executing requires a TCP connection and marks the scope
 * Succeeded once ChangeSettings returns.
 */
using System;
using System.Net;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  public class ChangeTcpPortSettingsOperation : BaseBinaryCommunicationsConnectionOperation<OperationResult>
  {
    #region Constructors

    public ChangeTcpPortSettingsOperation(string name)
      : base(name)
    {
      m_settings = new IPEndPoint(IPAddress.Loopback, 502);
    }

    #endregion Constructors

    #region Public Properties

    public new TcpPortConnection Connection
    {
      // The as-cast yields null when the base connection is some other type, which OnExecute then
      // treats as unassigned.
      get { return base.Connection as TcpPortConnection; }
      set { base.Connection = value; }
    }

    public IPEndPoint Settings
    {
      get { return m_settings; }

      set
      {
        if (value == null) throw new ArgumentNullException("value");
        m_settings = value;
      }
    }

    #endregion Public Properties

    #region IRunnableOperation Members

    protected override void OnExecute(ExecutionScope<OperationResult> scope)
    {
      if (Connection == null) throw new InvalidOperationException("Cannot execute this operation until its Connection property has been assigned.");

      // The using block disposes the scope even if ChangeSettings throws, in which case no result
      // is set.
      using (scope)
      {
        Connection.ChangeSettings(m_settings);
        scope.Result = OperationResults.Succeeded;
      }
    }
    #endregion IRunnableOperation Members

    #region Private Fields

    private IPEndPoint m_settings;

    #endregion Private Fields
  }
}
