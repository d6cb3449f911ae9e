// Stands in for the search panel of Telerik's RadGridView: a caption (GridViewSearchPanelTopText
// from LocalizationManager), a search box whose text filters the grid's rows, and a close button
// that hides the panel. GridViewSearchPanelCommands.ClearSearchValue empties the search box.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls.GridView.SearchPanel
{
    public class GridViewSearchPanel : ContentControl
    {
        public static readonly DependencyProperty SearchTextProperty =
            DependencyProperty.Register(nameof(SearchText), typeof(string), typeof(GridViewSearchPanel),
                new PropertyMetadata(string.Empty,
                    (d, e) => ((GridViewSearchPanel)d).SearchTextChanged?.Invoke(d, EventArgs.Empty)));

        static GridViewSearchPanel()
        {
            CommandManager.RegisterClassCommandBinding(typeof(GridViewSearchPanel),
                new CommandBinding(GridViewSearchPanelCommands.ClearSearchValue,
                    (sender, e) => ((GridViewSearchPanel)sender).SearchText = string.Empty));
        }

        internal GridViewSearchPanel(RadGridView grid)
        {
            var box = new TextBox { MinWidth = 120 };
            box.SetBinding(TextBox.TextProperty, new System.Windows.Data.Binding(nameof(SearchText))
            {
                Source = this,
                Mode = System.Windows.Data.BindingMode.TwoWay,
                UpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged
            });

            var close = new Button { Content = "\u00D7", Margin = new Thickness(4, 0, 0, 0), Padding = new Thickness(4, 0, 4, 0) };
            close.Click += (sender, e) => grid.OnSearchPanelClosed();

            // With no installed resources the caption stays empty here, whereas Telerik falls back
            // to its built-in English text.
            var caption = new TextBlock
            {
                Text = LocalizationManager.GetString("GridViewSearchPanelTopText") ?? string.Empty,
                Margin = new Thickness(0, 0, 4, 0),
                VerticalAlignment = VerticalAlignment.Center
            };

            var dock = new DockPanel { Margin = new Thickness(2) };
            DockPanel.SetDock(caption, Dock.Left);
            DockPanel.SetDock(close, Dock.Right);
            dock.Children.Add(caption);
            dock.Children.Add(close);
            dock.Children.Add(box);
            Content = dock;
        }

        public event EventHandler SearchTextChanged;

        public string SearchText
        {
            get => (string)GetValue(SearchTextProperty);
            set => SetValue(SearchTextProperty, value);
        }
    }

    public static class GridViewSearchPanelCommands
    {
        public static ICommand ClearSearchValue { get; } =
            new RoutedUICommand("Clear search", nameof(ClearSearchValue), typeof(GridViewSearchPanelCommands));
    }

    public class VisibilityChangedEventArgs : EventArgs
    {
        public VisibilityChangedEventArgs(Visibility newVisibility)
        {
            NewVisibility = newVisibility;
        }

        public Visibility NewVisibility { get; }
    }
}
