using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Design;

namespace OpenPGrid
{
	/// <summary>
	/// This class holds data associated with a single item in a GridPanel.
	/// For example, If one property item of an object needed to be displayed
	/// the class would manage all of the labels, display items, and
	/// anything else necessary to render a single item property such as
	/// text.
	/// </summary>
	class SingleItem : GridItem
	{
		/// <summary>
		/// This points to the property object which contains the value this item represents.
		/// </summary>
		private PropertyDescriptor prop;
		/// <summary>
		/// This is the control to hold the description or name of the item the user is viewing.
		/// </summary>
		private TextBox propLabel;
		/// <summary>
		/// This is the control to hold the value the user is manipulating.
		/// </summary>
		private Control propValue;
		/// <summary>
		/// This is the button that appears at the end of some property controls
		/// such as ones like (...)
		/// </summary>
		private Button propButton;
		/// <summary>
		/// Holds the pointer back to the container of this grid item class.
		/// </summary>
		private OPGridContainer mParent;
		/// <summary>
		/// Prevents the refresh routines from executing too many hits.
		/// </summary>
		private Boolean refreshing;
		/// <summary>
		/// This is the editor associated with this property.
		/// </summary>
		private UITypeEditor uiEditor;
		/// <summary>
		/// Indicates whether this item has been disposed.
		/// <c>true</c> if disposed; otherwise, <c>false</c>.
		/// </summary>
		private Boolean mDisposed;
		/// <summary>
		/// The edited objects whose changes this item follows.
		/// </summary>
		private object[] owners;

