/*
 * Parses an LSDx data file from a given StreamReader and exposes its header and samples for
 * binding, updating the record counts while parsing runs. Init must be called before any
 * file-backed property is read, because those properties read the LSDxFile that Init creates.
 * Parsing progress arrives through the NewRecord callback. NewRecord copies each report into
 * properties whose setters raise PropertyChanged only when a value changes.
 */
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.LSDxFileFormat;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading.Tasks;

namespace QuaveTix.ViewModels
{
  /// <summary>
  /// Holds one shared argument instance per notifying property, so each change reuses an existing
  /// object instead of allocating a new one.
  /// </summary>
  internal static class ImporterChangedEventArgs
  {
    public static readonly PropertyChangedEventArgs TotalRecords = new PropertyChangedEventArgs("TotalRecords");
    public static readonly PropertyChangedEventArgs BadRecords = new PropertyChangedEventArgs("BadRecords");
    public static readonly PropertyChangedEventArgs GoodRecords = new PropertyChangedEventArgs("GoodRecords");
    public static readonly PropertyChangedEventArgs ExpectedRecords = new PropertyChangedEventArgs("ExpectedRecords");
    public static readonly PropertyChangedEventArgs ModelName = new PropertyChangedEventArgs("ModelName");
    public static readonly PropertyChangedEventArgs SerialNumber = new PropertyChangedEventArgs("SerialNumber");
  }

  public class LSDxImporterViewModel : INotifyPropertyChanged
  {
    private readonly StreamReader fileStream;
    private LSDxFile file;

    public LSDxImporterViewModel(StreamReader fileStream)
    {
      this.fileStream = fileStream;
    }

    private int _BadRecords;
    public int BadRecords
    {
      get => _BadRecords;
      set
      {
        if (_BadRecords == value)
          return;

        _BadRecords = value;
        // TotalRecords is derived from both counters, so a change to either one also announces it.
        OnPropertyChanged(ImporterChangedEventArgs.TotalRecords);
        OnPropertyChanged(ImporterChangedEventArgs.BadRecords);
      }
    }

    /// <summary>
    /// Reads from the parsed file, which stays null until Init has created it.
    /// </summary>
    public IList<SimplifiedSample> DataRecords => file.Samples;

    private int _ExpectedRecords;
    public int ExpectedRecords
    {
      get => _ExpectedRecords;
      set
      {
        if (_ExpectedRecords == value)
          return;

        _ExpectedRecords = value;
        OnPropertyChanged(ImporterChangedEventArgs.ExpectedRecords);
      }
    }

    private int _GoodRecords;
    public int GoodRecords
    {
      get => _GoodRecords;
      set
      {
        if (_GoodRecords == value)
          return;

        _GoodRecords = value;
        OnPropertyChanged(ImporterChangedEventArgs.TotalRecords);
        OnPropertyChanged(ImporterChangedEventArgs.GoodRecords);
      }
    }

    private string _ModelName;
    public string ModelName
    {
      get => _ModelName;
      set
      {
        // Uses ordinal comparison, so a change in letter case alone counts as a new value.
        if (string.Equals(_ModelName, value, StringComparison.Ordinal))
          return;

        _ModelName = value;
        OnPropertyChanged(ImporterChangedEventArgs.ModelName);
      }
    }

    private string _SerialNumber;
    public string SerialNumber
    {
      get => _SerialNumber;
      set
      {
        if (string.Equals(_SerialNumber, value, StringComparison.Ordinal))
          return;

        _SerialNumber = value;
        OnPropertyChanged(ImporterChangedEventArgs.SerialNumber);
      }
    }

    /// <summary>
    /// For example, 10 good records and 2 bad records give a total of 12.
    /// </summary>
    public int TotalRecords => GoodRecords + BadRecords;

    /// <summary>
    /// File Header Properties
    /// </summary>
    public Calibration Calibration => file.FileHeader.Calibration;
    public string Firmware => file.FileHeader.Firmware;

    public async Task<bool> Init()
    {
      try
      {
        // If the constructor fails, the method returns false before any parsing starts.
        file = new LSDxFile(fileStream);
      }
      catch
      {
        return false;
      }


      // Progress posts each report to the synchronization context that is current when it is
      // created here, so when Init runs on a UI thread, NewRecord runs there too. The return value
      // is whatever ParseFile reports.
      return await file.ParseFile(new Progress<ProgressReport>(NewRecord));
    }

    private void NewRecord(ProgressReport update)
    {
      // Counts that have not changed since the last report raise no notifications. When both
      // counts change, TotalRecords is announced twice.
      ModelName = update.ModelName;
      SerialNumber = update.SerialNumber;
      ExpectedRecords = update.ExpectedRecords;
      BadRecords = update.FailedRecords;
      GoodRecords = update.GoodRecords;
    }
    #region INotifyPropertyChanged Members
    /// <summary>
    /// Marking the backing field NonSerialized keeps subscribers out of any serialization of this
    /// object.
    /// </summary>
    [field: NonSerialized]
    public event PropertyChangedEventHandler PropertyChanged;

    protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
      // The local copy means the null check and the call see the same delegate even if a handler
      // unsubscribes in between.
      PropertyChangedEventHandler handler = PropertyChanged;
      handler?.Invoke(this, eventArgs);
    }
    #endregion
  }
}
