// The PTHeader control's dialog for the order of its boxes (ChangeSortOrder).
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace PTHeaderOCX
{
	internal class SortOrderDialog : Form
	{
		/// <summary>
		/// The list's item order is the dialog's whole state: Order reads it back, and the Up and
		/// Down handlers rearrange it in place.
		/// </summary>
		private readonly ListBox lstFields = new ListBox { Name = "lstFields", Location = new Point(8, 8), Size = new Size(220, 260) };

		public SortOrderDialog(IEnumerable<string> fieldNames)
		{
			Text = "Header Sort Order";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = MaximizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(330, 276);
			// AddRange takes object[], hence the Cast; the names appear in the caller's order
			// until the user moves one.
			lstFields.Items.AddRange(fieldNames.Cast<object>().ToArray());
			Button cmdUp = new Button { Name = "cmdUp", Text = "Up", Location = new Point(240, 8), Width = 80 };
			Button cmdDown = new Button { Name = "cmdDown", Text = "Down", Location = new Point(240, 38), Width = 80 };
			// With DialogResult set on OK and Cancel, a modal ShowDialog closes with that result
			// without click handlers, and AcceptButton and CancelButton tie the Enter and Esc keys
			// to them.
			Button cmdOK = new Button { Name = "cmdOK", Text = "OK", Location = new Point(240, 214), Width = 80, DialogResult = DialogResult.OK };
			Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point(240, 244), Width = 80, DialogResult = DialogResult.Cancel };
			cmdUp.Click += delegate { MoveItem(-1); };
			cmdDown.Click += delegate { MoveItem(1); };
			Controls.AddRange(new Control[] { lstFields, cmdUp, cmdDown, cmdOK, cmdCancel });
			AcceptButton = cmdOK;
			CancelButton = cmdCancel;
		}

		/// <summary>The field names in the order the list shows.</summary>
		public List<string> Order { get { return lstFields.Items.Cast<string>().ToList(); } }

		/// <summary>
		/// by is -1 for Up and +1 for Down; with three items and item 0 selected, Up gives j = -1
		/// and does nothing, while Down moves the item to index 1.
		/// </summary>
		private void MoveItem(int by)
		{
			int i = lstFields.SelectedIndex, j = i + by;
			if (i < 0 || j < 0 || j >= lstFields.Items.Count) return;
			object item = lstFields.Items[i];
			lstFields.Items.RemoveAt(i);
			lstFields.Items.Insert(j, item);
			// Selecting the item again at its new index lets repeated clicks keep moving the same
			// item.
			lstFields.SelectedIndex = j;
		}
	}
}