		/// <summary>
		/// Default Constructor
		/// </summary>
		public SingleItem()
		{
			prop = null;
			propLabel = null;
			propValue = null;
			propButton = null;
			mDisposed = false;
		}
		/// <summary>
		/// This function initializes the item such that it can draw itself
		/// to the grid.
		/// </summary>
		public override void initialize(ref PropertyDescriptor newProp, OPGridContainer container)
		{
			// The order matters. makeControl reads the value through mParent, and makeButton only
			// adds a button when an editor exists, which Draw then uses to split the width.
			prop = newProp;
			mParent = container;
			makeLabel();
			makeControl();
			makeButton();
		}
		/// <summary>
		/// This function requests that a grid item be selected.
		/// </summary>
		public override void SelectGridItem(GridItem value)
		{
			CloseDropDown();
			// Reloads the value into the control before the grid changes its selection, so the
			// displayed text matches the object.
			getPropertyValue(prop);
			mParent.SelectGridItem(value);
		}
		/// <summary>
		/// This function draws the item at the given coordinates and using
		/// the proper widths.
		/// </summary>
		/// <param name="top">The pixel location of this item's top edge.</param>
		/// <param name="left">The pixel location of this item's left edge.</param>
		/// <param name="lblWidth">The pixel width of this item's property label.</param>
		/// <param name="valWidth">The pixel width of this item's value item.</param>
		public override void Draw(Int32 top, Int32 left, Int32 lblWidth, Int32 valWidth)
		{
			if (this.Hidden)
			{
				this.Height = 0;
			}
            else
            {
                // Setting the height also resizes the value control and the button. Their heights
                // are set before the layout below.
                Height = OpenPGrid.charHeight + OpenPGrid.charPadding;
            }
			propLabel.Margin = new Padding(0);
			propLabel.AutoSize = false;
			propLabel.Parent = getLabelParent(this);
			propLabel.Width = lblWidth;
			propLabel.BorderStyle = BorderStyle.FixedSingle;
			propLabel.Top = top;
			propLabel.Left = left;
			propLabel.Text = DisplayName;
			if (Selected)
			{
				propLabel.BackColor = Color.LightBlue;
			}
			else
			{
				propLabel.BackColor = Color.LightGray;
			}
			if (this.Hidden)
			{
				propLabel.Visible = false;
				propLabel.Hide();
			}
			else
			{
				propLabel.Visible = true;
				propLabel.Show();
			}
			propValue.Margin = new Padding(0);
			propValue.Parent = getValueParent(this);
			propValue.Top = top;
			propValue.Left = left;
			if (propButton == null)
			{
				propValue.Width = valWidth;
			}
			else
			{
				// Worked example: with a button and valWidth 200, the value control is 170 and the
				// button 30. With valWidth 60, each gets 30.
				if (valWidth > 75)
				{
					propValue.Width = valWidth - 30;
					propButton.Width = 30;
				}
				else
				{
					propValue.Width = valWidth / 2;
					propButton.Width = valWidth / 2;
				}
			}
			if (this.Hidden)
			{
				propValue.Visible = false;
				propValue.Hide();
			}
			else
			{
				propValue.Visible = true;
				propValue.Show();
			}
			if (propButton != null)
			{
				propButton.Margin = new Padding(0,0,0,0);
				propButton.Parent = getValueParent(this);
				propButton.Top = top;
				propButton.Left = propValue.Right;
				if (this.Hidden)
				{
					propButton.Visible = false;
					propButton.Hide();
				}
				else
				{
					propButton.Visible = true;
					propButton.Show();
				}
			}
		}
		#region Property -> Label
		public Boolean setPropertyValue(PropertyDescriptor prop)
		{
			object val;
			// Uses this item's own descriptor for the converter, but writes to the prop argument.
			TypeConverter tc = this.prop.Converter;
			String text = propValue.Text;
			try
			{
				if (tc != null && tc.CanConvertFrom(typeof(String)))
				{
					val = tc.ConvertFromString(text);
					return mParent.setPropertyValue(prop, val);
				}
				// Returns false when the property has no string converter, and also when parsing
				// fails partway through typing. In those cases the value is left unchanged.
				return false;
			}
			catch (Exception)
			{
				return false;
			}
		}
		public override Boolean setPropertyValue(PropertyDescriptor prop, object value)
		{
			Boolean retval = mParent.setPropertyValue(prop, value);
			Refresh();
			return retval;
		}
		#endregion
		#region Label -> Property
		/// <summary>
		/// Reading a value also rewrites the control text. Setting the text fires TextChanged,
		/// which writes nothing back while Refresh runs.
		/// </summary>
		public override object getPropertyValue(PropertyDescriptor prop)
		{
			object val = null;
			Type t = prop.PropertyType;
			TypeConverter tc = this.prop.Converter;
			try
			{
				val = mParent.getPropertyValue(prop);
				if (tc != null && tc.CanConvertTo(typeof(String)))
				{
					propValue.Text = tc.ConvertToString(val);
				}
			}
			catch (Exception)
			{
				return null;
			}
			return val;
		}
		#endregion
		public override void Refresh()
		{
			// Guards against loops: getPropertyValue sets the text, the TextChanged handler writes
			// the property, and setPropertyValue calls Refresh again.
			if (!refreshing)
			{
				refreshing = true;
				getPropertyValue(prop);
				mParent.Refresh();
				propValue.Refresh();
				propLabel.Refresh();
				refreshing = false;
			}
		}
		public override void RequestRedraw()
		{
			mParent.RequestRedraw();
		}
		#region Properties
		public override string DisplayName
		{
			get
			{
				if (propLabel != null)
				{
					return propLabel.Text;
				}
				return "";
			}
			set
			{
				if (propLabel != null)
				{
					// An empty or null name falls back to the descriptor's DisplayName. It never
					// clears the label.
					if (value != null && value != "")
					{
						propLabel.Text = value;
					}
					else
					{
						if (prop != null)
						{
							propLabel.Text = prop.DisplayName;
						}
					}
				}
			}
		}
		public override string Description
		{
			get
			{
				// If no description was set explicitly, the property descriptor's description is
				// used instead.
				if (base.Description == "" || base.Description == null)
				{
					if (prop != null)
					{
						return prop.Description;
					}
					return "";
				}
				else
				{
					return base.Description;
				}
			}
			set
			{
				base.Description = value;
			}
		}
		public override PropertyDescriptor Property
		{
			get
			{
				return prop;
			}
		}
		public override Int32 Height
		{
			get
			{
				if (propLabel != null)
				{
					return propLabel.Height;
				}
				return 0;
			}
			set
			{
				if (propLabel != null)
				{
					propLabel.Height = value;
				}
				if (propValue != null)
				{
					propValue.Height = value;
				}
				if (propButton != null)
				{
					propButton.Height = value;
				}
			}
		}
		public override Int32 Bottom
		{
			get
			{
				// Throws after Dispose, because the label is then null.
				return propLabel.Bottom;
			}
		}
		#endregion
		#region Implementation of IServiceProvider and IWindowsFormsEditorService
		/// <summary>
		/// Implements the GetService method of IServiceProvider, so that the object
		/// can provide editing services
		/// </summary>
		public override object GetService(Type serviceType)
		{
			if (serviceType.IsAssignableFrom(this.GetType()))
			{
				return this;
			}
			return mParent.GetService(serviceType);
		}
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
			try
			{
				if (dialog != null)
				{
					// Dialogs open owned by the value control, so they stay above the grid's
					// window.
					return dialog.ShowDialog(propValue);
				}
				throw new Exception("No dialog box abaliable to show.");
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message, "Runtime Error:", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				return DialogResult.None;
			}
		}
		#endregion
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
		#region Dispose / is Disposed
		public override void Dispose()
		{
			this.mDisposed = true;
			// Closes any open drop-down before disposing the controls it might be attached to.
			this.CloseDropDown();
			if (propLabel != null)
			{
				propLabel.Dispose();
				propLabel = null;
			}
			if (propValue != null)
			{
				propValue.Dispose();
				propValue = null;
			}
			if (propButton != null)
			{
				propButton.Dispose();
				propButton = null;
			}
			if (this.prop != null)
			{
				if (owners != null) foreach (object owner in owners) prop.RemoveValueChanged(owner, new EventHandler(propertyChanged));
				this.prop = null;
			}
		}
		public override Boolean Disposed()
		{
			return mDisposed;
		}
		#endregion
		/// <summary>
		/// Helper Function: makes the property label for this
		/// item in the grid.
		/// </summary>
		private void makeLabel()
		{
			propLabel = new TextBox();
			propLabel.ReadOnly = true;
			propLabel.Margin = new Padding(0);
			propLabel.AutoSize = false;
			propLabel.BackColor = Color.White;
			propLabel.BorderStyle = BorderStyle.FixedSingle;
			propLabel.Text = prop.DisplayName;
			propLabel.WordWrap = false;
			// The label is a read-only TextBox, so it can take focus. Focus is passed straight on
			// to the value control.
			propLabel.GotFocus += new EventHandler(shiftfocus);
		}
		private void makeControl()
		{
			Object propVal = mParent.getPropertyValue(prop);
			Type propType = prop.PropertyType;
			TypeConverter tc = prop.Converter;
			UITypeEditor uie = (UITypeEditor)prop.GetEditor(typeof(UITypeEditor));
			try
			{
				// A drop-down editor gets a plain text box. The editor itself opens from the "..."
				// button, and the box is only editable when the converter works both to and from
				// string.
				if (uie != null && uie.GetEditStyle() == UITypeEditorEditStyle.DropDown)
				{
					TextBox newtb = new TextBox();
					newtb.Enabled = false;
					if (tc != null)
					{
						if (tc.CanConvertTo(typeof(String)) && tc.CanConvertFrom(typeof(String)))
						{
							if (propVal != null)
							{
								newtb.Text = tc.ConvertToString(propVal);
							}
							newtb.TextChanged += new EventHandler(UpdatePropHandler);
							newtb.Enabled = true;
						}
						else
						{
							if (propVal != null)
							{
								newtb.Text = propVal.ToString();
							}
						}
					}
					else
					{
						if (propVal != null)
						{
							newtb.Text = propVal.ToString();
						}
					}
					newtb.TextAlign = HorizontalAlignment.Right;
					propValue = newtb;
				}
				else if (Type.GetType("System.Enum").IsAssignableFrom(propType))
				{
					ComboBox newcb = new ComboBox();
					newcb.Items.AddRange(Enum.GetNames(propType));
					newcb.Sorted = true;
					newcb.DropDownStyle = ComboBoxStyle.DropDownList;
					if (propVal != null)
					{
						// An enum value that is not defined, such as a flags combination, gives
						// null here, and the list is then left with no selection.
						newcb.SelectedItem = Enum.GetName(propType, propVal);
					}
					newcb.TextChanged += new EventHandler(UpdatePropHandler);
					newcb.SelectedIndexChanged += new EventHandler(UpdatePropHandler);
					propValue = newcb;
				}
				else if (isNumericType(propType))
				{
					NumericUpDown newnud = new NumericUpDown();
					if (isIntegerType(propType))
					{
						newnud.DecimalPlaces = 0;
						newnud.Increment = (decimal)1;
					}
					else
					{
						newnud.DecimalPlaces = 2;
						newnud.Increment = (decimal)0.01;
					}
					// The range covers the full decimal span. Decimal.Parse below uses the current
					// culture, and a NaN or infinite float throws into the error box.
					newnud.Maximum = Decimal.MaxValue;
					newnud.Minimum = Decimal.MinValue;
					newnud.TextAlign = HorizontalAlignment.Right;
					if (propVal != null)
					{
						newnud.Value = Decimal.Parse(propVal.ToString());
					}
					newnud.TextChanged += new EventHandler(UpdatePropHandler);
					propValue = newnud;
				}
				else if (Type.GetType("System.Boolean").IsAssignableFrom(propType))
				{
					ComboBox newcb = new ComboBox();
					// The order comes from the Sorted setting, not from the order of these Add
					// calls. The selection relies on bool.ToString giving "True" or "False".
					newcb.Items.Add("True");
					newcb.Items.Add("False");
					newcb.Sorted = true;
					newcb.DropDownStyle = ComboBoxStyle.DropDownList;
					if (propVal != null)
					{
						newcb.SelectedItem = propVal.ToString();
					}
					newcb.TextChanged += new EventHandler(UpdatePropHandler);
					newcb.SelectedIndexChanged += new EventHandler(UpdatePropHandler);
					propValue = newcb;
				}
				else if (Type.GetType("System.Char").IsAssignableFrom(propType))
				{
					TextBox newtb = new TextBox();
					if (propVal != null)
					{
						// Keeps only the first character. An empty string throws here and the
						// error box is shown instead.
						newtb.Text = propVal.ToString().Substring(0, 1);
					}
					newtb.MaxLength = 1;
					newtb.TextChanged += new EventHandler(UpdatePropHandler);
					newtb.TextAlign = HorizontalAlignment.Right;
					propValue = newtb;
				}
				else if (Type.GetType("System.String").IsAssignableFrom(propType))
				{
					TextBox newtb = new TextBox();
					if (propVal != null)
					{
						newtb.Text = propVal.ToString();
					}
					newtb.TextChanged += new EventHandler(UpdatePropHandler);
					newtb.TextAlign = HorizontalAlignment.Right
						;
					propValue = newtb;
				}
				else
				{
					TextBox newtb = new TextBox();
					newtb.Enabled = false;
					if (tc != null)
					{
						if (tc.CanConvertTo(typeof(String)) && tc.CanConvertFrom(typeof(String)))
						{
							if (propVal != null)
							{
								newtb.Text = tc.ConvertToString(propVal);
							}
							newtb.TextChanged += new EventHandler(UpdatePropHandler);
							newtb.Enabled = true;
						}
						else
						{
							if (propVal != null)
							{
								newtb.Text = propVal.ToString();
							}
						}
					}
					else
					{
						if (propVal != null)
						{
							newtb.Text = propVal.ToString();
						}
					}
					newtb.TextAlign = HorizontalAlignment.Right;
					propValue = newtb;
				}
				// Read-only and design-time-only properties are shown but cannot be edited. Any
				// handlers already attached stay connected.
				if (prop.IsReadOnly || prop.DesignTimeOnly)
				{
					propValue.Enabled = false;
				}
				// Changes made to the edited objects outside the grid update this control.
				object instance = ((ITypeDescriptorContext)this.GetService(typeof(OpenPGrid))).Instance;
				owners = instance as object[] ?? new object[] { instance };
				foreach (object owner in owners) prop.AddValueChanged(owner, new EventHandler(propertyChanged));
			}
			catch (Exception e)
			{
				TextBox error = new TextBox();
				error.ReadOnly = true;
				error.Margin = new Padding(0);
				error.AutoSize = false;
				error.BackColor = Color.White;
				error.BorderStyle = BorderStyle.FixedSingle;
				error.Text = e.Message;
				error.WordWrap = false;
				error.TextAlign = HorizontalAlignment.Right;
				propValue = error;
				propValue.Enabled = false;
			}
			// Enter commits the text even when TextChanged made no write.
			propValue.KeyUp += new KeyEventHandler(checkKey);
			propValue.GotFocus += new EventHandler(gotFocus);
		}
		private void makeButton()
		{
			UITypeEditor uie = (UITypeEditor)prop.GetEditor(typeof(UITypeEditor));
			if (uie != null)
			{
				propButton = new Button();
				propButton.Text = "...";
				propButton.Margin = new Padding(0);
				propButton.Click += new EventHandler(propButtonClick);
			}
		}
		/// <summary>
		/// Handles the opening of additional dialog boxes.
		/// </summary>
		private void propButtonClick(object sender, EventArgs a)
		{
			this.SelectGridItem(this);
			try
			{
				uiEditor = (UITypeEditor)prop.GetEditor(typeof(UITypeEditor));
				Object propVal = getPropertyValue(prop);
				// Both casts rely on the grid container returning an object that implements
				// IServiceProvider and ITypeDescriptorContext.
				IServiceProvider provider = (IServiceProvider)this.GetService(typeof(OpenPGrid));
				ITypeDescriptorContext itdc = (ITypeDescriptorContext)this.GetService(typeof(OpenPGrid));
				propVal = uiEditor.EditValue(itdc, provider, propVal);
				// A null result from the editor is not written back, so a property cannot be set
				// to null through the dialog.
				if (prop != null && propVal != null)
				{
					this.setPropertyValue(prop, propVal);
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message, "Error Running UI Editor:");
			}
		}
		private void propertyChanged(object sender, EventArgs e)
		{
			if (!refreshing) getPropertyValue(prop);
		}
		private void checkKey(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				this.UpdatePropHandler(sender, e);
			}
		}
		private void shiftfocus(object sender, EventArgs e)
		{
			if (propValue != null)
			{
				propValue.Select();
			}
		}
		private void gotFocus(object sender, EventArgs e)
		{
			this.SelectGridItem(this);
		}
		private void UpdatePropHandler(object sender, EventArgs a)
		{
			// Text set by Refresh only shows the value; only the user's edits are written back, and
			// the change that they make leaves the text as typed.
			if (!refreshing) { refreshing = true; this.setPropertyValue(prop); refreshing = false; }
		}
	}  // end class SingleItem
}  // end namespace
