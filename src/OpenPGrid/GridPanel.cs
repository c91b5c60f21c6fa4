using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Drawing;
using System.Collections.Generic;

namespace OpenPGrid
{
	/// <summary>
	/// Manages information about a category panel that will display on the grid.
	/// </summary>
	class GridPanel : GridItem
	{
		/// <summary>
		/// This is the title label item of the panel.
		/// </summary>
		private Label lblTitle;
		/// <summary>
		/// This is the button the user can click to expand
		/// the panel and view the child items.
		/// </summary>
		private Button btnExpand;
		/// <summary>
		/// List of child items within this panel.
		/// </summary>
		private List<GridItem> mChildren;
		/// <summary>
		/// Receives every call this panel forwards upward: services, dialogs, drop-downs, value
		/// access and redraws.
		/// </summary>
		private OPGridContainer mParent;
		/// <summary>
		/// Indicates whether or not the item is expanded and visible.
		/// </summary>
		private Boolean mCollapsed;
		/// <summary>
		/// Stops re-entry while the children refresh, because a child's Refresh calls back into
		/// this panel's Refresh.
		/// </summary>
		private Boolean refreshing;
		private Boolean mDisposed;

		#region Constructor, Init, Dispose
		/// <summary>
		/// Default Constructor
		/// </summary>
		public GridPanel()
		{
			mCollapsed = false;
			lblTitle = new Label();
			btnExpand = new Button();
			mChildren = new List<GridItem>();
			mDisposed = false;
		}
		public override void initialize(ref PropertyDescriptor newProp, OPGridContainer container)
		{
			initialize(container);
		}
		public void initialize(OPGridContainer container)
		{
			ImageList il = new ImageList();
			// The icons are read as manifest resources relative to this type's namespace. A
			// missing resource throws here, before any control is parented.
			il.Images.Add("Collapsed", new Icon(this.GetType(), "icoCollapsed.ico"));
			il.Images.Add("Expanded", new Icon(this.GetType(), "icoExpanded.ico"));
			mParent = container;
			// The heading goes on the category host and the expand button on the label host, so
			// the two may belong to different parent controls.
			lblTitle.Parent = mParent.getCategoryParent(this);
			lblTitle.BorderStyle = BorderStyle.FixedSingle;
			lblTitle.AutoEllipsis = true;
			btnExpand.Parent = mParent.getLabelParent(this);
			btnExpand.FlatStyle = FlatStyle.Flat;
			btnExpand.ImageAlign = ContentAlignment.MiddleCenter;
			btnExpand.ImageList = il;
			btnExpand.Click += new EventHandler(btnExpandClick);
		}
		public override void Dispose()
		{
			this.mDisposed = true;
			if (this.lblTitle != null)
			{
				this.lblTitle.Dispose();
				this.lblTitle = null;
			}
			if (this.btnExpand != null)
			{
				this.btnExpand.Dispose();
				this.btnExpand = null;
			}
			for (Int32 i = 0; i < mChildren.Count; i++)
			{
				mChildren[i].Dispose();
			}
			mChildren.Clear();
		}
		public override Boolean Disposed()
		{
			return this.mDisposed;
		}
		#endregion
		#region Properties
		/// <summary>
		/// Returns the name of the panel.
		/// </summary>
		public override string DisplayName
		{
			get
			{
				if (lblTitle != null)
				{
					return this.lblTitle.Text;
				}
				return "";
			}
			set
			{
				if (lblTitle != null)
				{
					lblTitle.Text = value;
				}
			}
		}
		/// <summary>
		/// This property is overridden to always return null because the
		/// panels that we draw aren't associated with a property.
		/// </summary>
		public override PropertyDescriptor Property
		{
			get
			{
				return null;
			}
		}
		/// <summary>
		/// Returns the location that the bottom edge of this
		/// panel would occupy.
		/// </summary>
		public override Int32 Bottom
		{
			get
			{
				// Throws once the panel is disposed, because lblTitle is then null.
				Int32 retval = lblTitle.Top;
				retval += Height;
				return retval;
			}
		}
		/// <summary>
		/// Returns the height of this item.
		/// </summary>
		public override Int32 Height
		{
			get
			{
				if (this.Hidden)
				{
					return 0;
				}
				if (lblTitle != null)
				{
					return getChildHeight() + lblTitle.Height;
				}
				return getChildHeight();
			}
			set
			{
				// Height cannot be set directly. Any value of zero or less collapses the panel and
				// any positive value expands it.
				if (value <= 0)
				{
					Collapsed = true;
				}
				else
				{
					Collapsed = false;
				}
			}
		}
		/// <summary>
		/// This property toggles the PROPERTY we selected not the label.
		/// </summary>
		public override Boolean Selected
		{
			get
			{
				return base.Selected;
			}
			set
			{
				// Deselecting the panel clears every child's selection as well. Selecting it does
				// not select any child.
				if (value == false)
				{
					for (Int32 x = 0; x < mChildren.Count; x++)
					{
						mChildren[x].Selected = false;
					}
				}
				base.Selected = value;
			}
		}
		/// <summary>
		/// Property that returns whether or not the panel is collapsed.
		/// </summary>
		public Boolean Collapsed
		{
			get
			{
				return mCollapsed;
			}
			set
			{
				if (value)
				{
					btnExpand.ImageKey = "Collapsed";
				}
				else
				{
					btnExpand.ImageKey = "Expanded";
				}
				// Hiding the children makes each of them refresh. The redraw below then lays them
				// out again.
				for (Int32 i = 0; i < mChildren.Count; i++)
				{
					mChildren[i].Hidden = value;
				}
				mCollapsed = value;
				RequestRedraw();
			}
		}
		/// <summary>
		/// How many child items are associated with this panel?
		/// </summary>
		public Int32 NumChildren
		{
			get
			{
				return mChildren.Count;
			}
		}
		#endregion
		/// <summary>
		/// This function is overridden in the GridPanel in order to communicate
		/// back up the tree to the grid itself.
		/// </summary>
		public override void DropDownControl(Control control)
		{
			mParent.DropDownControl(control);
		}
		public override void CloseDropDown()
		{
			mParent.CloseDropDown();
		}
		public override DialogResult ShowDialog(Form dialog)
		{
			return mParent.ShowDialog(dialog);
		}
		public override Control getCategoryParent(GridItem item)
		{
			return mParent.getCategoryParent(item);
		}
		public override Control getLabelParent(GridItem item)
		{
			return mParent.getLabelParent(item);
		}
		public override Control getValueParent(GridItem item)
		{
			return mParent.getValueParent(item);
		}
		public override object getPropertyValue(PropertyDescriptor prop)
		{
			return mParent.getPropertyValue(prop);
		}
		public override Boolean setPropertyValue(PropertyDescriptor prop, object value)
		{
			return mParent.setPropertyValue(prop, value);
		}
		/// <summary>
		/// This function overrides the Parent version of the same name in order
		/// to send the request further up the tree and to the form level container
		/// of the grid.
		/// </summary>
		public override object GetService(Type serviceType)
		{
			// If the caller asks for an editor service, this panel answers it itself. Any other
			// service request is passed up to the grid.
			if (serviceType.IsAssignableFrom(this.GetType()))
			{
				return this;
			}
			return mParent.GetService(serviceType);
		}
		public override void SelectGridItem(GridItem value)
		{
			mParent.SelectGridItem(value);
		}
		/// <summary>
		/// Draws this panel to the grid.
		/// </summary>
		/// <param name="top">The pixel location where this panel's top edge
		/// should appear/begin at.</param>
		/// <param name="left">The pixel location where this panel's left edge
		/// should appear/begin at.</param>
		/// <param name="lblWidth">Width of the label item in this panel.</param>
		/// <param name="valWidth">Width of the value (child) items in this panel.</param>
		public override void Draw(Int32 top, Int32 left, Int32 lblWidth, Int32 valWidth)
		{
			if (mDisposed)
			{
				return;
			}
			btnExpand.Top = top;
			btnExpand.Left = left;
			// Worked example: a parent width of 300 with a scroll width of 17 gives a heading
			// width of 300 - 16 - 17 = 267.
			btnExpand.Width = 16;
			lblTitle.Top = top;
			lblTitle.Left = btnExpand.Right;
			lblTitle.Width = lblTitle.Parent.Width - btnExpand.Width - OpenPGrid.scrollWidth;
			lblTitle.BringToFront();
			if (this.Collapsed)
			{
				btnExpand.ImageKey = "Collapsed";
			}
			else
			{
				btnExpand.ImageKey = "Expanded";
			}
			if (this.Hidden)
			{
				btnExpand.Visible = false;
				btnExpand.Height = 0;
				lblTitle.Visible = false;
				lblTitle.Height = 0;
			}
			else
			{
				btnExpand.Visible = true;
				btnExpand.Height = OpenPGrid.charHeight + OpenPGrid.charPadding;
				lblTitle.Visible = true;
				lblTitle.Height = OpenPGrid.charHeight + OpenPGrid.charPadding;
			}

			for (Int32 i = 0; i < mChildren.Count; i++)
			{
				// The first child starts under the heading and each later child starts under the
				// one before it. Every level is indented 5 px and loses 5 px of width.
				if (i == 0)
				{
					mChildren[i].Draw(lblTitle.Bottom, left + 5, lblWidth - 5, valWidth - 5);
				}
				else
				{
					mChildren[i].Draw(mChildren[i - 1].Bottom, left + 5, lblWidth - 5, valWidth - 5);
				}
			}
		}
		public override void Refresh()
		{
			if (mDisposed)
			{
				return;
			}
			if (!refreshing)
			{
				refreshing = true;
				lblTitle.Refresh();
				for (Int32 i = 0; i < mChildren.Count; i++)
				{
					mChildren[i].Refresh();
				}
				refreshing = false;
			}
		}
		public override void RequestRedraw()
		{
			mParent.RequestRedraw();
		}
		#region Functions to handle the order in which child items are added to the grid.
		public void addChild(ref GridItem newChild)
		{
			mChildren.Add(newChild);
		}
		public GridItem getChild(Int32 index)
		{
			if (index < mChildren.Count && index >= 0)
			{
				return mChildren[index];
			}
			return null;
		}
		public GridItem removeChild(Int32 index)
		{
			if (index < mChildren.Count && index >= 0)
			{
				GridItem retval = mChildren[index];
				mChildren.RemoveAt(index);
				return retval;
			}
			return null;
		}
		#endregion
		#region Sort routines to handle ordering the child items predictably on the grid.
		public void qSort()
		{
			// Replaces the list with a new sorted one. Callers that held the old list keep the
			// unsorted order.
			mChildren = qSort(mChildren);
		}
		public void qSort(Int32 start)
		{
			Int32 length = mChildren.Count - start;
			if (length > 0)
			{
				qSort(start, length);
			}
		}
		/// <summary>
		/// Sorts only the range [start, start+length) and keeps the items on either side in place.
		/// Out-of-range arguments throw ArgumentException from GetRange.
		/// </summary>
		public void qSort(Int32 start, Int32 length)
		{
			List<GridItem> lstg1 = new List<GridItem>();
			Int32 end;
			List<GridItem> sorted = new List<GridItem>();
			List<GridItem> tg3 = new List<GridItem>();
			List<GridItem> retlst = new List<GridItem>();
			if (start > 0)
			{
				sorted.AddRange(mChildren.GetRange(0, start));
			}
			sorted.AddRange(qSort(mChildren.GetRange(start, length)));
			end = start + length;
			if (end < mChildren.Count)
			{
				sorted.AddRange(mChildren.GetRange(end, mChildren.Count - end));
			}

			mChildren = sorted;
		}
		/// <summary>
		/// Sorts by DisplayName using culture-aware CompareTo. The input list is changed and should
		/// not be reused. Items with equal names all go to the left of the pivot.
		/// </summary>
		public static List<GridItem> qSort(List<GridItem> values)
		{
			Int32 mid;
			GridItem pivot, temp;
			Int32 i = 0;
			if (values == null || values.Count <= 1)
			{
				return values; // list is null or has one element
			}
			// The middle element is moved to the end as the pivot, so the scan below only covers
			// the elements before it.
			mid = values.Count / 2;
			pivot = values[mid];
			values.RemoveAt(mid);
			values.Add(pivot);

			List<GridItem> less, more;

			// Each element greater than the pivot is rotated to the end. i advances only for
			// elements kept on the left, so after Count-1 steps the larger elements sit after the
			// pivot.
			for (Int32 j = 0; j < values.Count - 1; j++)
			{
				if (values[i].DisplayName.CompareTo(pivot.DisplayName) > 0)
				{
					temp = values[i];
					values.RemoveAt(i);
					values.Add(temp);
				}
				else
				{
					i++;
				}
			} // for j
			mid = values.IndexOf(pivot);
			if (mid != 0)
			{
				less = values.GetRange(0, mid);
				values.RemoveRange(0, mid);

				less = qSort(less);
			}
			else
			{
				less = new List<GridItem>();
			}

			// After the left part has been removed, the pivot is at index 0. Dropping it leaves
			// only the larger elements.
			values.RemoveAt(0);
			more = qSort(values);

			List<GridItem> retval = new List<GridItem>();
			retval.AddRange(less);
			retval.Add(pivot);
			retval.AddRange(more);
			return retval;
		}
		#endregion
		private Int32 getChildHeight()
		{
			Int32 retval = 0;
			if (Collapsed || Hidden)
			{
				return 0;
			}
			for (Int32 i = 0; i < mChildren.Count; i++)
			{
				retval += mChildren[i].Height;
			}
			return retval;
		}
		private void btnExpandClick(object sender, EventArgs e)
		{
			CloseDropDown();
			if (Collapsed)
			{
				Collapsed = false;
			}
			else
			{
				Collapsed = true;
			}
		}
	}  // end class GridPanel
}  // end namespace
