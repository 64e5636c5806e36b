/*
 * Fills a Kinds lookup table and an Items table whose Kind column holds ids as text. It binds
 * Items to a DataGrid through a table style whose Kind column is a MyComboColumn over Kinds, then
 * runs the grid in a form.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace FARFIDAdmin.Example
{
    // A DataGrid whose Kind column shows, and edits through a combo box, the text of a lookup table.
    static class Program
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment on its UI thread.
        /// </summary>
        [STAThread]
        static void Main()
        {
            var kinds = new DataTable("Kinds");
            kinds.Columns.Add("Id", typeof(int));
            kinds.Columns.Add("Text", typeof(string));
            kinds.Rows.Add(0, "(none)");
            kinds.Rows.Add(1, "Door");
            kinds.Rows.Add(2, "Window");

            var items = new DataTable("Items");
            items.Columns.Add("Name", typeof(string));
            items.Columns.Add("Kind", typeof(string));
            // The four rows give the column a matching id, an empty string, a database null and an
            // id with no row in Kinds.
            items.Rows.Add("front", "1");
            items.Rows.Add("empty value", "");
            items.Rows.Add("database null", DBNull.Value);
            items.Rows.Add("no lookup row", "7");

            var kind = new MyComboColumn(kinds, "Text", "Id", true) { MappingName = "Kind", HeaderText = "Kind", Width = 120 };
            kind.backgroundColour = Color.LightYellow;
            kind._updatedCB = (row, value) => Console.WriteLine("row {0}: Kind = {1}", row, value);
            // The style applies only because its MappingName matches the bound table's name,
            // Items.
            var style = new DataGridTableStyle { MappingName = "Items" };
            style.GridColumnStyles.Add(new DataGridTextBoxColumn { MappingName = "Name", HeaderText = "Name", Width = 120 });
            style.GridColumnStyles.Add(kind);

            var grid = new DataGrid { Dock = DockStyle.Fill };
            grid.TableStyles.Add(style);
            grid.DataSource = items;
            var form = new Form { Text = "MyComboColumn", ClientSize = new Size(320, 160) };
            form.Controls.Add(grid);
            Application.Run(form);
        }
    }
}
