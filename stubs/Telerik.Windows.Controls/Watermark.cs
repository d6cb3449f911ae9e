// Stands in for the watermark of Telerik's text inputs: WatermarkContent is drawn faintly over an
// empty box (RadWatermarkTextBox, RadPasswordBox) through an adorner.
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    internal sealed class WatermarkAdorner : Adorner
    {
        private readonly ContentPresenter presenter;

        private WatermarkAdorner(UIElement adornedElement, object content) : base(adornedElement)
        {
            IsHitTestVisible = false;
            presenter = new ContentPresenter
            {
                Content = content,
                Opacity = 0.5,
                Margin = new Thickness(4, 0, 0, 0),
                VerticalAlignment = VerticalAlignment.Center
            };
            AddVisualChild(presenter);
        }

        protected override int VisualChildrenCount => 1;

        /// <summary>
        /// Shows content over element while empty is true, removes it otherwise.
        /// </summary>
        public static void Update(UIElement element, object content, bool empty)
        {
            var layer = AdornerLayer.GetAdornerLayer(element);
            // With no adorner layer above the element, as before it is loaded (hence the Loaded
            // hooks of the boxes), nothing is drawn; Telerik's boxes draw their watermark from the
            // control template instead.
            if (layer == null)
            {
                return;
            }

            foreach (var adorner in (layer.GetAdorners(element) ?? new Adorner[0]).OfType<WatermarkAdorner>())
            {
                layer.Remove(adorner);
            }

            if (empty && content != null)
            {
                layer.Add(new WatermarkAdorner(element, content));
            }
        }

        protected override Visual GetVisualChild(int index)
        {
            return presenter;
        }

        protected override Size MeasureOverride(Size constraint)
        {
            presenter.Measure(AdornedElement.RenderSize);
            return AdornedElement.RenderSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            presenter.Arrange(new Rect(finalSize));
            return finalSize;
        }
    }
}
