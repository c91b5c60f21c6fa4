using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Reflection;
using System.IO;
using System.Xml.XPath;
using System.Xml;
using System.Threading;

namespace OpenPGrid
{
    ///<summary>OpenPGrid: A Property Grid project that aims to mimic the functionality of the standard .NET
    ///Property Grid, and provides the end user with more customization capabilities.</summary>
    public class OpenPGrid:UserControl, OPGridContainer, IWindowsFormsEditorService, ITypeDescriptorContext, IServiceProvider
    {
        ///<summary>Private container, instantiated with the component type.</summary>
        private IContainer components;

        ///<summary>ComboBox for selecting a sorter to use on the loaded properties.</summary>
        private ComboBox cboSortType;
        
        public delegate void ValueChangedEventHandler(object sender, OPGridValueChangedEventArgs e);

        /// <summary>
        /// Event fired when a value on the grid is changed.
        /// </summary>
        public event ValueChangedEventHandler OPGridValueChanged;

        /// <summary>
        /// Event which fires a notification to all subscribers that the value of a grid item was changed.
        /// </summary>
        /// <param name="e">Arguments containing old, new, and the changed PropertyDescriptor</param>
        protected virtual void ValueChanged(OPGridValueChangedEventArgs e)
        {
            if (OPGridValueChanged != null)
            {
                OPGridValueChanged(this, e);
            }
        }

        /// <summary>
        /// Child class defining the arguments passed by the event OPGridValueChanged.
        /// </summary>
        public class OPGridValueChangedEventArgs: EventArgs
        {
            private object mOldVal;
            private object mNewVal;
            private PropertyDescriptor mProp;

            /// <summary>
            /// Public constructor method for the event.
            /// </summary>
            /// <param name="oldVal">Old Value of the property.</param>
            /// <param name="newVal">New Value of the property.</param>
            /// <param name="prop">Property which has been updated.</param>
            public OPGridValueChangedEventArgs(object oldVal, object newVal, PropertyDescriptor prop)
            {
                this.mOldVal = oldVal;
                this.mNewVal = newVal;
                this.mProp = prop;
            }

            ///<summary>Value of the property before the changed event was fired.</summary>
            public object OldVal
            {
                get
                {
                    return this.mOldVal;
                }
            }

            ///<summary>Value of the property after the changed event was fired.</summary>
            public object NewVal
            {
                get
                {
                    return mNewVal;
                }
            }

            ///<summary>The property whose value has been changed.</summary>
            public PropertyDescriptor ChangedProp
            {
                get
                {
                    return mProp;
                }
            }
        }

        ///<summary>Label defining the name of the currently selected grid item.  Sits below the name/value boxes in the hSplit
        ///bar as the top row of the description sides of the hbar.</summary>
        private Label lblSelName;

        ///<summary>Hsplit sits directly below the sorter combobox and contains all the grid items and the description area
        ///for the currently selected propert.  Wherease the vsplit is responsible for splitting then name/value areas of the
        ///properties, the hsplit sits between the property window and the description window</summary>
        private SplitContainer hSplit;

        ///<summary>Vsplit is contained in the top part of the hsplit, and puts a splitter between the name and value columns.
        ///</summary>
        private SplitContainer vSplit;

        ///<summary>Textbox containing the property descriptor for the currently selected grid item, or a default message if
        ///nothing is selected.</summary>
        private TextBox txtDesc;

        ///<summary>Static int including the default character width measurement, used fior determining the size os certain
        ///grid items and column offsets</summary>
        public static int charWidth;

        ///<summary>Static int defining the default character height, similar to character width but used in fewer places
        ///across not only this project, but other project utilizing this static variable.</summary>
        public static int charHeight;

        ///<summary>Static int representing the width of the vertical scrollbar.</summary>
        public static int scrollWidth;

        ///<summary>Padding controlling the part of each grid item which occupy column fill space between, instead of the 
        ///value/name.</summary> 
        public static int charPadding;

        ///<summary>Private flag designed to make sure that another item is not used to refresh a second time instead of the
        ///item which called a refresh() on the control to begin.  Ensures that a refresh called internally, by another item
        ///is ignored, instead of causing system crash due to continuous toggling of refresh flags across items in other objects </summary>
        private bool refreshing;

        /// <summary>
        /// Private flag defining wheather or not the control has already begun a draw() execution, and is in the process of
        /// calling further inner loops.  This is to prevent the system from crashing if one of the inner loops tries to call
        /// the same draw() method again, which would toggle hte drawing state forcing the first one out of sequence
        /// </summary>
        private bool drawing;

        ///<summary>Vscrollbar connected to the right side of the value column, to which is changed will display more grid
        ///items, which could not otherwise fit on the control.  This value is recalculated to ensure that the scrollbar
        ///itself needs to be shown whenver a property is changed or the control is resized</summary>
        private VScrollBar vscrValues;

        ///<summary>Label on the value window of the grid containing the name/Property displayed for every item in the grid</summary>
        private Label lblProp;

        ///<summary>Label on the property side of the grid which contains the names of the listed porperties for each item.
        ///</summary>
        private Label lblValue;

        ///<summary>List containing the grid items that the currnetly propert grid is calculating and displaying on the screen
        ///</summary>
        private List<GridItem> mProperties;

        ///<summary>List of all the currently selected objects whose properties are being displayed in the grid.  Singular entries
        ///are those objects which only have a selection of one</summary>
        private List<Object> mSelection;

        ///<summary>Listings for all the loaded sorters which can be selected in the dropdown and which will be used to sort
        ///the grid and group the properties accordingly.</summary>
        private List<PropertySorter> mSorters;

        /// <summary>
        /// Drop down panel in which will be initialized the grid items specialized controls created by any of the property editors.
        /// </summary>
        private DropDownForm dropDownPanel;


        ///<summary>Grid item representing the currently selected, by clicking on the gride or labeling area, of the grid.
        ///That property will hold the editor contained in OpenPGrdiForm.</summary>
        private GridItem selGridItem;

        /// <summary>
        ///Bool representing whether or not the user is currently trying to resize the hSplit, vSplit. Once this flag has been
        /// toggled it needs to trigger a redraw of the control only once, which does not continuously occur while the splitter
        /// movement remains active.
        /// </summary>
        private bool splitterMove;

        ///<summary>Flag representing whether or not a resize of the splitters needs to occur because one of the splitters has
        ///just been moved by the user.</summary>
        private bool resizeSplitters;

