/*
 * Window that builds the login view model for one discovered instrument and passes itself in.
 * DataContext is set before InitializeComponent, and the login control reads it through
 * inheritance. Authenticated forwards that control's result.
 */
using ApexZDriver.Communication.Concretes;
using QuaveTix.ViewModels.Instrument;
using QuaveTix;
using Telerik.Windows.Controls;

namespace QuaveTix.Views.Authentication
{
    /// <summary>
    /// Interaction logic for ApexZLoginWindow.xaml
    /// </summary>
    public partial class ApexZLoginWindow
    {
        #region Class Constructors

        public ApexZLoginWindow(AutoDiscoverResponse instrument)
        {
            DataContext = new ApexZUserLoginViewModel(instrument, this);
            InitializeComponent();
        }
        #endregion
        #region Class Properties

        public bool Authenticated => ApexZLoginControl.Authenticated;
        #endregion
    }
}
