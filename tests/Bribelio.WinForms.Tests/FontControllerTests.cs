/*
 * Checks that FontController, with WinFormsDefault as the source and a form as the target, moves
 * the form onto the default family and size. A control with a font of its own takes the new family
 * but keeps its size and style. A control whose UpdatingFont event is cancelled keeps its font,
 * together with a child that sets none. UpdatedTarget must fire at least once.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Bribelio.WinForms;
using Xunit;

namespace Bribelio.WinForms.Tests
{
    public class FontControllerTests
    {
        [Fact]
        public void TargetTakesTheSourceFontExceptControlsItsHandlerCancels()
        {
            using (Form form = new Form())
            using (FontController controller = new FontController())
            {
                form.Font = new Font(FontFamily.GenericSerif, 11f);
                Panel kept = new Panel();
                Label keptChild = new Label();
                kept.Controls.Add(keptChild);
                Label bold = new Label();
                bold.Font = new Font(FontFamily.GenericSerif, 14f, FontStyle.Bold);
                form.Controls.Add(kept);
                form.Controls.Add(bold);
                // Gives kept a font of its own, matching the form's.
                kept.Font = new Font(FontFamily.GenericSerif, 11f);

                int updated = 0;
                controller.UpdatingFont += (s, e) => { if (e.Control == kept) e.Cancel = true; };
                controller.UpdatedTarget += (s, e) => updated++;
                controller.FontSource = FontSource.WinFormsDefault;
                controller.Target = form;

                Font source = Control.DefaultFont;
                // The default family must differ from serif, or the checks below could not tell
                // updated controls from kept ones.
                Assert.NotEqual(FontFamily.GenericSerif, source.FontFamily);
                Assert.Equal(source.FontFamily, form.Font.FontFamily);
                Assert.Equal(source.SizeInPoints, form.Font.SizeInPoints);
                // A control with a font of its own keeps its size and style.
                Assert.Equal(source.FontFamily, bold.Font.FontFamily);
                Assert.Equal(14f, bold.Font.SizeInPoints);
                Assert.True(bold.Font.Bold);
                // A cancelled control and its children keep theirs.
                Assert.Equal(FontFamily.GenericSerif, kept.Font.FontFamily);
                Assert.Equal(FontFamily.GenericSerif, keptChild.Font.FontFamily);
                Assert.True(updated >= 1);
            }
        }
    }
}