        /// <summary>
        /// Default constructor for the OpenPGrid control.
        /// </summary>
        public OpenPGrid()
        {
            // Set before InitializeComponent so that any draw() triggered while the child controls
            // are being built and wired returns at once; cleared again once the handlers and
            // labels are in place.
            drawing = true;

            InitializeComponent();

            //Get outer and inner sizes of a single character, which is needed for some calculations and control size settings
            using (TextBox txtCwidth = new TextBox() { Text = "WWWWWW", Margin = new Padding(0), 
                BorderStyle = BorderStyle.None })
            {
                String str = txtCwidth.Text;
                Font fnt = txtCwidth.Font;

                // Reading this.Handle forces the window handle to be created here in the
                // constructor so the font can be measured against a real device context.
                Graphics g = Graphics.FromHwnd(this.Handle);

                //draw the test string to the graphics surface to find out how large its bounding rectangle turns out to be
                SizeF strSize = g.MeasureString(str, fnt);

                //The total width needs to be recorded total and padded outside, as there is no way to control the inner padding
                charWidth = (int)(strSize.Width / str.Length);
                // charWidth is the average width of one 'W' in the default TextBox font, rounded
                // down; with a 42px wide six character string it is 7, which then gives
                // scrollWidth = (int)(1.5 * 7) = 10.
                charHeight = (int)g.MeasureString(str, fnt).Height;

                //Info button and scrollbar widths
                scrollWidth = (int)(1.5 * charWidth);

                //Inner string name, value column padding.
                charPadding = 5;
            }

            refreshing = false;

            mProperties = new List<GridItem>();
            mSelection = new List<object>();
            mSorters = new List<PropertySorter>();
            
            splitterMove = false;
            resizeSplitters = false;

            //Enable forced resize so that the gridview is redrawn whenever the control is resized
            this.ResizeRedraw = true;

            //All event handlers must be called such that when the control is resized it is properly redrawn.
            this.VisibleChanged += new EventHandler(invalidateHandler);
            this.Invalidated += new InvalidateEventHandler(invalidateHandler);
            vSplit.SplitterMoving += new SplitterCancelEventHandler(beginSplitterMove);
            vSplit.SplitterMoved += new SplitterEventHandler(splitterHandler);
            hSplit.SplitterMoving += new SplitterCancelEventHandler(beginSplitterMove);
            hSplit.SplitterMoved += new SplitterEventHandler(splitterHandler);
            vscrValues.ValueChanged += new EventHandler(scrollHandler);
            cboSortType.SelectedIndexChanged += new EventHandler(cboSortTypeChanged);
            
            lblProp.Text = "Name";
            lblValue.Text = "Value";

            drawing = false;
            
            loadSorters("");
        }

