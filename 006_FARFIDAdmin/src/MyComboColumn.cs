using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;

namespace FARFIDAdmin
{
	/// <summary>
	/// Summary description for MyComboColumn.
	/// </summary>
	public class MyComboColumn: DataGridTextBoxColumn
	{
		//----------------------------------------------------------------------
		/// <summary>
		/// constructor.
		/// <param name="objSource">Source combo object</param>
		/// <param name="strMember">Display Column</param>
		/// <param name="strValue">Value column</param>
		/// <param name="bUseDropDownList">Use a readonly dropdown list</param>
		/// </summary>
		//----------------------------------------------------------------------
		public MyComboColumn( object objSource, string strMember, string strValue, bool bUseDropDownList )
		{
			_objSource 		= objSource;
			_strMember 		= strMember;
			_strValue  		= strValue;	
			// Used as the selected value and lookup key whenever a cell holds empty text; it is
			// public, so callers may replace it.
			_defaultValue = "0";
			_cboColumn  = new ComboBox();
			
			_cboColumn.DataSource = _objSource;
			_cboColumn.DisplayMember = _strMember;
			_cboColumn.ValueMember = _strValue;
			
			if ( bUseDropDownList ) 
			{
				_cboColumn.DropDownStyle = ComboBoxStyle.DropDownList;
				// With a fixed list the grid's own text box must not accept typing either.
				this.ReadOnly = true;
			}
			else
			{
				_cboColumn.KeyPress += new KeyPressEventHandler( _cboColumn_KeyPress );
			}
			_cboColumn.Leave  += new EventHandler(cboColumn_Leave);
			_cboColumn.Visible = false;			
		}
		//----------------------------------------------------------------------
		private void _cboColumn_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Swallowing every key keeps an editable-style combo from taking typed text, so only
			// list picks reach the cell.
			e.Handled = true;
		}
		
		//----------------------------------------------------------------------
		/// <summary>
		/// edit method. need to over ride this to automatically set cbo to 
		/// the value of the cell in datagrid
		/// </summary>
		//----------------------------------------------------------------------
		protected override void Edit(System.Windows.Forms.CurrencyManager source, 
			int rowNum, 
			System.Drawing.Rectangle bounds,
			bool readOnly, 
			string instantText, 
			bool cellIsVisible)
		{
			// The combo is added to the grid's controls only on the first edit, because
			// DataGridTableStyle is not reachable from the constructor.
			if ( !_bIsComboBound ) 
			{
				_bIsComboBound = true;
				DataGridTableStyle.DataGrid.Controls.Add(_cboColumn);
				// Mono fills a hidden combo box's list only when it is handed the BindingContext.
				_cboColumn.BindingContext = DataGridTableStyle.DataGrid.BindingContext;
			}
			_iRowNum 	= rowNum;		
			_cmSource 	= source;				
			_cboColumn.Font 	= this.TextBox.Font;
			object objSelValue 	= GetColumnValueAtRow( source, rowNum );
			_cboColumn.Bounds 	= bounds;
			
			// BeginUpdate/EndUpdate bracket the selection change so the list is not redrawn while
			// it is repositioned over the cell.
			_cboColumn.BeginUpdate();			
			_cboColumn.Visible = true;			
			// Null cells take the first list item (none in an empty list), empty text takes
			// _defaultValue, anything else is matched against ValueMember.
			if ( objSelValue.GetType() != typeof ( DBNull ) )
			{
				//---------------------------------------------------
				// Debug support: what if the source ssides isn't
				// doing things right, so the value has to be
				// provided instead.
				//
				if (objSelValue.ToString()=="")
				{
					// Yeah, we want a cbo selected item that's a #
					_cboColumn.SelectedValue = AsLookupValue(_defaultValue);
				}
				else
				{
					_cboColumn.SelectedValue = AsLookupValue(objSelValue);
				}
			}
			else
			{
 				//
				// this solves FARFID bug 3596 -- for some reason,
				// a parameter to the inspection key doesn't exist for
				// some clients. Rather than guessing, we just pick
				// the first item in the list.
				// 
				// fixed in db with: update inspectionkey set ParamDiscrete  = 0
				//					 where ParamDiscrete = null
				//
				_cboColumn.SelectedIndex = _cboColumn.Items.Count > 0 ? 0 : -1;
			}
			
			_cboColumn.EndUpdate();			
			// Focus is what later lets Leave fire, and Leave is the only place the chosen value is
			// written back.
			_cboColumn.Focus( );
		}
		//----------------------------------------------------------------------
		// Mono's combo box matches SelectedValue by Equals, so the cell's value takes the type of
		// the lookup's value column ("2" finds the row whose Id is 2).
		private object AsLookupValue( object objValue )
		{
			return Convert.ChangeType( objValue, ((DataTable)_objSource).Columns[_strValue].DataType );
		}
		//----------------------------------------------------------------------
		public void cboColumn_Leave( object sender, System.EventArgs e )
		{
			// SelectedValue is null when nothing matched; it becomes DBNull so the data source
			// gets a database null rather than a null reference.
			object objMemberValue = _cboColumn.SelectedValue;
			if ( objMemberValue == null )
			{
				objMemberValue = System.DBNull.Value;
			}
			// The write uses the row and manager saved by the last Edit, so each Leave must follow
			// its own Edit.
			SetColumnValueAtRow( _cmSource, _iRowNum, objMemberValue );
			_cboColumn.Visible = false;
			
			if ( _updatedCB != null )
			{
				// The callback receives the value as text; a DBNull gives the empty string.
				_updatedCB ( _iRowNum, objMemberValue.ToString() );
			}
		
		}
				
