// Stand-in for the grid control, which is not part of this repository, with only what the site
// and its markup use: bound columns, a table of rows asked for through NeedDataSource at each bind,
// an Edit command per row, and an edit row whose editors come from CreateColumnEditor, with
// Update (raising UpdateCommand) and Cancel.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.WebControls
{
	/// <summary>
	/// Renders a table with a header of column unique names, one row per item of DataSource, and an
	/// Edit link per row; the row at EditIndex, kept in view state, shows a text box for each
	/// writable bound column instead of its text. Postback commands change EditIndex and clear
	/// ChildControlsCreated so the table is rebuilt, with NeedDataSource raised again at each
	/// build. On Update the editors are loaded from the posted row's cells before UpdateCommand
	/// runs, and a handler that sets Canceled keeps the row in edit mode.
	/// </summary>
	[ParseChildren(true), PersistChildren(false)]
	public class RadGrid : WebControl, INamingContainer, IPostBackEventHandler
	{
		private readonly List<GridColumn> _columns = new List<GridColumn>();
		private readonly GridTableView _tableView;

		public RadGrid()
		{
			_tableView = new GridTableView(_columns);
		}

		[PersistenceMode(PersistenceMode.InnerProperty)]
		public List<GridColumn> Columns
		{
			get { return _columns; }
		}

		public object DataSource { get; set; }

		public event EventHandler<GridNeedDataSourceEventArgs> NeedDataSource;
		public event EventHandler<GridCreateColumnEditorEventArgs> CreateColumnEditor;
		public event EventHandler<GridCommandEventArgs> UpdateCommand;

		private int EditIndex
		{
			get { return ViewState["EditIndex"] == null ? -1 : (int)ViewState["EditIndex"]; }
			set { ViewState["EditIndex"] = value; }
		}

		protected override HtmlTextWriterTag TagKey
		{
			get { return HtmlTextWriterTag.Div; }
		}

		protected override void CreateChildControls()
		{
			Controls.Clear();
			if (NeedDataSource != null)
				NeedDataSource(this, new GridNeedDataSourceEventArgs());

			Table table = new Table();
			Controls.Add(table);
			TableRow header = new TableRow();
			table.Rows.Add(header);
			foreach (GridColumn column in _columns)
				header.Cells.Add(new TableHeaderCell { Text = HttpUtility.HtmlEncode(column.UniqueName) });
			header.Cells.Add(new TableHeaderCell());

			object source = DataSource is DataSet ? ((DataSet)DataSource).Tables[0] : DataSource;
			IEnumerable rows = source is IListSource ? ((IListSource)source).GetList() : (IEnumerable)source;
			int index = 0;
			foreach (object row in rows ?? new object[0])
			{
				GridEditableItem item = new GridEditableItem(_tableView);
				item.ID = "i" + index;
				table.Rows.Add(item);
				bool editing = index == EditIndex;
				foreach (GridColumn column in _columns)
				{
					TableCell cell = new TableCell();
					item.Cells.Add(cell);
					item.CellsByColumn[column.UniqueName] = cell;
					GridBoundColumn bound = column as GridBoundColumn;
					string value = bound == null ? string.Empty : Convert.ToString(DataBinder.GetPropertyValue(row, bound.DataField));
					if (editing && bound != null && !bound.ReadOnly)
						InitializeEditor(bound, cell).Text = value;
					else
						cell.Text = HttpUtility.HtmlEncode(value);
				}
				TableCell commands = new TableCell();
				item.Cells.Add(commands);
				commands.Text = editing ? CommandLink("Update") + " " + CommandLink("Cancel") : CommandLink("Edit$" + index);
				index++;
			}
		}

		/// <summary>
		/// Makes the column's editor through CreateColumnEditor and puts it in the cell: its controls
		/// are added to an empty cell, and loaded from a cell that holds them already.
		/// </summary>
		private GridTextColumnEditor InitializeEditor(GridEditableColumn column, TableCell cell)
		{
			GridCreateColumnEditorEventArgs args = new GridCreateColumnEditorEventArgs(column);
			if (CreateColumnEditor != null)
				CreateColumnEditor(this, args);
			GridTextColumnEditor editor = args.ColumnEditor ?? new GridTextColumnEditor();
			editor.Initialize(cell);
			column.ColumnEditor = editor;
			return editor;
		}

		private string CommandLink(string command)
		{
			string name = command.Split('$')[0];
			return "<a href=\"" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(this, command)) + "\">" + name + "</a>";
		}

		void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
		{
			string[] command = eventArgument.Split('$');
			if (command[0] == "Edit")
				EditIndex = int.Parse(command[1]);
			else if (command[0] == "Update" && EditIndex >= 0)
			{
				EnsureChildControls();
				GridEditableItem item = (GridEditableItem)FindControl("i" + EditIndex);
				if (item != null)
				{
					foreach (GridColumn column in _columns)
					{
						GridBoundColumn bound = column as GridBoundColumn;
						if (bound != null && !bound.ReadOnly)
							InitializeEditor(bound, item[bound.UniqueName]);
					}
					GridCommandEventArgs args = new GridCommandEventArgs(item);
					if (UpdateCommand != null)
						UpdateCommand(this, args);
					if (args.Canceled)
						return;
				}
				EditIndex = -1;
			}
			else
				EditIndex = -1;
			ChildControlsCreated = false;
		}
	}

	public class GridTableView
	{
		private readonly List<GridColumn> _columns;

		internal GridTableView(List<GridColumn> columns)
		{
			_columns = columns;
		}

		public GridColumn GetColumn(string uniqueName)
		{
			return _columns.Find(column => column.UniqueName == uniqueName);
		}
	}

	public class GridColumn
	{
		public string UniqueName { get; set; }
	}

	public class GridEditableColumn : GridColumn
	{
		public GridTextColumnEditor ColumnEditor { get; internal set; }
	}

	public class GridBoundColumn : GridEditableColumn
	{
		public string DataField { get; set; }
		public bool ReadOnly { get; set; }
	}

	public class GridItem : TableRow, INamingContainer
	{
		internal GridItem(GridTableView ownerTableView)
		{
			OwnerTableView = ownerTableView;
		}

		public GridTableView OwnerTableView { get; private set; }
	}

	public class GridEditableItem : GridItem
	{
		internal readonly Dictionary<string, TableCell> CellsByColumn = new Dictionary<string, TableCell>();

		internal GridEditableItem(GridTableView ownerTableView) : base(ownerTableView)
		{
		}

		public TableCell this[string columnUniqueName]
		{
			get { return CellsByColumn[columnUniqueName]; }
		}
	}

	/// <summary>
	/// Editor of a column in the edit row: a text box in its container by default.
	/// </summary>
	public class GridTextColumnEditor
	{
		private TextBox _textBox;

		public Control ContainerControl { get; private set; }

		internal void Initialize(Control container)
		{
			bool filled = container.Controls.Count > 0;
			ContainerControl = container;
			if (filled)
				LoadControlsFromContainer();
			else
				AddControlsToContainer();
		}

		protected virtual void AddControlsToContainer()
		{
			_textBox = new TextBox();
			ContainerControl.Controls.Add(_textBox);
		}

		protected virtual void LoadControlsFromContainer()
		{
			_textBox = (TextBox)ContainerControl.Controls[0];
		}

		public virtual bool IsInitialized
		{
			get { return _textBox != null; }
		}

		public virtual string Text
		{
			get { return _textBox.Text; }
			set { _textBox.Text = value; }
		}
	}

	public class GridNeedDataSourceEventArgs : EventArgs
	{
	}

	public class GridCreateColumnEditorEventArgs : EventArgs
	{
		internal GridCreateColumnEditorEventArgs(GridColumn column)
		{
			Column = column;
		}

		public GridColumn Column { get; private set; }
		public GridTextColumnEditor ColumnEditor { get; set; }
	}

	public class GridCommandEventArgs : EventArgs
	{
		internal GridCommandEventArgs(GridItem item)
		{
			Item = item;
		}

		public GridItem Item { get; private set; }

		/// <summary>Set by an UpdateCommand handler to keep the item in edit mode.</summary>
		public bool Canceled { get; set; }
	}
}
