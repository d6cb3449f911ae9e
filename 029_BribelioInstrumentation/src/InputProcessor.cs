using System;

using Bribelio.Core;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Base input processor class.
  /// </summary>
  public abstract class InputProcessor {
    /// <summary>
    /// Gets the minimum polling frequency supported by Bribelio.
    /// </summary>
    public static readonly TimeSpan MinPollRate = TimeSpan.FromMilliseconds(10);

    private bool m_isRunning;
    private TimeSpan m_pollRate;
    private Ticks m_startTime;
    private Ticks m_endTime;
    private Ticks m_lastReceiveTime;
    private CommunicationsError m_error;
    private string m_statusMessage;

    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    protected InputProcessor() {
      m_isRunning = false;
      // The poll rate starts at the floor of 10 ms.
      m_pollRate = MinPollRate;
      // Before the first Start, all three times are equal, so ProcessTime reads zero.
      m_startTime = Ticks.Now;
      m_endTime = m_startTime;
      m_lastReceiveTime = m_startTime;
      m_error = CommunicationsError.None;
      m_statusMessage = String.Empty;
    }

    /// <summary>
    /// Gets or sets the polling frequency.
    /// When inputs are polled at a high frequency, CPU loads on the PC running
    /// BribeLio and the data acquisition hardware can rise noticablly.
    /// You can reduce CPU load by lowering the polling frequency.
    /// </summary>
    /// <remarks>
    /// If <see cref="PollRate"/> is set lower than <see cref="MinPollRate"/>, it will be set
    /// equal to <see cref="MinPollRate"/>.
    /// </remarks>
    public TimeSpan PollRate {
      get { return m_pollRate; }
      set {
        // Values below 10 ms, including zero and negative spans, are clamped to the minimum
        // instead of rejected.
        if (value < MinPollRate) value = MinPollRate;
        m_pollRate = value;
      }
    }

    /// <summary>
    /// Gets the time when input processing started.
    /// </summary>
    public Ticks StartTime {
      get { return m_startTime; }
    }

    /// <summary>
    /// Gets the time when input processing ended.
    /// </summary>
    /// <exception cref="InvalidOperationException">
    /// The <see cref="EndTime"/> cannot be read while input processing is still going.
    /// </exception>
    public Ticks EndTime {
      get {
        if (m_isRunning) {
          throw new InvalidOperationException(
            "You cannot read the EndTime property until input processing has ended."
          );
        }
        return m_endTime;
      }
    }

    /// <summary>
    /// Gets the total running time of the input processor.
    /// If processing has already ended, this value will be the total time
    /// that it took to process the inputs from the time it started until the
    /// time that it ended.
    /// If processing is still going on, this value will be the total time that
    /// the current input processing operation has been going on, until the current
    /// time.
    /// </summary>
    public TimeSpan ProcessTime {
      get {
        // While running, the elapsed time is measured against the current clock, so it grows on
        // every read; once stopped, it is fixed at end minus start.
        return m_isRunning
          ? (Ticks.Now).Subtract(m_startTime)
          : m_endTime.Subtract(m_startTime);
      }
    }

    /// <summary>
    /// Gets or sets the time that the last MODBUS packet was received.
    /// </summary>
    /// <remarks>
    /// This propery can only be set by derived classes.
    /// </remarks>
    public Ticks LastReceiveTime { 
      get { return m_lastReceiveTime; } 
      protected set { m_lastReceiveTime = value; }
    }

    /// <summary>
    /// Gets or sets the current communcations error being experienced by the input processor.
    /// If this value is not <see cref="CommunicationsError.None"/>, it is expected that the input
    /// processor will not continue.
    /// </summary>
    public CommunicationsError Error {
      get { return m_error; }
      // Setting this does not stop the processor; callers must check it and call Stop themselves.
      set { m_error = value; }
    }

    /// <summary>
    /// Gets or sets a text message providing additional detailed information.
    /// </summary>
    public String StatusMessage {
      get { return m_statusMessage; }
      set {
        // Null is stored as empty, so ToString and readers never see null.
        if (value == null) value = String.Empty;
        m_statusMessage = value;
      }
    }

    /// <summary>
    /// Gets the value of the <see cref="StatusMessage"/> property.
    /// </summary>
    /// <returns>A string representation of the <see cref="ModbusInputProcessor"/>.</returns>
    public override string ToString() {
      return m_statusMessage;
    }

    /// <summary>
    /// Gets a value indicating whether or not the processor is running.
    /// </summary>
    public Boolean IsRunning {
      get { return m_isRunning; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the process has stopped.
    /// </summary>
    public Boolean HasStopped {
      get { return ! m_isRunning; }
    }

    /// <summary>
    /// Starts the input processor.
    /// </summary>
    public void Start() {
      // A repeated Start is ignored, so it does not reset the start time or clear the error of a
      // run already in progress.
      if (m_isRunning) return;

      m_isRunning = true;
      m_startTime = Ticks.Now;
      m_endTime = m_startTime;
      m_lastReceiveTime = m_startTime;
      m_error = CommunicationsError.None;
      // Error and message are cleared before OnStart, so an override can set them and have its
      // values kept.
      m_statusMessage = String.Empty;

      OnStart();
    }

    /// <summary>
    /// Called when the input processor is starting.
    /// </summary>
    protected virtual void OnStart() {
      // Nothing to do
    }

    /// <summary>
    /// Stops the input processor.
    /// </summary>
    public void Stop() {
      // A repeated Stop is ignored, so EndTime keeps the time of the first stop.
      if (! m_isRunning) return;

      m_isRunning = false;
      // Only isRunning and EndTime change here; Error and StatusMessage keep their values after
      // the stop.
      m_endTime = Ticks.Now;
    }
  }
}