		//--------------------------------------------------------------------------
		protected override void Paint(System.Drawing.Graphics g, 
			System.Drawing.Rectangle bounds, 
			System.Windows.Forms.CurrencyManager source,
			int rowNum, 
			System.Drawing.Brush backBrush, 
			System.Drawing.Brush foreBrush, 
			bool alignToRight)
		{			
			// Fallback text drawn when the lookup below matches no row, so an unmatched value
			// shows a visible marker instead of a blank cell.
			string strData = "Huh?";
			DataRow[] retRows;
			//---------------------------------------
			// this is the  equivelent of LS.Select( @strValue = LS.GetColumnValueAtRow(rowNum) )			
			object objCellValue = GetColumnValueAtRow( source, rowNum);
			if ( objCellValue.GetType() != typeof ( DBNull ) )
			{
				//
				// debug support: if the source of the combobox isnt'
				// right, then the combo won't have a selection, and
				// this lookup confuses it (since the strValue fits
				// in nothing).
				// 
				// So we'll just default to 0.
				if (objCellValue.ToString()=="")
					retRows = ((DataTable)_objSource).Select( _strValue + " = " + _defaultValue );
				else
					retRows = ((DataTable)_objSource).Select( _strValue + " = " + objCellValue.ToString() );
			}
			else
			{
				// A null cell selects every row, so it is drawn with the first item's text,
				// matching Edit, which selects index 0 for null.
				retRows = ((DataTable)_objSource).Select( );
			}

			if ( retRows.Length > 0 )
			{
				strData = retRows[0][_strMember].ToString();	
			}

			//--------------------------------
			// draw data
			Rectangle printRect = bounds;
			if ( _backBrush == null )
			{
				g.FillRectangle(backBrush, printRect);
			}
			else
			{
				g.FillRectangle(_backBrush, printRect);
			}

			//needed else lines are sliced off on top and bottom.
			printRect.Y += 2;

			if ( _foreBrush == null )
			{
				g.DrawString(strData,  this.TextBox.Font, foreBrush, printRect );
			}
			else
			{
				g.DrawString(strData,  this.TextBox.Font, _foreBrush, printRect );
			}		
		}

		//----------------------------------------------------------------------
		
		public ValueUpdatedCallbackType _updatedCB;
		public string _defaultValue;
		
		public delegate void ValueUpdatedCallbackType(int rownum, string newval);		
	
		public Color backgroundColour
		{ set 
			{ 
				if (_backBrush != null) _backBrush.Dispose();
				// Transparent clears the brush, so Paint falls back to the grid's own colour.
				if (value == Color.Transparent)
				{
					_backBrush = null;
				}
				else
				{
					_backBrush = new SolidBrush( value ); 
				}
			} 
		}
		
		public Color foregroundColour
		{ set 
			{ 
				if (_foreBrush != null) _foreBrush.Dispose();
				if (value == Color.Transparent)
				{
					_foreBrush = null;
				}
				else
				{
					_foreBrush = new SolidBrush( value ); 
				}
			}
		}
		
		//----------------------------------------------------------------------
		private ComboBox _cboColumn;
		private object _objSource;
		private string _strMember;
		private string _strValue;
		private bool   _bIsComboBound;
		private Brush _backBrush;
		private Brush _foreBrush;
		private int _iRowNum;
		private CurrencyManager _cmSource;		
	}
}
