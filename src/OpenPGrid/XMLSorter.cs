/*
 * Loads a property layout from an XML file and uses it to turn property descriptors into grid
 * items. initialize must run first: it picks the Sorter element whose Class and Name attributes
 * match its arguments and fills data with CategoryData groups of name, display name, description
 * and default. sort then asks each group, in file order, to build its items. Each group claims
 * matching descriptors by removing them from the caller's list, so descriptors not named in the
 * XML stay there and are not returned.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;

namespace OpenPGrid {
    internal class XMLSorter : PropertySorter {
        #region CategoryData
        /// <summary>
        /// Holds one category's properties in file order as four-string entries; an empty name
        /// means its items are not grouped under a panel.
        /// </summary>
        private class CategoryData {
            private string categoryName;
            private List<string[]> data;

            public CategoryData(string name) {
                categoryName = name;
                data = new List<string[]>();
            }

            public void addData(string name, string displayName, string description, string defaultValue) {
                // Index 0 is matched against descriptor names; indexes 1 to 3 become the display
                // name, description and default in makeCategory.
                string[] tmp = new string[4];
                tmp[0] = name;
                tmp[1] = displayName;
                tmp[2] = description;
                tmp[3] = defaultValue;

                data.Add(tmp);
            }

            /// <summary>
            /// Returns only the panel, with the found items as its children, when named, or the
            /// items themselves when unnamed. Each matched descriptor is removed from values, the
            /// caller's list, so later categories and the caller no longer see it.
            /// </summary>
            public List<GridItem> makeCategory(List<PropertyDescriptor> values, OPGridContainer parent) {
                List<GridItem> items = new List<GridItem>();
                GridItem item;
                GridPanel cat = null;

                //create a category panel and add it to the list if we have a name
                if (categoryName != "") {
                    cat = new GridPanel();
                    cat.initialize(parent);
                    cat.DisplayName = categoryName;
                    items.Add(cat);
                }


                for (int i = 0; i < data.Count; i++) {
                    PropertyDescriptor currProperty = null;
                    item = null;
                    for (int j = 0; j < values.Count; j++) {
                        if (values[j].Name == data[i][0]) {
                            currProperty = values[j];
                            values.Remove(currProperty);
                        }
                    }
                    // A name listed in the XML with no matching descriptor produces no item.
                    if (currProperty != null) {
                        item = new SingleItem();

                        //If we have a category, put the new item as a child, ohterwise add it as its own thing.
                        if (cat != null) {
                            item.initialize(ref currProperty, cat);
                            cat.addChild(ref item);
                        } else {
                            item.initialize(ref currProperty, parent);
                            items.Add(item);
                        }

                        // The XML texts are set after the item is initialized and attached; an
                        // omitted attribute or element gives an empty string here.
                        item.DisplayName = data[i][1];
                        item.Description = data[i][2];
                        item.DefaultValue = data[i][3];
                    }

                }

                return items;

            }

            public int Count {
                get {
                    return data.Count;
                }
            }
        }
        #endregion

        /// <summary>
        /// Categories in XML order, rebuilt by each initialize call and read by sort; calling sort
        /// before initialize would dereference null.
        /// </summary>
        private List<CategoryData> data;

        /// <summary>
        /// args must hold exactly three items: [0] is compared with the Sorter's Class attribute
        /// and stored as TargetType, [1] is the XML path, and [2] is compared with its Name
        /// attribute and becomes DisplayName. A wrong count or a missing file sets "(Error)" and
        /// returns false. A load exception is shown in a message box and also returns false. If no
        /// Sorter matches, the method still returns true with data empty.
        /// </summary>
        public override bool initialize(OPGridContainer owner, string[] args) {

            XmlDocument doc = null;
            XPathNavigator iter = null;
            bool retVal = false;
            bool foundType = false;

            data = new List<CategoryData>();

            mParent = owner;

            //Ensure we have the correct number of params, and that the xml file exists
            if (args == null || args.Length != 3) {
                DisplayName = "(Error)";
                return false;
            } else if (!System.IO.File.Exists(args[1])) {
                DisplayName = "(Error)";
                return false;
            }

            try {
                doc = new XmlDocument();
                // With no resolver, external DTDs and entities referenced by the file are not
                // fetched.
                doc.XmlResolver = null;
                doc.Load(args[1]);
                iter = doc.CreateNavigator();

                iter.MoveToRoot();
                // The first move lands on the document element and the second on its first child,
                // so Sorter elements are looked for directly under the root element.
                foundType = iter.MoveToFirstChild();

                //Find the right sorter element
                foundType = iter.MoveToFirstChild();
                while (foundType) {
                    if (iter.Name == "Sorter" &&
                        iter.GetAttribute("Class", "") == args[0] &&
                        iter.GetAttribute("Name", "") == args[2]) {
                        DisplayName = args[2];
                        TargetType = args[0];
                        getProperties(ref iter);
                        break;
                    }
                    foundType = iter.MoveToNext();
                }

                if (data == null)
                    return false;

                retVal = true;

            } catch (Exception e) {
                MessageBox.Show(e.Message, "XML Load Error", MessageBoxButtons.OK);
                retVal = false;
            } finally {
                iter = null;
                doc = null;
            }
            return retVal;
        }

        /// <summary>
        /// Expects iter on the matching Sorter. Each Category child yields a CategoryData named by
        /// its Name attribute, added even when it has no properties. A Property directly under
        /// Sorter goes into an unnamed CategoryData, so its item is placed at top level.
        /// </summary>
        private void getProperties(ref XPathNavigator iter) {
            bool found = false;

            if (iter.Name != "Sorter")
                return;

            found = iter.MoveToFirstChild();

            //Loop through and get category names
            string name;
            CategoryData tmpData = null;
            while (found) {
                if (iter.Name == "Category") {
                    if (tmpData != null && tmpData.Count > 0) {
                        data.Add(tmpData);
                        tmpData = null;
                    }
                    name = iter.GetAttribute("Name", "");
                    tmpData = new CategoryData(name);
                    found = iter.MoveToFirstChild();
                    // Records whether the navigator descended, because only then must it climb
                    // back to the Category before moving to the next sibling.
                    bool enteredCategory = found;

                    while (found) {
                        if (iter.Name == "Property") {
                            getProperty(ref tmpData, ref iter);
                        }
                        found = iter.MoveToNext();
                    }

                    data.Add(tmpData);
                    tmpData = null;

                    if (enteredCategory)
                        found = iter.MoveToParent(); //step back up the tree because getProperty() messed with it

                } else if (iter.Name == "Property") {
                    if (tmpData == null)
                        tmpData = new CategoryData("");
                    getProperty(ref tmpData, ref iter);
                    data.Add(tmpData);
                }

                found = iter.MoveToNext();
            }

            iter.MoveToParent();
        }

        /// <summary>
        /// Reads the Name and DisplayName attributes and the trimmed text of the Description and
        /// Default children; for an element, Value is the concatenated text of its descendants.
        /// </summary>
        private void getProperty(ref CategoryData tmpData, ref XPathNavigator iter) {
            //Assumes we are pointing at the property element
            bool found = false;
            string name = "";
            string displayName = "";
            string description = "";
            string defaultValue = "";

            name = iter.GetAttribute("Name", "");
            displayName = iter.GetAttribute("DisplayName", "");
            
            found = iter.MoveToFirstChild();

            while (found) {
                if (iter.Name == "Description")
                    description = iter.Value.Trim();
                else if (iter.Name == "Default")
                    defaultValue = iter.Value.Trim();
                
                found = iter.MoveToNext();
            }
            //If we didn't advance through any children, don't do the extra move to parent at the end.
            if (iter.Name != "Property")
                iter.MoveToParent();
            tmpData.addData(name, displayName, description, defaultValue);
        }

        /// <summary>
        /// Concatenates each category's items in XML order; values is modified, so passing the same
        /// list again does not give the same result.
        /// </summary>
        public override List<GridItem> sort(List<PropertyDescriptor> values) {
            List<GridItem> items = new List<GridItem>();
            List<GridItem> tmp = new List<GridItem>();
            for (int i = 0; i < data.Count; i++) {
                tmp = data[i].makeCategory(values, mParent);
                if (tmp != null && tmp.Count > 0)
                    items.AddRange(tmp);
            }
            return items;
        }
    }
}
