/*
 * Shows a property that has sub-properties as a collapsible group: a header row for the property
 * itself, plus one indented row for each child property, sorted by display name. Reads and writes
 * of a child value go through the object that the header property holds, and that object is then
 * written back through the container. Layout, dialogs, drop-downs, services and redraw requests
 * are passed on to the owning OPGridContainer. initialize must run before Draw, Bottom or Height,
 * because those use the header row and the container it sets.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.Windows.Forms.Design;
using System.Xml.XPath;
using System.Drawing.Design;
using System.Security.Permissions;
using System.Reflection;

namespace OpenPGrid {
    /// <summary>
    /// Acts as a GridItem for its own children, so the children call back into it as their
    /// container, the same way top-level items call the grid.
    /// </summary>
    internal class NestedGrid : GridItem {
        private Button btnExpand;
        /// <summary>
        /// Header row built from the nested property's own descriptor; its name, position and
        /// height stand for the whole group.
        /// </summary>
        private SingleItem parentItem;
        /// <summary>
        /// Child rows in display order; the sort overloads replace this list rather than reordering
        /// it in place.
        /// </summary>
        private List<GridItem> mChildren;

        private OPGridContainer mParent;
        private bool mCollapsed;
        /// <summary>
        /// Stops a child's refresh from starting this group's refresh again while one is already
        /// running.
        /// </summary>
        private bool refreshing;
        private bool mDisposed;

        public NestedGrid() {
            mCollapsed = false;
            btnExpand = new Button();
            mChildren = new List<GridItem>();
            mDisposed = false;
        }

        /// <summary>
        /// Builds the header row, the expand button and one SingleItem for each child descriptor,
        /// then sorts the children alphabetically.
        /// </summary>
        public override  void initialize(ref PropertyDescriptor newProp, OPGridContainer container) {
            PropertyDescriptorCollection props;
            GridItem control = null;
            ImageList imgList = new ImageList();

            // The keys "Collapsed" and "Expanded" are the ImageKey values that the Collapsed
            // setter and Draw switch between.
            imgList.Images.Add("Collapsed", new Icon(GetType(), "icoCollapsed.ico"));
            imgList.Images.Add("Expanded", new Icon(GetType(), "icoExpanded.ico"));

            mParent = container;
            parentItem = new SingleItem();
            parentItem.initialize(ref newProp, this);

            // The button sits on the same control as the labels, so it lines up with the label
            // column.
            btnExpand.Parent = getLabelParent(this);
            btnExpand.FlatStyle = FlatStyle.Flat;
            btnExpand.ImageAlign = ContentAlignment.MiddleCenter;
            btnExpand.ImageList = imgList;
            btnExpand.Click += new EventHandler(btnExpandClick);

            // GetChildProperties can return null, in which case the group has a header row and no
            // children.
            props = newProp.GetChildProperties();
            if (props != null) {
                for (int i = 0; i < props.Count; i++) {
                    try {
                        PropertyDescriptor desc = props[i];
                        control = new SingleItem();
                        mChildren.Add(control);

                        // The child is added before it is initialized, so that when initialization
                        // throws, the catch block can find it, remove it and dispose it, and the
                        // remaining properties are still loaded.
                        control.initialize(ref desc, this);
                    }
                    catch {
                        if (control != null && mChildren.Contains(control)) {
                            mChildren.Remove(control);
                            control.Dispose();
                        }
                    }
                }
            }

            // Sorting happens after every child is added, because the display order depends on
            // each DisplayName set during initialize.
            this.qSort();
        }

        /// <summary>
        /// Setting the flag first makes Draw and Refresh return at once from now on, even if
        /// something calls them during teardown.
        /// </summary>
        public override void Dispose() {
            mDisposed = true;
            if (parentItem != null) {
                parentItem.Dispose();
                parentItem = null;
            }
            if (btnExpand != null) {
                btnExpand.Dispose();
                btnExpand = null;
            }
            for (int i = 0; i < mChildren.Count; i++) {
                mChildren[i].Dispose();
            }
            mChildren.Clear();
        }

        public override bool Disposed() {
            return mDisposed;
        }
        /// <summary>
        /// Returns an empty string once the header has been disposed; the sort compares groups by
        /// this name.
        /// </summary>
        public override string DisplayName {
            get {
                if (parentItem != null)
                    return parentItem.DisplayName;
                else
                    return "";
            }
            set {
                if (parentItem != null)
                    parentItem.DisplayName = value;
            }
        }
        public override PropertyDescriptor Property {
            get {
                // The group exposes no descriptor of its own, so a container lookup by descriptor
                // never matches the group itself; it matches only its header or child rows.
                return null;
            }
        }
        /// <summary>
        /// Collapsed or hidden groups add 0 here, so the next item starts right under the header
        /// row.
        /// </summary>
        public override int Bottom {
            get {
                int bottom = parentItem.Bottom;
                bottom += getChildHeight();
                return bottom;
            }
        }

        public override int Height {
            get {
                if (Hidden)
                    return 0;
                else
                    return getChildHeight() + parentItem.Height;
            }
            set {
                // Any height of zero or below collapses the group, and any positive value expands
                // it; the number itself is not kept.
                if (value <= 0) {
                    Collapsed = true;
                } else
                    Collapsed = false;
            }
        }


        /**
            * Collapsed is the property that determines if we are showing
            * our children or not.
            *
            * Collapsed = Hiding children
            * Expanded = ** NOT ** Hiding children
            */
        public bool Collapsed {
            set {
                if (value)
                    btnExpand.ImageKey = "Collapsed";
                else
                    btnExpand.ImageKey = "Expanded";

                // Hides or shows every child; getChildHeight checks Collapsed as well, so
                // collapsed children also count as height 0.
                for (int i = 0; i < mChildren.Count; i++) {
                    mChildren[i].Hidden = value;
                }

                mCollapsed = value;
                RequestRedraw();
            }
            get {
                return mCollapsed;
            }
        }
        public int NumChildren {
            get {
                return mChildren.Count;
            }
        }

        public override bool Selected {
            set {
                // Deselecting the group also deselects every child, but selecting the group leaves
                // the children as they are.
                if (!value) {
                    for (int i = 0; i < mChildren.Count; i++) {
                        mChildren[i].Selected = false;
                    }
                }

                base.Selected = value;
            }
            get {
                return base.Selected;
            }
        }
        /// <summary>
        /// Called by the child so that they can open a dialog to change their values
        /// </summary>
        public override void DropDownControl(Control control) {
            // Children call these methods on the group as their container, and the group passes
            // each one on to the real grid.
            mParent.DropDownControl(control);
        }
        public override void CloseDropDown() {
            mParent.CloseDropDown();
        }

        public override DialogResult ShowDialog(Form dialog) {
            return mParent.ShowDialog(dialog);
        }
        public override Control getCategoryParent(GridItem item) {
            return mParent.getCategoryParent(item);
        }
        public override Control getLabelParent(GridItem item) {
            return mParent.getLabelParent(item);
        }
        public override Control getValueParent(GridItem item) {
            return mParent.getValueParent(item);
        }

        //Get the current value of a property.
        public override object getPropertyValue(PropertyDescriptor prop) {
            //If we are a child, get our value
            for (int i = 0; i < mChildren.Count; i++) {
                // Children are matched by descriptor reference. For a child's property, the value
                // is read from the composite object that the header property holds in the
                // container, not from the container directly.
                if (mChildren[i].Property == prop) {
                    object value = mParent.getPropertyValue(parentItem.Property);
                    return prop.GetValue(value);
                }
            }

            return mParent.getPropertyValue(prop);
        }

        //routs property changes to the scrolling panel.
        public override bool setPropertyValue(PropertyDescriptor prop, object value) {
            for (int i = 0; i < mChildren.Count; i++) {
                if (mChildren[i].Property == prop) {
                    // The composite is fetched, changed, then written back through the header's
                    // property. For a boxed struct such as a size or point, the change only
                    // reaches the container through that final write.
                    object composite = mParent.getPropertyValue(parentItem.Property);
                    prop.SetValue(composite, value);
                    return mParent.setPropertyValue(parentItem.Property, composite);
                }
            }
            return mParent.setPropertyValue(prop, value);
        }

        public override Object GetService(Type serviceType) {
            // A request for NestedGrid or any base type of it returns this group; all other
            // service types go to the container.
            if (serviceType.IsAssignableFrom(GetType()))
                return this;
            return mParent.GetService(serviceType);
        }

        public override void SelectGridItem(GridItem value) {
            mParent.SelectGridItem(value);
        }

        public override void Draw(int top, int left, int lblWidth, int valWidth) {
            if (mDisposed)
                return;

            btnExpand.Top = top;
            btnExpand.Left = left;
            // The button is a fixed 16 pixels wide, and that width is taken off the header's label
            // width at the call below.
            btnExpand.Width = 16;
            if (Collapsed)
                btnExpand.ImageKey = "Collapsed";
            else
                btnExpand.ImageKey = "Expanded";

            if (Hidden) {
                btnExpand.Visible = false;
                btnExpand.Height = 0;
                parentItem.Hidden = true;
            } else {
                btnExpand.Visible = true;
                // A visible button is one text row high, matching a single row; hidden groups
                // shrink it to 0.
                btnExpand.Height = OpenPGrid.charHeight + OpenPGrid.charPadding;
                parentItem.Hidden = false;
            }

            // The header is laid out first, because the first child's top is taken from the
            // header's Bottom.
            parentItem.Draw(top, left, lblWidth - btnExpand.Width, valWidth);

            for (int i = 0; i < mChildren.Count; i++) {
                // Children stack one under another, each starting at the previous row's Bottom and
                // indented 5 pixels. For example, a header at top 0 with height 20 puts child 0 at
                // 20, and if child 0 is 20 high, child 1 goes at 40.
                if (i == 0) { //First child
                    mChildren[i].Draw(parentItem.Bottom, left + 5, lblWidth - 5, valWidth - 5);
                } else {
                    mChildren[i].Draw(mChildren[i - 1].Bottom, left + 5, lblWidth - 5, valWidth - 5);
                }
            }
        }

        public override void Refresh() {
            if (mDisposed)
                return;

            // A nested call made while a refresh is running returns without doing anything.
            if (!refreshing) {
                refreshing = true;

                parentItem.Refresh();

                for (int i = 0; i < mChildren.Count; i++) {
                    mChildren[i].Refresh();
                }

                refreshing = false;
            }
        }

        public override void RequestRedraw() {
            mParent.RequestRedraw();
        }


        /// <summary>
        /// Add a child grid item to us
        /// </summary>
        public void addChild(ref GridItem newChild) {
            // Appends without sorting; call a qSort overload afterwards if the children should be
            // in alphabetical order.
            mChildren.Add(newChild);
        }

        /// <summary>
        /// Return the indexed child memeber. Null if not there
        /// </summary>
        public GridItem getChild(int index) {
            // An index outside 0 to Count-1 gives null instead of an exception; removeChild below
            // works the same way.
            if (index < mChildren.Count && index >= 0) {
                return mChildren[index];
            }
            return null;
        }

        /// <summary>
        /// Remove a specific child memeber. Return the item removed. Null if it wasn't there.
        /// </summary>
        public GridItem removeChild(int index) {
            if (index < mChildren.Count && index >= 0) {
                GridItem item = mChildren[index];
                mChildren.RemoveAt(index);
                return item;
            }
            return null;
        }

        /// <summary>
        /// Do a quick sort on the item names
        /// </summary>
        public void qSort() {
            mChildren = qSort(mChildren);
        }

        /// <summary>
        /// Do a quick sort from a given start point
        /// </summary>
        public void qSort(int start) {
            // Sorts from start to the end of the list. With 5 children, qSort(2) sorts indices 2
            // to 4, and a start at or past Count does nothing.
            int length = mChildren.Count - start;
            if (length > 0)
                this.qSort(start, length);
        }

        /// <summary>
        /// Do a quick sort from the given start point and only do the number of items specified by length
        /// </summary>
        public void qSort(int start, int length) {
            int end;
            List<GridItem> sorted = new List<GridItem>();
            // Items before start are copied unchanged; the sorted range follows, then the
            // untouched tail after start+length.
            if (start > 0)
                sorted.AddRange(mChildren.GetRange(0, start));

            sorted.AddRange(qSort(mChildren.GetRange(start, length)));
                
            end = start + length;
            if (end < mChildren.Count)
                sorted.AddRange(mChildren.GetRange(end, mChildren.Count - end));

            mChildren = sorted;
        }

        /// <summary>
        /// Sort a list of GridItems
        /// From Wikipedia - http://en.wikipedia.org/wiki/Quicksort
        /// </summary>
        public static List<GridItem> qSort(List<GridItem> values) {
            // Returns a new sorted list and empties the list passed in, so the caller must use the
            // return value. Names are compared with string.CompareTo.
            int pivot;
            GridItem tmp;
            int cnt = 0;
            if (values == null || values.Count <= 1)
                return values;

            //Get the list sorted into less and more than the pivot
            pivot = values.Count / 2;
            GridItem pivotValue = values[pivot];
            values.RemoveAt(pivot);
            values.Add(pivotValue);
            // cnt marks the first item not yet known to be ≤ the pivot. A larger item is moved to
            // the end, and cnt stays put so the item that slides into that slot is checked next.
            // For example, [C,A,B] gives pivot A and list [C,B,A], then [B,A,C], then [A,C,B].
            for (int j = 0; j < values.Count - 1; j++) {
                if (values[cnt].DisplayName.CompareTo(pivotValue.DisplayName) > 0) {
                    tmp = values[cnt];
                    values.RemoveAt(cnt);
                    values.Add(tmp);
                } else
                    cnt++;
            }
            // After the loop the pivot sits between the ≤ items and the > items; equal names stay
            // on the ≤ side.
            pivot = values.IndexOf(pivotValue);
            List<GridItem> less;
            if (pivot != 0) {
                less = values.GetRange(0, pivot);
                values.RemoveRange(0, pivot);
                less = qSort(less);
            } else
                less = new List<GridItem>();
            // With the ≤ items removed, the pivot is at index 0, and what is left after removing
            // it is the > group.
            values.RemoveAt(0);

            //Sort the more than group
            List<GridItem> more = qSort(values);

            //Add them all together to make a sorted list
            List<GridItem> sorted = new List<GridItem>();
            sorted.AddRange(less);
            sorted.Add(pivotValue);
            sorted.AddRange(more);

            return sorted;
        }

        /// <summary>
        /// Get the total height of the children
        /// </summary>
        private int getChildHeight() {
            // A collapsed or hidden group contributes no child height; otherwise this is the sum
            // of the children's Height values, and those values are 0 for hidden children.
            int height = 0;

            if (Collapsed || Hidden)
                return 0;

            for (int i = 0; i < mChildren.Count; i++) {
                height += mChildren[i].Height;
            }
            return height;
        }


        /// <summary>
        /// Toggling goes through the Collapsed setter, which updates the icon, the visibility of
        /// the children and the redraw request.
        /// </summary>
        private void btnExpandClick(object sender, EventArgs e) {
            if (Collapsed)
                Collapsed = false;
            else
                Collapsed = true;
        }
    }
}
