using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;

namespace OpenPGrid
{
	/// <summary>
	/// This is a wrapper class around a property to allow for complex properties
	/// to be controlled such that all resulting values display. These values may
	/// not wrap to the number of lines available to them, thus facilitating better
	/// display.
	/// </summary>
	public abstract class GridItem : OPGridContainer, IServiceProvider, IWindowsFormsEditorService
	{
		/// <summary>
		/// Indicates whether this grid item should be hidden on the grid or not.
		/// <para>
		/// Note: keep in mind that if an entire category is hidden, this item
		/// may still display and thus you may want to make sure that you aware of
		/// this when hiding properties.
		/// </para>
		/// </summary>
		private Boolean mHidden;
		/// <summary>
		/// Indicates whether the item is selected in the grid or not.
		/// </summary>
		private Boolean mSelected;
		/// <summary>
		/// This is the text description of the property.
		/// <para>
		/// If this description is not explicitly set, it will be queried from
		/// the property to which it is assigned.
		/// </para>
		/// </summary>
		private String mDesc;
		/// <summary>
		/// This holds the property's default value.
		/// </summary>
		private object mDefaultValue;
		#region Constructor
		/// <summary>
		/// Default Constructor
		/// </summary>
		protected GridItem()
		{
		}
		#endregion
		#region Abstract Functions
		/// <summary>
		/// Initialization function for abstract GridItem class.
		/// </summary>
		/// <param name="newProp">The property to which this class is attached to.</param>
		/// <param name="container">The container class in which this item will appear.</param>
		public abstract void initialize(ref PropertyDescriptor newProp, OPGridContainer container);
		/// <summary>
		/// Lays the item out with its top edge at top and its left edge at left. The label gets
		/// lblWidth and the value control gets valWidth.
		/// </summary>
		public abstract void Draw(int top, int left, int lblWidth, int valWidth);
		public abstract void Dispose();
		/// <summary>
		/// Once Dispose has run this returns true, and Draw and Refresh on a panel then do nothing.
		/// </summary>
		public abstract Boolean Disposed();
		#region Properties
		/// <summary>
		/// For a panel this is its heading text. For an entry it is the label text, and both
		/// category order and entry order sort on it.
		/// </summary>
		public abstract string DisplayName
		{
			get;
			set;
		}
		/// <summary>
		/// The y coordinate just below the item. Panels and entries use it to chain each child's
		/// top to the previous child's bottom.
		/// </summary>
		public abstract Int32 Bottom
		{
			get;
		}
		public abstract PropertyDescriptor Property
		{
			get;
		}
		/// <summary>
		/// Zero while hidden or collapsed, so items below close the gap. On a panel, setting a
		/// value of zero or less collapses it and setting a positive value expands it.
		/// </summary>
		public abstract Int32 Height
		{
			get;
			set;
		}
		#endregion
		/// <param name="prop">Property Descriptor from which to pull the value to update.</param>
		public abstract Boolean setPropertyValue(PropertyDescriptor prop, object value);
		/// <param name="prop">Property Descriptor from which to pull the value
		/// and to which this item is attached.</param>
		/// <returns>The value of the property held in this item.</returns>
		public abstract object getPropertyValue(PropertyDescriptor prop);
		/// <summary>
		/// Refreshes this item.
		/// </summary>
		public abstract void Refresh();
		/// <summary>
		/// Passes a selection request up through the containers until the grid handles it.
		/// </summary>
		public abstract void SelectGridItem(GridItem value);
		public abstract void RequestRedraw();
		#region Implementation of IServiceProvider and IWindowsFormsEditorService
		/// <summary>
		/// Implements the GetService method of IServiceProvider, so that the object
		/// can provide editing services
		/// </summary>
		public abstract object GetService(Type serviceType);
		public abstract void DropDownControl(Control control);
		public abstract void CloseDropDown();
		public abstract DialogResult ShowDialog(Form dialog);
		#endregion
		/// <summary>
		/// These three return the controls that host headings, labels and values. Items forward the
		/// request to their parent, so only the grid answers it.
		/// </summary>
		public abstract Control getCategoryParent(GridItem item);
		public abstract Control getLabelParent(GridItem item);
		public abstract Control getValueParent(GridItem item);
		#endregion
		#region Static Functions
		/// <summary>
		/// Any text that parses as a double counts, including "1e5", "NaN" and group separators
		/// under the current culture. A null value throws before any parse.
		/// </summary>
		public static Boolean isNumeric(object value)
		{
			Double val;
			// Parsing follows the current culture, so the same text can pass on one machine and
			// fail on another.
			return Double.TryParse(value.ToString(), out val);
		}
		/// <summary>
		/// Char, Boolean and DateTime are left out, so they get their own editors instead of a
		/// number box.
		/// </summary>
		public static Boolean isNumericType(Type valType)
		{
			Boolean retval;
			try
			{
				// Enums map to their underlying integral TypeCode, so an enum type passes here.
				// Callers that treat enums differently must test for them first.
				TypeCode thisCode = Type.GetTypeCode(valType);
				switch (thisCode)
				{
					case TypeCode.SByte:
					case TypeCode.Byte:
					case TypeCode.Int16:
					case TypeCode.UInt16:
					case TypeCode.Int32:
					case TypeCode.UInt32:
					case TypeCode.Int64:
					case TypeCode.UInt64:
					case TypeCode.Single:
					case TypeCode.Double:
					case TypeCode.Decimal:
						retval = true;
						break;
					default:
						retval = false;
						break;
				}
			}
			catch
			{
				retval = false;
			}

			return retval;
		}
		/// <summary>
		/// Fails on decimal points and on values beyond the Int64 range, such as large UInt64 text.
		/// </summary>
		public static Boolean isInteger(object value)
		{
			Int64 val;
			return Int64.TryParse(value.ToString(), out val);
		}
		public static Boolean isIntegerType(Type valType)
		{
			Boolean retval;
			try
			{
				TypeCode thisCode = Type.GetTypeCode(valType);
				switch (thisCode)
				{
					case TypeCode.SByte:
					case TypeCode.Byte:
					case TypeCode.Int16:
					case TypeCode.UInt16:
					case TypeCode.Int32:
					case TypeCode.UInt32:
					case TypeCode.Int64:
					case TypeCode.UInt64:
						retval = true;
						break;
					default:
						retval = false;
						break;
				}
			}
			catch
			{
				retval = false;
			}

			return retval;
		}
		#endregion
		#region Public Properties
		public virtual string Description
		{
			get
			{
				// A null description reads as the empty string, so callers can compare against ""
				// without a null check.
				if (mDesc == null)
				{
					mDesc = "";
				}
				return mDesc;
			}
			set
			{
				mDesc = value;
			}
		}
		public virtual Boolean Hidden
		{
			get
			{
				return mHidden;
			}
			set
			{
				// Store the new state before Refresh, because the refresh reads Hidden.
				mHidden = value;
				Refresh();
			}
		}
		public virtual Boolean Selected
		{
			get
			{
				return mSelected;
			}
			set
			{
				mSelected = value;
			}
		}
		public virtual object DefaultValue
		{
			get
			{
				return mDefaultValue;
			}
			set
			{
				mDefaultValue = value;
			}
		}
		#endregion
	}  // end class GridItem
}  // end namespace OpenPGrid