        /// <summary>
        /// Designer generated layout of the child controls.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboSortType = new ComboBox();
            this.hSplit = new SplitContainer();
            this.vSplit = new SplitContainer();
            this.lblProp = new Label();
            this.vscrValues = new VScrollBar();
            this.lblValue = new Label();
            this.lblSelName = new Label();
            this.txtDesc = new TextBox();
            this.hSplit.Panel1.SuspendLayout();
            this.hSplit.Panel2.SuspendLayout();
            this.hSplit.SuspendLayout();
            this.vSplit.Panel1.SuspendLayout();
            this.vSplit.Panel2.SuspendLayout();
            this.vSplit.SuspendLayout();
            this.SuspendLayout();
            // 
            // cboSortType
            // 
            this.cboSortType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSortType.Location = new Point(0, 0);
            this.cboSortType.MaxDropDownItems = 20;
            this.cboSortType.Name = "cboSortType";
            this.cboSortType.Size = new Size(86, 21);
            this.cboSortType.TabIndex = 0;
            // 
            // hSplit
            // 
            this.hSplit.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.hSplit.FixedPanel = FixedPanel.Panel2;
            this.hSplit.Location = new Point(0, 27);
            this.hSplit.Name = "hSplit";
            this.hSplit.Orientation = Orientation.Horizontal;
            this.hSplit.Panel1.Controls.Add(this.vSplit);
            this.hSplit.Panel2.BackColor = SystemColors.Control;
            this.hSplit.Panel2.Controls.Add(this.txtDesc);
            this.hSplit.Panel2.Controls.Add(this.lblSelName);
            this.hSplit.Size = new Size(86, 75);
            this.hSplit.SplitterDistance = 35;
            this.hSplit.TabIndex = 1;
            // 
            // vSplit
            // 
            this.vSplit.Dock = DockStyle.Fill;
            this.vSplit.FixedPanel = FixedPanel.Panel1;
            this.vSplit.Location = new Point(0, 0);
            this.vSplit.Name = "vSplit";
            this.vSplit.Panel1.BackColor = SystemColors.Control;
            this.vSplit.Panel1.Controls.Add(this.lblProp);
            this.vSplit.Panel2.BackColor = SystemColors.Control;
            this.vSplit.Panel2.Controls.Add(this.vscrValues);
            this.vSplit.Panel2.Controls.Add(this.lblValue);
            this.vSplit.Size = new Size(86, 35);
            this.vSplit.SplitterDistance = 35;
            this.vSplit.TabIndex = 0;
            // 
            // lblProp
            // 
            this.lblProp.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblProp.BorderStyle = BorderStyle.FixedSingle;
            this.lblProp.Location = new Point(0, 0);
            this.lblProp.Name = "lblProp";
            this.lblProp.Size = new Size(33, 15);
            this.lblProp.TabIndex = 0;
            this.lblProp.Text = "label1";
            // 
            // vscrValues
            // 
            this.vscrValues.Dock = DockStyle.Right;
            this.vscrValues.LargeChange = 50;
            this.vscrValues.Location = new Point(30, 0);
            this.vscrValues.Name = "vscrValues";
            this.vscrValues.Size = new Size(17, 35);
            this.vscrValues.SmallChange = 10;
            this.vscrValues.TabIndex = 1;
            // 
            // lblValue
            // 
            this.lblValue.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblValue.BorderStyle = BorderStyle.FixedSingle;
            this.lblValue.Location = new Point(0, 0);
            this.lblValue.Name = "lblValue";
            this.lblValue.Size = new Size(35, 15);
            this.lblValue.TabIndex = 0;
            this.lblValue.Text = "label2";
            // 
            // lblSelName
            // 
            this.lblSelName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblSelName.BorderStyle = BorderStyle.FixedSingle;
            this.lblSelName.Location = new Point(0, 0);
            this.lblSelName.Name = "lblSelName";
            this.lblSelName.Size = new Size(86, 17);
            this.lblSelName.TabIndex = 0;
            this.lblSelName.Text = "label3";
            // 
            // txtDesc
            // 
            this.txtDesc.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.txtDesc.BackColor = SystemColors.Control;
            this.txtDesc.BorderStyle = BorderStyle.None;
            this.txtDesc.Location = new Point(3, 20);
            this.txtDesc.Multiline = true;
            this.txtDesc.Name = "txtDesc";
            this.txtDesc.ReadOnly = true;
            this.txtDesc.ScrollBars = ScrollBars.Vertical;
            this.txtDesc.Size = new Size(80, 13);
            this.txtDesc.TabIndex = 1;
            // 
            // OpenPGrid
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.ControlDark;
            this.BorderStyle = BorderStyle.Fixed3D;
            this.Controls.Add(this.hSplit);
            this.Controls.Add(this.cboSortType);
            this.Name = "OpenPGrid";
            this.Size = new Size(86, 105);
            this.hSplit.Panel1.ResumeLayout(false);
            this.hSplit.Panel2.ResumeLayout(false);
            this.hSplit.Panel2.PerformLayout();
            this.hSplit.ResumeLayout(false);
            this.vSplit.Panel1.ResumeLayout(false);
            this.vSplit.Panel2.ResumeLayout(false);
            this.vSplit.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Releases the dropdown panel and the designer components.
        /// </summary>
        /// <param name="disposing">True when called from Dispose.</param>
        protected override void Dispose(bool disposing)
        {
            CloseDropDown();
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Private method for notifying the TypeDescriptor for the control that the current object calling for grid item
        /// services should be allowed to interact with property values through the editor tanks for UITypeEditors as well
        /// as other service types.
        /// </summary>
        /// <param name="serviceType">TYpe of service requested by an editor, such as a valueDecctionSerice for a UITypeEditor</param>
        /// <returns>Object with the desired inferface type for the requested service at runtime.</returns>
        public object GetService(Type serviceType)
        {
            if (serviceType.IsAssignableFrom(this.GetType()))
            {
                return this;
            }
            return base.GetService(serviceType);
        }

        /// <summary>
        /// Method for notifying the grid that a control of desired heigth top and offset right needs to be displayed in a
        /// dropdown panel beneath the currently selected grid item.
        /// </summary>
        /// <param name="control">Control to be displayed in the dropdown panel.</param>
        public void DropDownControl(Control control)
        {
            //Make sure another ddpanel isn't already open
            CloseDropDown();
            // Because CloseDropDown never sets the field to null, a panel left over from a nested
            // call is reused, and only its content control is replaced.
            if (dropDownPanel == null)
            {
                //If the dropdown doesn't exist intialize a new dropdown with the selected grid item as its parent
                dropDownPanel = new DropDownForm(hSplit.Panel1);

                //Keep the panel hidden until it is shown below
                dropDownPanel.Visible = false;
                
                
            }
            dropDownPanel.setControl(control);
            dropDownPanel.Visible = true;
            dropDownPanel.Show();
            dropDownPanel.Activate();

            // draw() is what positions the panel under the selected item, so it must run after the
            // panel exists and before the wait loop begins.
            draw();

            // This loop keeps the message pump running until the panel is hidden, so
            // DropDownControl does not return to the calling editor until CloseDropDown or the
            // editor hides the panel. Each pass sleeps 100ms, which bounds how quickly a close is
            // noticed.
            while (dropDownPanel != null && dropDownPanel.Visible)
            {
                dropDownPanel.Refresh();
                Application.DoEvents();
                Thread.Sleep(100);
            }
            // CloseDropDown only hides the panel; the panel is disposed and the field cleared
            // here, after the wait loop ends. A nested call can already have set the field to
            // null, which is why it is checked again.
            if (dropDownPanel != null)
            {
                dropDownPanel.Dispose();
                dropDownPanel = null;
            }
        }

        /// <summary>
        /// Method for closing a previously open dropdown panel with the content control still present.  Invokes a 
        /// sleep in the main thread to give the dropdown a chance to close before removing the image.
        /// </summary>
        public void CloseDropDown()
        {
            if(dropDownPanel != null)
            {
                dropDownPanel.Visible = false;
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }
        
        /// <summary>
        /// Method which relies on a valid Form object containing some sorts of special window which the user is about to
        /// interact with.  Used for when system dialogs, or overridden, custom .NET forms are going to be used as a customized
        /// interface for interacting with a given property type or datatype.  Settings for the dialog need to be called
        /// prior to this being invoked.
        /// </summary>
        /// <param name="dialog">Reference to a dialog or form object for which the editor has initialized</param>
        /// <returns>Dialog result, as DialogResult, from the dialog which was shown.</returns>
        public DialogResult ShowDialog(Form dialog)
        {
            try
            {
                //So long as the dialog box is available, inturrupt control flow in this thread
                if (dialog != null)
                {
                    return dialog.ShowDialog(this);
                }
                //If the dialog isn't valid, throw an exception to show a message box to the user and cancel
                throw (new Exception("No dialog box abaliable to show."));
            }
            catch (Exception dialogError)
            {
                MessageBox.Show(dialogError.Message, "Runtime Error:",
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Sets the Value of property prop to be value, after performing the appropriate TypeConversions on the value.
        /// </summary>
        /// <param name="prop">Property to be set.</param>
        /// <param name="value">Value to set the prop with.</param>
        /// <returns>True on success</returns>
        public bool setPropertyValue(PropertyDescriptor prop, object value)
        {
            bool success = false;
            for (int i = 0; i < mSelection.Count; i++)
            {
                // The old value is read through getPropertyValue, which looks at every selected
                // object, so this is the shared old value, or null when the objects differ. It is
                // read again on each pass, so after the first object has been set it may already
                // reflect the new value.
                object old = getPropertyValue(prop);
                // The value is passed straight through when it is an instance of the property type,
                // a subclass included; every other value goes through the property's
                // TypeConverter. A null value throws here. ValueChanged fires once for each
                // selected object, and false is returned only when nothing is selected.
                if (prop.PropertyType.IsInstanceOfType(value))
                {
                    prop.SetValue(mSelection[i], value);
                }
                else
                {
                    prop.SetValue(mSelection[i], prop.Converter.ConvertFrom(value));
                }
                ValueChanged(new OPGridValueChangedEventArgs(old, value, prop));

                success = true;
            }
            return success;
        }

        /// <summary>
        /// Returns the value for the property prop if the property is accessible.  So long as the property exists, it
        /// will return a non-null value, so long as all values are the same, and in the event that any of the values are
        /// not equal, a null value is returned.
        /// </summary>
        /// <param name="prop">Prop whose values are to be obtained</param>
        /// <returns>Object whose type actually varies depending upon what type the actual value of the property is</returns>
        public object getPropertyValue(PropertyDescriptor prop)
        {
            object value = null;
            for (int i = 0; i < mSelection.Count; i++)
            {
                if (i == 0)
                {
                    value = prop.GetValue(mSelection[i]);
                }
                else
                {
                    object otherValue = prop.GetValue(mSelection[i]);
                    // Any null among the values makes the combined result null, so one null object
                    // is reported the same way as objects whose values differ.
                    if (otherValue == null || value == null)
                    {
                        value = null;
                        break;
                    }
                    else if (otherValue.ToString() != value.ToString())
                    {
                        value = null;
                        break;
                    }
                }
            }
            return value;
        }

        /// <summary>
        /// Returns the parent panel for which the given category name should be drawn.
        /// </summary>
        /// <param name="item">Item whose control information is being requested</param>
        /// <returns>Parent control</returns>
        public Control getCategoryParent(GridItem item)
        {
            return hSplit.Panel1;
        }

        /// <summary>
        /// Accessor for getting the parent panel which the grid item rows should be drawn inside of
        /// </summary>
        /// <param name="item">Item the label should be drawn for</param>
        /// <returns>Form Control, typically a panel, representing what grid area the labels should be drawn inside of</returns>
        public Control getLabelParent(GridItem item)
        {
            return vSplit.Panel1;
        }

        /// <summary>
        /// Accessor for getting the parent panel which the value portions of the grid items should be drawn inside of.
        /// </summary>
        /// <returns>Form Control, typically a panel, representing what grid area the value portions of the labels
        /// should be drawn inside of.</returns>
        public Control getValueParent(GridItem item)
        {
            return vSplit.Panel2;
        }

        /// <summary>
        /// Overridden dispose method, needed for properly removing any dependent controls the property grid may use.
        /// </summary>
        public new void Dispose()
        {
            CloseDropDown();
            base.Dispose();
        }
        
        #region Interface Functions

        /// <summary>
        /// Overridden instance of an editor object, needed to implement the IWindowsFormsEditorService for controlling
        /// how grid items and sorting services operate to display editors
        /// </summary>
        public object Instance
        {
            get
            {
                return this.selectedItem;
            }
        }

        /// <summary>
        /// Gets the property descriptor for the currently selected grid item.
        /// </summary>
        public PropertyDescriptor PropertyDescriptor
        {
            get
            {
                return selGridItem.Property;
            }
        }

        /// <summary>
        /// Container of the control, exposed to type descriptor clients.
        /// </summary>
        IContainer ITypeDescriptorContext.Container
        {
            get
            {
                return this.Container;
            }
        }

        /// <summary>
        /// Overridded method, so as to signal that editor has determined that the user is performing a valid edit, and that
        /// changes needs to be saved properly, be surfacing the component for property descriptors.  Always returns true because
        /// openPGrid is not enforcing a read only model.
        /// </summary>
        /// <returns></returns>
        public bool OnComponentChanging()
        {
            return true;
        }

        /// <summary>
        /// Overridden method (dummy function) which is triggered when editor services determine the user has finished making
        /// a change to the property being edited by the property grid.  Make it a dummy because no operation is needed beyond
        /// rebuilding the description.
        /// </summary>
        public void OnComponentChanged()
        {
        }
        #endregion
        
        #region Properties

        /// <summary>
        /// Sets and gets the size of the splitter dividing the property from the description.
        /// </summary>
        public int DescriptionHeight
        {
            get
            {
                return (hSplit.Height - hSplit.SplitterDistance);
            }
            set
            {
                // The description height is clamped to 1..Height-1 so that SplitterDistance
                // remains valid. The minimum sizes are zeroed first so that the new distance is
                // not rejected, and Panel2MinSize is then set to the resulting height so that a
                // resize of the control does not shrink the description pane.
                if (value >= hSplit.Height)
                {
                    value = hSplit.Height - 1;
                }
                if (value < 1)
                {
                    value = 1;
                }
                hSplit.Panel1MinSize = 0;
                hSplit.Panel2MinSize = 0;
                hSplit.SplitterDistance = hSplit.Height- value;
                hSplit.Panel2MinSize = hSplit.Panel2.Height;
            }
        }

        /// <summary>
        /// Sets and gets the size of the splitter for the label from the column.
        /// </summary>
        public int LabelWidth
        {
            get
            {
                return vSplit.SplitterDistance;
            }
            set
            {
                // Values above Width are clamped to Width-1, but a value equal to Width passes
                // through unchanged. Panel1MinSize is then fixed at the new label width, in the
                // same way DescriptionHeight fixes Panel2MinSize.
                if (value > vSplit.Width)
                {
                    value = vSplit.Width - 1;
                }
                if (value < 1)
                {
                    value = 1;
                }
                vSplit.Panel1MinSize = 0;
                vSplit.Panel2MinSize = 0;
                vSplit.SplitterDistance = value;
                vSplit.Panel1MinSize = vSplit.Panel1.Width;
            }
        }

        /// <summary>
        /// Gets the total height of any properties which are being displayed on the PropertyPanel, used for
        /// calculating vscroll bar maximum value and other general purposes.
        /// </summary>
        /// <returns></returns>
        private int getPropertiesHeight()
        {
            int height = 0;
            for (int i = 0; i < mProperties.Count; i++)
            {
                height += mProperties[i].Height;
            }
            return height;
        }
        #endregion

        #region EventHandlers

        /// <summary>
        /// Invalidate eventhandler which forces a redraw whenever the control changed between invisible and visible or any
        /// property which identifies as altering the layout is changed, like the weight of the font or the text color.
        /// </summary>
        /// <param name="sender">Control referenced as being changed.</param>
        /// <param name="a">EventArgs passed in, unused</param>
        private void invalidateHandler(object sender, EventArgs a)
        {
            draw();
        }

        /// <summary>
        /// Generic scroll handler which invalidates the control whenever a change of value on the vertical scrollbar occurs.
        /// </summary>
        /// <param name="sender">Control which detected a scroll event (should be vscrValues bar only)</param>
        /// <param name="a">EventArgs passed in by the event issuer.</param>
        private void scrollHandler(object sender, EventArgs a)
        {
            this.Invalidate(true);
        }

        /// <summary>
        /// Handler to be called whenever a Splitter is moved, either column - column, or description - bottom.  Checks
        /// to make sure that the resize was not inadvertantly triggered by the control redrawing itself.
        /// </summary>
        /// <param name="sender">Control which invoked the Splitter moved event, should be one of the two splitters.</param>
        /// <param name="a">EventArgs passed in by the event sender/issuer.</param>
        private void splitterHandler(object sender, EventArgs a)
        {
            //If the resize event didn't originate inside the same "spot" as the originally calling event issues resize
            if (resizeSplitters == false)
            {
                resizeSplitters = true;
                //Sets the size of the splitter container panels per the splitter moved control.
                vSplit.Width = hSplit.Panel1.Width;
                vSplit.Height = hSplit.Panel1.Height;

                //Set the minimum size of the splitter containers
                splitterMove = false;
                // Assigning each property to itself re-applies the clamping and restores the panel
                // minimum sizes that beginSplitterMove zeroed at the start of the drag.
                DescriptionHeight = DescriptionHeight;
                LabelWidth = LabelWidth;

                //tell draw to redraw the control in order to make the appropriate adjustments
                this.Invalidate();
                resizeSplitters = false;
            }
        }
        
        /// <summary>
        /// Sets a splitterMove boolean to be tripped when the user has begun to move a splitter, trips a flag to make sure
        /// that the panels are resized, and trips a value to prevent infinite monitoring from happening by setting the panelMins
        /// to be undersized, so as to receive the first notification of a splitter move being needed.  Prevents the splitterMoved
        /// event from firing continuously while the splitter is in motion.
        /// </summary>
        /// <param name="sender">Sender of the moveSpliter event, should be a Splitter Container</param>
        /// <param name="a">EventArgs associated with the movingSplitter event.</param>
        private void beginSplitterMove(object sender, EventArgs a)
        {
            // All four minimum sizes are zeroed only once per drag, when it starts, so the
            // splitter can move freely; splitterHandler puts them back when the move ends.
            if (splitterMove == false)
            {
                splitterMove = true;
                hSplit.Panel1MinSize = 0;
                hSplit.Panel2MinSize = 0;
                vSplit.Panel1MinSize = 0;
                vSplit.Panel2MinSize = 0;
            }
        }
        /// <summary>
        /// Forces a redraw of the OpenPGrid control and all the GridElements which it contains.
        /// </summary>
        public override void Refresh()
        {
            // The flag blocks re-entry when a grid item's Refresh calls back into this control.
            if (refreshing == false)
            {
                refreshing = true;
                for (int i = 0; i < mProperties.Count; i++)
                {
                    mProperties[i].Refresh();
                }
                base.Refresh();
                refreshing = false;
            }
        }

        /// <summary>
        /// Method for child grid items to call which signals that they need a redraw of the control.  Same thing as calling
        /// draw, which is private, but is publically accessible from child items.
        /// </summary>
        public void RequestRedraw()
        {
            draw();
        }

        /// <summary>
        /// Begins drawing the OpenPGrid control, which includes all the sorters, and all the panels ant the grid items on
        /// those panels individually.  All a refresh needs to do, is set that all the grid items need a redraw at next
        /// redraw cycle, and to call GridItem.DrawItemPanel.
        /// </summary>
        public void draw()
        {
            // Redrawing is skipped while the control is hidden or a draw is already running, since
            // the items' Draw calls and the layout changes can raise events that come back here.
            if (drawing == false && Visible)
            {
                drawing = true;
                cboSortType.Top = 0;
                cboSortType.Width = this.Width;
                cboSortType.Height = charHeight + charPadding;

                hSplit.Top = cboSortType.Bottom;
                hSplit.Width = this.Width;
                hSplit.Height = this.Height - cboSortType.Height;

                SuspendLayout();

                vscrValues.Width = scrollWidth;
                vscrValues.Minimum = 0;
                vscrValues.Maximum = getPropertiesHeight();
                vscrValues.Refresh();

                lblProp.Left = 0;
                // Every row is shifted up by the scroll value, so the scrollbar range is measured
                // in pixels: its Maximum is the sum of the item heights.
                lblProp.Top = (-1 * vscrValues.Value);
                lblProp.Width = vSplit.Panel1.Width;
                lblProp.Height = charHeight + charPadding;

                lblValue.Left = 0;
                lblValue.Top = lblProp.Top;
                lblValue.Width = vSplit.Panel2.Width - vscrValues.Width;
                lblValue.Height = charHeight + charPadding;

                for (int i = 0; i < mProperties.Count; i++)
                {
                    mProperties[i].Selected = false;
                }
                if (selGridItem != null)
                {
                    selGridItem.Selected = true;
                    lblSelName.Text = selGridItem.DisplayName;
                    txtDesc.Text = selGridItem.Description;
                }
                else
                {
                    lblSelName.Text = "(No Property Selected)";
                    txtDesc.Text = "Press 'Tab' to move to the next item.";
                }

                for (int i = 0; i < mProperties.Count; i++)
                {
                    if (i == 0)
                    {
                        // Rows are stacked one under another: the first sits directly below the
                        // header labels, and each later row starts at the Bottom of the row before
                        // it. This means the order of mProperties is the display order.
                        mProperties[i].Draw(lblProp.Bottom, 0, vSplit.Panel1.Width, vSplit.Panel2.Width - vscrValues.Width);
                    }
                    else
                    {
                        mProperties[i].Draw(mProperties[i - 1].Bottom, 0, vSplit.Panel1.Width, vSplit.Panel2.Width - vscrValues.Width);
                    }
                }

                if (dropDownPanel != null)
                {
                    //Move the panel so that it's at the bottopm of the currently selected property
                    Point topRight = new Point(vscrValues.Left, 0);

                    if (selGridItem != null)
                    {
                        topRight.Y = selGridItem.Bottom;
                    }

                    //Translate the selected point into screen coordinates, as the ddPanel is parented by the overall form
                    topRight = vSplit.Panel2.PointToScreen(topRight);


                    //Translate into the local coordinate referential
                    topRight = hSplit.Panel1.PointToClient(topRight);

                    //Move and resize the panel to take up the remaining visable space
                    dropDownPanel.resize(topRight.Y, topRight.X);
                    dropDownPanel.BringToFront();
                }

                drawing = false;
            }
        }

        public void SelectGridItem(GridItem value)
        {
            selGridItem = value;
            if (value != null)
            {
                // When the item sits below the visible area, the scroll value is increased by the
                // overflow in pixels. Changing the value raises scrollHandler, which invalidates
                // the control; in that case Refresh is not called here. Setting a value above
                // Maximum throws.
                if (value.Bottom > vSplit.Panel1.Bottom)
                {
                    vscrValues.Value += value.Bottom - vSplit.Panel1.Bottom;
                }
                else
                {
                    Refresh();
                }
            }
            else
            {
                Refresh();
            }
        }

        /// <summary>
        /// This value stores the name of the sorter to use as the object currently selected by the user.  Setting this
        /// works the same as selecting a sorter from the combo box on the OpenPGrid.
        /// </summary>
        public string selectedSorterName
        {
            set
            {
                // There is no break, so when several sorters share a display name, the last one
                // with that name is the one selected. If no name matches, the selection is left
                // unchanged.
                for (int i = 0; i < cboSortType.Items.Count; i++)
                {
                    if (cboSortType.Items[i].ToString() == value)
                    {
                        cboSortType.SelectedIndex = i;
                    }
                }
            }
            get
            {
                if (cboSortType.Items.Count > 0 && cboSortType.SelectedIndex >= 0)
                {
                    return cboSortType.SelectedItem.ToString();
                }
                return "";
            }
        }

        /// <summary>
        /// Field representing the type of the object which is currently selected, or if more than one object is selected
        /// and they are all of one type, then that type.  If they are not all of that type, or nothing is selected, then
        /// an empty string.
        /// </summary>
        public string selectedType
        {
            get
            {
                string type = "";
                for (int i = 0; i < mSelection.Count; i++)
                {
                    if (i == 0)
                    {
                        // Any mismatch sets the type to empty, but a later object is then compared
                        // against that empty string, so the type must be checked across the whole
                        // selection as a unit rather than object by object.
                        type = this.mSelection[i].GetType().ToString();
                    }
                    else
                    {
                        string t = this.mSelection[i].GetType().ToString();
                        if (type != t)
                        {
                            type = "";
                        }
                    }
                }
                return type;
            }
        }

        /// <summary>
        /// Property storing the currently selected item.  Can be a single item, or if more than one items are currently
        /// selected, then it is an array.  Can be set in a variety of ways, so that if any object or an array of less than
        /// or greater than 1 items are set as the value, then it will work properly.  If the value is null then it nulls the
        /// entire selectedItem/selectedItems.
        /// </summary>
        public object selectedItem
        {
            set
            {
                if (value != null)
                {
                    object[] temp = new object[1];
                    temp[0] = value;
                    this.selectedItems = temp;
                }
                else
                {
                    this.selectedItems = null;
                }
            }
            get
            {
                if (this.mSelection.Count == 0)
                {
                    return null;
                }
                else if (this.mSelection.Count == 1)
                {
                    return this.mSelection[0];
                }
                else
                {
                    // With more than one object selected this returns a fresh copy of the
                    // selection as an array, so callers must check for object[].
                    return this.selectedItems;
                }
            }
        }

        /// <summary>
        /// Array containing the currently selected items, or null if nothing is selected.
        /// </summary>
        public object[] selectedItems
        {
            set
            {
                // The type and sorter name must be read before mSelection is cleared, because both
                // getters derive their values from the current selection.
                string type = this.selectedType;
                string sorter = this.selectedSorterName;

                mSelection.Clear();
                if (value != null)
                {
                    mSelection.AddRange(value);
                }
                // The handler is detached while the combo box is rebuilt so that clearing and
                // repopulating the items does not run buildProperties once per index change;
                // buildProperties is then called exactly once below before the handler is
                // reattached.
                cboSortType.SelectedIndexChanged -= new EventHandler(cboSortTypeChanged);
                getSorters();

                // The previous sorter is kept only when the new selection has the same type string
                // as the old one; otherwise the first sorter listed for the new type is chosen.
                // Comparing strings means two empty selections also count as the same type.
                if (this.selectedType == type)
                {
                    this.selectedSorterName = sorter;
                }
                else
                {
                    // This assumes the rebuilt combo box holds at least one item. The two
                    // catch-all sorters with an empty target type that loadSorters always adds are
                    // what guarantee this.
                    this.cboSortType.SelectedIndex = 0;
                }
                buildProperties();
                cboSortType.SelectedIndexChanged += new EventHandler(cboSortTypeChanged);
            }
            get
            {
                if (this.mSelection.Count == 0)
                {
                    return null;
                }
                else
                {
                    return this.mSelection.ToArray();
                }
            }
        }

        /// <summary>
        /// Method which forces properties to be rebuilt.
        /// </summary>
        private void buildProperties()
        {
            //Make sure no dropdown panels are open
            CloseDropDown();
            selGridItem = null;
            for (int i = 0; i < mProperties.Count; i++)
            {
                mProperties[i].Dispose();
            }
            mProperties.Clear();

            List<PropertyDescriptor> temp = getCommonProperties();
            for (int i = 0; i < mSorters.Count; i++)
            {
                // The sorter is matched by the display text shown in the combo box. If nothing
                // matches, mProperties is left as the empty list that was just cleared.
                if (mSorters[i].DisplayName == this.cboSortType.Text)
                {
                    this.mProperties = mSorters[i].sort(temp);
                    break;
                }
            }
            draw();
        }

        /// <summary>
        /// Event handler which is fired when the selected index for the sorter combobox changes
        /// </summary>
        /// <param name="sender">cboSortType</param>
        /// <param name="a">NA</param>
        private void cboSortTypeChanged(object sender, EventArgs a)
        {
            if (this.cboSortType.SelectedIndex >= 0)
            {
                buildProperties();
            }
            // Resetting the scroll position raises scrollHandler, which triggers one more redraw.
            vscrValues.Value = 0;
        }

        /// <summary>
        /// Method repsonsible for getting the list of sorters to the combobox which handles selecting a sorter type
        /// </summary>
        private void getSorters()
        {
            string type = selectedType;
            cboSortType.Items.Clear();

            populateCboSortType(type);
            // When no sorter targets this exact type name, the lookup falls back to the sorters
            // registered with an empty target type, which apply to every type.
            if (cboSortType.Items.Count < 1)
            {
                type = "";
                populateCboSortType(type);
            }
        }

        /// <summary>
        /// Method to populate the combobox using sorters from the list of stored sorters available as a class property.
        /// </summary>
        /// <param name="targetType">Type for which the sorter operates</param>        
        private void populateCboSortType(string targetType)
        {
            for (int i = 0; i < mSorters.Count; i++)
            {
                if (mSorters[i].TargetType == targetType)
                {
                    this.cboSortType.Items.Add(mSorters[i].DisplayName);
                }
            }
            if (cboSortType.Items.Count > 0)
            {
                // Setting SelectedIndex here raises cboSortTypeChanged whenever the handler is
                // attached, and that rebuilds the properties.
                cboSortType.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Method which loads sorters from the hard drive into the list of available sorters to use to sort properties
        /// for an object.
        /// </summary>
        /// <param name="sorterFile"></param>
        public void loadSorters(string sorterFile)
        {
            XmlDocument doc;
            List<string> names = new List<string>();
            XPathNavigator nav;
            bool recFlag = false;
            PropertySorter temp;
            string[] parms;
            List<string> classes = new List<string>();
            List<string> alphaClasses = new List<string>();
            List<string> catClasses = new List<string>();

            // An empty or missing path fails File.Exists and skips the XML entirely, so only the
            // built-in sorters get loaded; the constructor relies on this by passing "".
            if (sorterFile == null)
            {
                sorterFile = "";
            }

            //Perform the operations necessary to load the sorter's details into memory
            try
            {
                //Clear the old list, if any
                mSorters.Clear();
                
                //Check to see if the file even exists before even attempting even to do anymore.
                if (File.Exists(sorterFile))
                {
                    doc = new XmlDocument();
                    // A null resolver stops the document from fetching external DTDs or entities
                    // while it loads.
                    doc.XmlResolver = null;
                    doc.Load(sorterFile);
                    nav = doc.CreateNavigator();
                    nav.MoveToRoot();
                    // Two moves reach the first child of the document element, and the sibling
                    // loop below walks the elements at that level. When there is no document
                    // element, recFlag ends up false and the loop never runs.
                    recFlag = nav.MoveToFirstChild();
                    recFlag = nav.MoveToFirstChild();

                    //Read the list of sorters names from the file, if there are any to be found. Add them to that names
                    //list
                    while (recFlag == true)
                    {
                        if (nav.Name == "Sorter")
                        {
                            names.Add(nav.GetAttribute("Name", ""));
                            classes.Add(nav.GetAttribute("Class", ""));
                        }
                        else if (nav.Name == "BuiltinSorter")
                        {
                            // Builtin entries are routed by the prefix of their Name attribute,
                            // "Alpha" or "Cat"; an entry with any other name is ignored.
                            if (nav.GetAttribute("Name", "").StartsWith("Alpha"))
                            {
                                alphaClasses.Add(nav.GetAttribute("Class", ""));
                            }
                            else if (nav.GetAttribute("Name", "").StartsWith("Cat"))
                            {
                                catClasses.Add(nav.GetAttribute("Class", ""));
                            }
                        }
                        else if (nav.Name == "DefaultSorter")
                        {
                            //Only have one default sorter
                            //Doing nothing, as no other sorter is currently sonfigured to be able to be set as the
                            //defaultn belongs to the abstract class which has all defaults
                        }
                        recFlag = nav.MoveToNext();
                    }
                    //Create a set of property sorters, one of each class in the custom dll, and add them to the mSorter list
                    for (int i = 0; i < names.Count; i++)
                    {
                        parms = new string[3];
                        temp = new XMLSorter();
                        parms[0] = classes[i];
                        parms[1] = sorterFile;
                        parms[2] = names[i];
                        temp.initialize(this,parms);
                        mSorters.Add(temp);
                    }
                }
            }
            //The only exceptions we really expect to happen are those if there's a problem accessing the files, or key parts
            //of the file are not properly formatted or are mising. Nullify all the relevant variables and quit the method
            catch(Exception ex)
            {
                temp = null;
                nav = null;
                doc = null;
                MessageBox.Show("Error Loading Sorters: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }

            //Load the rest of the sorters successively afterwards, applying them to every possible type
            for (int i = 0; i < alphaClasses.Count; i++)
            {
                parms = new string[1];
                parms[0] = alphaClasses[i];
                temp = new AlphaSorter();
                temp.initialize(this, parms);
                mSorters.Add(temp);
            }
            for (int i = 0; i < catClasses.Count; i++)
            {
                parms = new string[1];
                parms[0] = catClasses[i];
                temp = new CatSorter();
                temp.initialize(this, parms);
                mSorters.Add(temp);
            }
            // A catch-all alphabetical sorter and a catch-all category sorter with an empty target
            // type are always appended last, so getSorters always finds at least one sorter.
            parms = new string[1];
            parms[0] = "";
            temp = new AlphaSorter();
            temp.initialize(this,parms);
            mSorters.Add(temp);

            parms = new string[1];
            parms[0] = "";
            temp = new CatSorter();
            temp.initialize(this,parms);
            mSorters.Add(temp);
        }

        /// <summary>
        /// Returns a list of the common properties between all the selected items.  1) Get the properties for each of the
        /// selected items in a separate list and store the contents of the list in an array.
        /// Populate an array of property lists, 1 list of getFilteredProperties for each of the selections.  2) Get the
        /// lengths of each of the lists in the array, so that getFilteredProperties sorts by lexagraphical order.
        /// 4) For each index of the first properties list, compare to every other list, to see if it's contained. Compare the
        /// attributes for the objects the bool flag will get, to determine whether or not it's an editable property
        /// </summary>
        /// <returns>List of the properties, or null is something goes wrong, due to getting an invalid transaltion of the
        /// get value that got attempted.  If the selected item is null, or there is nothing selected, null is returned</returns>
        private List<PropertyDescriptor> getCommonProperties()
        {
            // Each use of selectedItems builds a new array from mSelection.
            if (this.selectedItems == null || this.selectedItems.Length < 1)
            {
                return null;
            }
            try
            {
                List<Type> types = new List<Type>();
                for (int i = 0; i < selectedItems.Length; i++)
                {
                    if (this.selectedItems[i] != null)
                    {
                        // Properties are collected per distinct runtime type rather than per
                        // object, so selecting three objects of the same type performs one lookup.
                        if (types.Contains(this.selectedItems[i].GetType()) == false)
                        {
                            types.Add(selectedItems[i].GetType());
                        }
                    }
                }
                List<PropertyDescriptor>[] comm = new List<PropertyDescriptor>[types.Count];
                for (int i = 0; i < types.Count; i++)
                {
                    comm[i] = (getPropertyArray(types[i]));
                }
                int index = 0;
                // The shortest property list is used as the base. A property is common only when
                // every other list contains it, so the shortest list bounds the result.
                int curlength = int.MaxValue;

                for (int i = 0; i < comm.Length; i++)
                {
                    if (comm[i].Count < curlength)
                    {
                        curlength = comm[i].Count;
                        index = i;
                    }
                }
                List<PropertyDescriptor> retVal = new List<PropertyDescriptor>();

                // This branch is reached only when every selected object is null.
                if (comm.Length == 0)
                {
                    return retVal;
                }
                bool addFlag;
                Attribute att;
                for (int i = 0; i < comm[index].Count; i++)
                {
                    addFlag = true;

                    for (int j = 0; j < comm.Length; j++)
                    {
                        // Contains uses the descriptor's equality, which decides whether the same
                        // property on two different types counts as a match.
                        if (comm[j].Contains(comm[index][i]) == false)
                        {
                            addFlag = false;
                            break;
                        }
                    }
                    if (addFlag == true)
                    {
                        att = comm[index][i].Attributes[typeof(BrowsableAttribute)];
                        if (att != null && ((BrowsableAttribute)att).Browsable == false)
                        {
                            addFlag = false;
                        }
                        att = null;
                        att = comm[index][i].Attributes[typeof(MergablePropertyAttribute)];
                        // MergableProperty(false) hides a property only when the selection spans
                        // more than one type; several objects of a single type still show it.
                        if (att != null && ((MergablePropertyAttribute)att).AllowMerge == false && comm.Length > 1)
                        {
                            addFlag = false;
                        }
                        if (addFlag == true)
                        {
                            retVal.Add(comm[index][i]);
                        }

                    }
                }
                return retVal;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Runtime Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return null;
        }

        /// <summary>
        /// Method for converting the list of Properties returned by the TypeDescriptors into a .NET List which is
        /// easier to work with for dynamically allocating the properites and stuff.
        /// </summary>
        /// <param name="input">Type to get the properties for</param>
        /// <returns>List of all Properties of the given type</returns>
        private List<PropertyDescriptor> getPropertyArray(Type input)
        {
            List<PropertyDescriptor> list = new List<PropertyDescriptor>();

            PropertyDescriptorCollection temp = TypeDescriptor.GetProperties(input);
            for (int i = 0; i < temp.Count; i++)
            {
                list.Add(temp[i]);
            }
            
            return list;
        }

        /// <summary>
        /// Removes properties from the list of given PropertyDescriptors, whhich should not be viewable, or whichw ill not
        /// reuslt in the program being able to run throunh its algorithms and display logic.
        /// </summary>
        private void removeInvisibleProp(ref List<PropertyDescriptor> values)
        {
            for (int i = 0; i < values.Count; i++)
            {
                if (values[i].IsBrowsable == false)
                {
                    // The index is stepped back after each removal so the element that shifts into
                    // slot i is still checked.
                    values.Remove(values[i]);
                    i--;
                }
            }
        }
        #endregion

        #region Child Classes

        /// <summary>
        /// Private container, needed for working with the OpenPGrdi itself.
        /// </summary>
        private class DropDownForm : Form
        {
            public DropDownForm(Control parent)
            {
                // A non-top-level form is hosted as a child of the given panel, so its Top and
                // Left are in that panel's client coordinates.
                TopLevel = false;
                Parent = parent;
                FormBorderStyle = FormBorderStyle.None;
                ShowInTaskbar = false;

                DoubleBuffered = true;
                this.AutoScroll = true;
            }
            
            /// <summary>
            /// Sets the control to be a child of this dropdown panel, and sets the size and max dimensions to
            /// be the current size and max dimensions of the dropdown panel, not to exceed a certain percentage of
            /// the height and width of the total avilable vertical space, starting directly beneath the dropdown panel
            /// </summary>
            /// <param name="child">Control for which to display within the embedded drop down panel</param>
            public void setControl(Control child)
            {
                Controls.Clear();
                Controls.Add(child);

                child.Size = child.PreferredSize;
                child.Left = 0;
                child.Top = 0;
            }

            /// <summary>
            /// resizes the container drop down panel to be of the given business dimensions.  Size is 
            /// adjusted such that the entire height and width of the resulting drop down panel exactly matches the size of the 
            /// control contained in the panel itself.  Offsets, the panel so that it appears beneath the currently selected grid
            /// item, and makes sure that the panel has a height/width of at least from the overall OpenPGrdi.
            /// </summary>
            /// <param name="top"></param>
            /// <param name="right"></param>
            public void resize(int top, int right)
            {
                Size fullDim = new Size();
                Size preferred = new Size(100,100);
                
                fullDim.Width = Parent.Width;
                // The full height is measured from the form's own current Top, so it reflects
                // where the form sat before this call moves it.
                fullDim.Height = Parent.Bottom - (Top);
                
                if (Controls.Count > 0)
                {
                    preferred = Controls[0].PreferredSize;
                }

                //Make sure that onlya  middle portion gets used not the entire dropdown panel from top to bottom of the
                //OpenPGrid.
                if (preferred.Width > fullDim.Width)
                {
                    Width = fullDim.Width;
                }
                else
                {
                    Width = preferred.Width;
                }
                // The height always follows the child's preferred size and is not clamped to the
                // space left; AutoScroll is set on the form.
                Height = preferred.Height;

                //Uses the max px available...
                Left = right - Width;
                Top = top;
            }

            protected override void Dispose(bool disposing)
            {
                //Free up the memory from other things which may be referencing this.
                Controls.Clear();
                base.Dispose(disposing);
            }
        }
        #endregion
    }
}
