/*
 * Shows a real form with the grid before each test and checks MyComboColumn in two ways. One
 * paints single cells into bitmaps and compares them pixel by pixel with text drawn directly. The
 * other moves the grid's current cell to drive its combo box editor, then moves focus away to
 * commit the edit. The four Items rows hold a matching id, an empty string, a database null and an
 * id with no lookup row.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace FARFIDAdmin.Tests
{
    // A shown form with a DataGrid whose Kind column is a MyComboColumn over a lookup table.
    public class MyComboColumnTests : IDisposable
    {
        // Lets the test paint one cell as the grid does.
        class PaintedColumn : MyComboColumn
        {
            public PaintedColumn(DataTable source, bool dropDownList) : base(source, "Text", "Id", dropDownList) { }

            public void PaintCell(Graphics g, Rectangle bounds, CurrencyManager source, int row)
            {
                // Passes white and black as the back and fore brushes, and false so the text is
                // not aligned to the right.
                Paint(g, bounds, source, row, Brushes.White, Brushes.Black, false);
            }
        }

        readonly DataTable items = new DataTable("Items");
        readonly PaintedColumn kind;
        readonly DataGrid grid = new DataGrid { Dock = DockStyle.Fill };
        readonly Form form = new Form { ClientSize = new Size(320, 200) };
        /// <summary>
        /// Gives focus somewhere to go off the grid, so a test can end an edit.
        /// </summary>
        readonly Button other = new Button { Dock = DockStyle.Bottom };

        /// <summary>
        /// xUnit builds a new instance for each test, so every test starts with its own shown form
        /// and unedited rows.
        /// </summary>
        public MyComboColumnTests()
        {
            var kinds = new DataTable("Kinds");
            kinds.Columns.Add("Id", typeof(int));
            kinds.Columns.Add("Text", typeof(string));
            kinds.Rows.Add(0, "(none)");
            kinds.Rows.Add(1, "Door");
            kinds.Rows.Add(2, "Window");
            items.Columns.Add("Name", typeof(string));
            items.Columns.Add("Kind", typeof(string));
            items.Rows.Add("a", "2");
            items.Rows.Add("b", "");
            items.Rows.Add("c", DBNull.Value);
            items.Rows.Add("d", "7");

            kind = new PaintedColumn(kinds, false) { MappingName = "Kind", Width = 120 };
            var style = new DataGridTableStyle { MappingName = "Items" };
            style.GridColumnStyles.Add(new DataGridTextBoxColumn { MappingName = "Name" });
            style.GridColumnStyles.Add(kind);
            grid.TableStyles.Add(style);
            grid.DataSource = items;
            form.Controls.Add(grid);
            form.Controls.Add(other);
            form.Show();
            // Pumps pending messages so the shown grid has laid out its rows before a test reads
            // cell bounds or child controls.
            Application.DoEvents();
        }

        public void Dispose()
        {
            form.Dispose();
        }

        Bitmap Painted(int row)
        {
            var cell = new Bitmap(120, 20);
            // Uses the grid's own currency manager for Items, so a row index means the same row
            // the grid shows.
            using (Graphics g = Graphics.FromImage(cell))
                kind.PaintCell(g, new Rectangle(0, 0, 120, 20), (CurrencyManager)grid.BindingContext[items], row);
            return cell;
        }

        Bitmap Expected(string text, Color back, Brush fore)
        {
            var cell = new Bitmap(120, 20);
            using (Graphics g = Graphics.FromImage(cell))
            {
                g.FillRectangle(new SolidBrush(back), 0, 0, 120, 20);
                // The text starts 2 pixels down in the column's text box font, where the painted
                // cell is expected to put it.
                g.DrawString(text, kind.TextBox.Font, fore, new Rectangle(0, 2, 120, 20));
            }
            return cell;
        }

        static bool Same(Bitmap a, Bitmap b)
        {
            for (int x = 0; x < a.Width; x++)
                for (int y = 0; y < a.Height; y++)
                    if (a.GetPixel(x, y) != b.GetPixel(x, y))
                        return false;
            return true;
        }

        [Fact]
        public void EachCellShowsItsLookupTextInTheChosenColours()
        {
            Assert.True(Same(Expected("Window", Color.White, Brushes.Black), Painted(0)));
            Assert.True(Same(Expected("(none)", Color.White, Brushes.Black), Painted(1)));
            Assert.True(Same(Expected("(none)", Color.White, Brushes.Black), Painted(2)));
            // Row 3 holds "7", which has no Kinds row, and is expected to paint as Huh?.
            Assert.True(Same(Expected("Huh?", Color.White, Brushes.Black), Painted(3)));
            // Shows the comparison can fail: row 0 holds "2", not Door's id "1".
            Assert.False(Same(Expected("Door", Color.White, Brushes.Black), Painted(0)));

            kind.backgroundColour = Color.Yellow;
            kind.foregroundColour = Color.Blue;
            Assert.True(Same(Expected("Window", Color.Yellow, Brushes.Blue), Painted(0)));
            // A transparent colour is expected to fall back to the white and black brushes passed
            // to Paint.
            kind.backgroundColour = Color.Transparent;
            kind.foregroundColour = Color.Transparent;
            Assert.True(Same(Expected("Window", Color.White, Brushes.Black), Painted(0)));
        }

        [Fact]
        public void ALeftEditWritesTheChosenValueBackAndCallsBack()
        {
            string called = null;
            kind._updatedCB = (row, value) => called = row + "=" + value;
            grid.CurrentCell = new DataGridCell(0, 1);
            Application.DoEvents();
            ComboBox combo = grid.Controls.OfType<ComboBox>().Single();
            Assert.True(combo.Visible);
            // Row 0 holds "2", and Window is the third Kinds row, at index 2.
            Assert.Equal(2, combo.SelectedIndex);
            grid.CurrentCell = new DataGridCell(1, 1);
            Assert.Equal(0, combo.SelectedIndex);
            grid.CurrentCell = new DataGridCell(2, 1);
            Assert.Equal(0, combo.SelectedIndex);
            Assert.Equal(grid.GetCellBounds(2, 1).Location, combo.Location);

            // Index 1 is Door. Moving focus to the button and pumping messages ends the edit,
            // which stores its id "1" as a string and calls back with row 2.
            combo.SelectedIndex = 1;
            other.Focus();
            Application.DoEvents();

            Assert.False(combo.Visible);
            Assert.Equal("1", items.Rows[2]["Kind"]);
            Assert.Equal("2=1", called);
        }
    }
}
